/*
 * The method groups the warehouse binder's bodies pass to Select, ForEach and Where, which no file
 * held (written after the Synapse binder's CachedDelegates, under the names the warehouse callers
 * use): the shared LambdaCache instance with the frozen built-in context list and the argument
 * projections of function calls, and the binder's name resolvers and reference filters.
 */
using System.Collections.Generic;
using Parser.Base.Binding;

namespace Parser.TSQL.FabricWarehouse.Binding;

public partial class FabricWarehouseBinder
{
    /// <summary>
    /// One shared instance whose methods serve as delegates; none of them reads instance state.
    /// </summary>
    private sealed class LambdaCache
    {
        public static readonly LambdaCache Shared = new LambdaCache();

        /// <summary>
        /// Gets the collection from BuildContextList and calls FreezeRecursively on every root
        /// before returning it.
        /// </summary>
        internal IReadOnlyCollection<ContextInfo> GetFrozenContexts()
        {
            IReadOnlyCollection<ContextInfo> contexts = BuildContextList();
            foreach (ContextInfo context in contexts)
            {
                context.FreezeRecursively();
            }
            return contexts;
        }

        internal SqlExpression SelectAznuFirst(WrappedNode6 a) => a.Operand;

        internal SqlExpression SelectAznuSecond(WrappedNode6 a) => a.Operand;

        internal SqlExpression SelectAznuThird(WrappedNode6 a) => a.Operand;
    }

    private static void ResolveAsDatabase(SimpleName a)
    {
        BaseContextManager.ResolveAs(a, ResolvedKind.DatabaseName, ContextType.Database);
    }

    private static void ResolveAsProcedure(FullyQualifiedNameNode a)
    {
        ResolveNameAs(a, ResolvedKind.RuntimeObject, ContextType.Procedure);
    }

    private static void ResolveAsTrigger(FullyQualifiedNameNode a)
    {
        ResolveNameAs(a, ResolvedKind.RuntimeObject, ContextType.Trigger);
    }

    private static bool IsResolvedNode(FullyQualifiedNameNode a) => a?.IsResolved == true;

    /// <summary>
    /// Schema-level objects: tables, views, procedures and functions, the kinds the SQL Server
    /// binder's GetExternalReferences keeps.
    /// </summary>
    private static bool IsSchemaContext(ContextInfo a) =>
        a.Type is ContextType.Table or ContextType.View or ContextType.Procedure or ContextType.Function;
}
