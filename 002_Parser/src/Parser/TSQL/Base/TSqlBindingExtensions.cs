/*
 * The T-SQL binders register what a bare name stands for (a parameter, a CLR assembly/class/method,
 * an option ...) without a lookup: RegisterContext attaches a new ContextInfo of that kind to the
 * name node, linking both ways as the ContextInfo constructor does.
 */
using Parser.Base.Binding;
using Parser.Base.Interfaces;

namespace Parser.TSQL.Base;

internal static class TSqlBindingExtensions
{
    internal static void RegisterContext(this INameNode node, ResolvedKind resolvedAs, ContextType type)
        => _ = new ContextInfo(node, resolvedAs, type);
}
