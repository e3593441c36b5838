#pragma warning disable CS1591

using Parser.Base.Binding;
using Parser.Base.Interfaces;

/// <summary>
/// Manages the context stack for SQL sematic analysis
/// </summary>
internal sealed class ScopedContextManager : BaseContextManager
{
    #region Constructors

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="engine">Semantic SQL engine</param>
    /// <param name="identifierComparisonMode">Identifier comparison mode</param>
    public ScopedContextManager(ISemanticSqlEngine engine, Meta.IdentifierComparisonMode identifierComparisonMode)
        : base(engine, identifierComparisonMode, string.Empty)
    {
    }

    /// <summary>
    /// Copy Constructor
    /// </summary>
    internal ScopedContextManager(ScopedContextManager contextManager) : base(contextManager)
    {
    }

    #endregion
    #region Methods

    #endregion
    #region Properties

    #endregion
    #region Fields

    #endregion
}
