/*
 * Context manager that forwards an engine and an identifier comparison mode to its base class, or
 * copies an existing manager.
 */
#pragma warning disable nullable

internal sealed class BinderContextManager : global::Parser.Base.Binding.BaseContextManager
{
    public BinderContextManager(global::Parser.Base.Interfaces.ISemanticSqlEngine engine, global::Meta.IdentifierComparisonMode comparisonMode) : base(engine, comparisonMode, string.Empty) { }

    internal BinderContextManager(BinderContextManager other) : base(other) { }
}
