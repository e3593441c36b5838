/*
 * Turns pieces of a parsed Synapse statement into ContextInfo entries for columns, parameters,
 * databases, schemas and indexes, mostly marked Undefined so they can be resolved later.
 * Select-list items go through BindNameReference with a BindingState passed by ref. Its Results
 * list collects the entries, and its UnnamedIndex counter numbers unaliased expressions across
 * calls. The small nested classes hold what predicates and callbacks need, such as the binder
 * whose Engine drives name matching. CachedDelegates keeps static delegate slots plus one shared
 * instance whose methods resolve names as tables, views or databases and build the frozen context
 * set.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Meta;
using Util.Extensions;

namespace Parser.TSQL.Synapse.Binding
{
   public partial class SynapseBinder : BaseBinder
   {
#region REF

    /// <summary>
    /// Adds one entry to c.Results for assignment a, except when a qualified name takes the
    /// group-by branch, which may add many. The alias b wins when given; otherwise the name comes
    /// from the value itself or from the counter.
    /// </summary>
    private void BindNameReference(AssignmentNode2 a, string b, ref SynapseBinder.BindingState c)
            {
                SimpleName d;
                FullyQualifiedNameNode e;
                // A bare name becomes a column entry named by the alias, or by the name itself
                // when the alias is null.
                if ((object)(d = (a.Value as SimpleName)) != null)
                {
                    c.Results.Add(new ContextInfo(new FullyQualifiedName(b ?? d.Name, false), ResolvedKind.Undefined, ContextType.Column, null));
                    return;
                }
                if ((object)(e = a.Value as FullyQualifiedNameNode) != null)
                {
                    // When the object part equals this resolved string and the query has a GROUP
                    // BY clause, every table context collected for the schema part is added
                    // instead of one column, and the method stops.
                    if (e.GetObjectName4() == StringResolver.GetString(-322505900))
                    {
                        if (c.Query.GroupByClause != null)
                        {
                            c.Results.AddRange(this.CollectTableContexts(c.Query.GroupByClause, e.GetSchemaName4()));
                            return;
                        }
                    }

                    ContextInfo contextInfo;
                    // Without an alias, the name is looked up among the collected table contexts
                    // by its full name minus the parent part. Only a single match is reused. Zero
                    // or several matches fall back to a new Undefined column named by the object
                    // part, so two matching contexts give a fresh entry rather than a pick between
                    // them.
                    if (b.IsNullOrEmpty())
                    {
                        ContextInfo[] array = this.CollectTableContexts(c.Query.GroupByClause, e.GetSchemaName4()).FindAll(new Predicate<ContextInfo>[] { (ContextInfo info) => info.Name == e.FullName2.WithoutParent() }).ToArray<ContextInfo>();
                        contextInfo = ((array.Length == 1) ? array[0] : new ContextInfo(new FullyQualifiedName(e.GetObjectName4(), false), ResolvedKind.Undefined, ContextType.Column, null));
                    }
                    else
                    {
                        contextInfo = new ContextInfo(new FullyQualifiedName(b, false), ResolvedKind.Undefined, ContextType.Column, null);
                    }
                    c.Results.Add(contextInfo);
                    return;
                }
                // Any other value is an expression: it keeps the alias, or gets a generated name
                // made of the resolved prefix plus the counter.
                List<ContextInfo> list = c.Results;
                string text = b;
                if (b == null)
                {
                    // The counter is post-incremented, so the first unaliased expression gets
                    // suffix 0 and the second gets 1. Because c is passed by ref, the raised
                    // counter carries into the next call.
                    int num = c.UnnamedIndex;
                    c.UnnamedIndex = num + 1;
                    text = $"{StringResolver.GetString(-322677515)}{num}";
                }
                list.Add(new ContextInfo(new FullyQualifiedName(text, false), ResolvedKind.Undefined, ContextType.Column, null));
            }

        private void BindSourceItem(ContentNode a)
        {
            this.BindNode(a.Content);
        }

        /// <summary>
        /// These handlers accept their node kind and do nothing, so such nodes add no contexts and
        /// bind no children.
        /// </summary>
        internal static void IgnorePlaceholderNode4(PlaceholderNode4 a)
        {
        }

        internal static void IgnoreMarker(Marker a)
        {
        }

        internal static void IgnoreEmptyNode3(EmptyNode3 a)
        {
        }

        internal static void IgnorePlaceholderNode10(PlaceholderNode10 a)
        {
        }

        internal static void IgnoreEmptyNode6(EmptyNode6 a)
        {
        }

        internal static void IgnoreConstraintNode3(ConstraintNode3 a)
        {
        }

        internal static void IgnorePlainNode(PlainNode a)
        {
        }

        /// <summary>
        /// Parameters reuse the named-column path and differ only in the ContextType passed.
        /// </summary>
        private void BindParameter(AssignmentNode2 a)
        {
            this.BindNamedColumn(a, ContextType.Parameter);
        }

        private void BindWithoutParent(FlaggedPairNode4 a)
        {
            this.BindExecuteParameter(null, a);
        }

        /// <summary>
        /// Builds one Database-kind entry named a, with one Undefined Schema child per string in b
        /// in order, and appends it to the accumulator's list; an empty b yields a database with no
        /// children.
        /// </summary>
        private static void AddContextWithItems(Meta.FullyQualifiedName a, string[] b, ref SynapseBinder.ContextAccumulator c)
        {
            ContextInfo item = new ContextInfo(a, ResolvedKind.Database, ContextType.Database, null);
            foreach (string text in b)
            {
                item.AddItem(new ContextInfo(new FullyQualifiedName(text, false), ResolvedKind.Undefined, ContextType.Schema, null));
            }
            c.Contexts.Add(item);
        }
        /// <summary>
        /// Holds the state for matching contexts against Fqn. The comparison goes through
        /// ContextInfo.Is with the binder's Engine, so its outcome depends on that engine.
        /// </summary>
        private sealed class ColumnstoreKeyMatcher
        {
            public SimpleName Fqn;

            public SynapseBinder Binder;

            public Func<ContextInfo, bool> Predicate;

            internal bool MatchesFqn(ContextInfo info)
            {
                return info.Is(this.Fqn.FullName2, this.Binder.Engine);
            }
        }
        private sealed class ItemFqnPredicate
        {
            public ConstraintEntry Item;

            public SynapseBinder Binder;

            public Func<ContextInfo, bool> Predicate;

            internal bool MatchesItemFqn(ContextInfo info)
            {
                return info.Is(this.Item.Constraint.FullName2, this.Binder.Engine);
            }
        }

        private sealed class DistributionKeyMatcher
        {
            public ContextInfo Context;

            internal bool MatchesAsString(SimpleName name)
            {
                return name.AsString.EqualsSimple(this.Context.Name.Name);
            }
        }

        /// <summary>
        /// Holds static delegate slots plus one shared instance, TableItemPredicates, whose methods
        /// supply the delegate bodies; none of those methods reads instance state.
        /// </summary>
        [Serializable]
        private sealed class CachedDelegates
        {
            public static Action<FullyQualifiedNameNode> ResolveTableAction;

            public static Func<TableItem, bool> IsColumnPredicate;

            public static Func<TableItem, bool> IsColumnPredicateAlt;

            public static Func<TableItem, bool> IsItemPredicate;

            public static Func<TableItem, ColumnDefinitionNode2> ColumnSelector;

            public static Func<TableItem, bool> IsColumnFilter;

            public static Func<TableItem, TableConstraintNode> ColumnInfoSelector;

            public static Func<ColumnDefinitionNode2, ContextInfo> NameInfoSelector;

            public static Func<WrappedNode6, SqlExpression> ReferenceSelector;

            public static Func<WrappedNode6, SqlExpression> ReferenceSelectorAlt;

            public static Func<WrappedNode6, SqlExpression> ReferenceSelectorSecond;

            public static Func<FullyQualifiedNameNode, bool> IsNameFilter;

            public static Func<FullyQualifiedNameNode, ContextInfo> NameContextSelector;

            public static Func<ContextInfo, bool> IsReferenceTypePredicate;

            public static Func<ContextInfo, bool> IsReferenceTypePredicateAlt;

            public static Func<ContextInfo, TypedQualifiedName> TypedNameSelector;

            public static Action<SimpleName> ResolveDatabaseAction;

            public static Action<FullyQualifiedNameNode> ResolveNameAction;

            public static Action<FullyQualifiedNameNode> ResolveTableNameAction;

            public static Action<FullyQualifiedNameNode> ResolveViewAction;

            public static Action<FullyQualifiedNameNode> ResolveProcedureAction;

            public static Func<WrappedNode6, SqlExpression> ExpressionSelector;

            public static Func<WrappedNode6, SqlExpression> ExpressionSelectorAlt;

            public static readonly CachedDelegates TableItemPredicates = new CachedDelegates();

            internal void ResolveTable(FullyQualifiedNameNode a)
            {
                BaseBinder.ResolveNameAs(a, ResolvedKind.RuntimeObject, ContextType.Table);
            }

            internal bool IsColumnDefinition(TableItem a)
            {
                return a.GetItemType() == TableItemType.ColumnDefinition;
            }

            internal bool IsColumnDefinitionAlt(TableItem a)
            {
                return a.GetItemType() == TableItemType.ColumnDefinition;
            }

            internal ColumnDefinitionNode2 GetColumnSource(TableItem a)
            {
                return a.DefaultValue;
            }

            internal TableConstraintNode GetColumnTarget(TableItem a)
            {
                return a.Options;
            }

            internal ContextInfo GetInfo(ColumnDefinitionNode2 a)
            {
                return a.Name.Info;
            }

            internal SqlExpression GetExpression(WrappedNode6 a)
            {
                return a.Operand;
            }

            internal SqlExpression GetExpressionAlt(WrappedNode6 a)
            {
                return a.Operand;
            }

            internal ContextInfo GetEndReference(FullyQualifiedNameNode name)
            {
                return name.Info.EndReference;
            }

            internal bool IsReferenceType(ContextInfo info)
            {
                ContextType contextType = info.Type;
                bool result;
                // Subtracting Database and comparing as unsigned tests four consecutive values in
                // one step. Database itself gives 0 and passes, and Database+3 gives 3 and passes.
                // Any value below Database wraps to a huge unsigned number and fails.
                if ((uint)(contextType - ContextType.Database) <= 3U)
                {
                    result = true;
                }
                else
                {
                    result = false;
                }
                return result;
            }

            internal TypedQualifiedName ToTypedQualifiedName(ContextInfo info)
            {
                return new TypedQualifiedName
                {
                    Name = info.Name,
                    Type = info.Type
                };
            }

            internal void ResolveDatabase(SimpleName a)
            {
                BaseContextManager.ResolveAs(a, ResolvedKind.DatabaseName, ContextType.Database);
            }

            internal void ResolveView(FullyQualifiedNameNode a)
            {
                BaseBinder.ResolveNameAs(a, ResolvedKind.RuntimeObject, ContextType.View);
            }

            internal SqlExpression GetExpressionSecond(WrappedNode6 a)
            {
                return a.Operand;
            }

            /// <summary>
            /// Gets the collection from BuildContexts and calls FreezeRecursively on every root
            /// before returning it.
            /// </summary>
            internal IReadOnlyCollection<ContextInfo> GetAllContexts()
            {
                IReadOnlyCollection<ContextInfo> contexts = SynapseBinder.BuildContexts();
                foreach (ContextInfo context in contexts)
                {
                    context.FreezeRecursively();
                }
                return contexts;
            }
        }

        /// <summary>
        /// Matches contexts by the reference's full name with its parent part dropped, the same
        /// test BindNameReference applies to an unaliased qualified name.
        /// </summary>
        private sealed class ReferenceNameFilter
        {
            public FullyQualifiedNameNode Reference;

            internal bool MatchesReferenceName(ContextInfo info)
            {
                return info.Name == this.Reference.FullName2.WithoutParent();
            }
        }

        /// <summary>
        /// Declares names as Column entries in the binder's scope, tied to the derived table's
        /// Part7; both methods do the same.
        /// </summary>
        private sealed class ScopeDeclarer
        {
            public SynapseBinder Binder;

            public DerivedTableNode DerivedTable;

            internal void DeclareIdentifier(SimpleName name)
            {
                this.Binder.Scope.Declare(name, ContextType.Column, this.DerivedTable.Part7);
            }

            internal void DeclareIdentifierAlt(SimpleName name)
            {
                this.Binder.Scope.Declare(name, ContextType.Column, this.DerivedTable.Part7);
            }
        }

        private sealed class ElementBinderContext
        {
            public SynapseBinder Binder;

            public DropIndexStatement Statement;

            /// <summary>
            /// Binds one index name of a DROP INDEX statement. With an End name, the sub-object
            /// named by Start's object part is looked up under End, Start is defined as an Index
            /// reference to the result, and then End itself is resolved. Without End, Start must
            /// carry a schema part, and the owner name comes from ShiftedRight on Start's full
            /// name. A Start with neither gets no reference.
            /// </summary>
            internal void DefineSubObjectReference(RangeNode a)
            {
                if (a.End != null)
                {
                    ContextInfo contextInfo = this.Binder.FindSubObject(a.End.FullName2, a.Start.GetObjectName4());
                    BaseBinder.DefineReference(a.Start, ContextType.Index, this.Statement, contextInfo);
                    this.Binder.ResolveObjectReference2(a.End, this.Statement);
                    return;
                }
                if (a.Start.HasSchema())
                {
                    ContextInfo contextInfo2 = this.Binder.FindSubObject(a.Start.FullName2.ShiftedRight(), a.Start.GetObjectName4());
                    BaseBinder.DefineReference(a.Start, ContextType.Index, this.Statement, contextInfo2);
                }
            }
        }

        private sealed class ConstraintKeyMatcher
        {
            public ConstraintEntry Entry;

            public SynapseBinder Binder;

            public Func<ContextInfo, bool> Predicate;

            internal bool MatchesItemFqnAlt(ContextInfo info)
            {
                return info.Is(this.Entry.Constraint.FullName2, this.Binder.Engine);
            }
        }

        /// <summary>
        /// Wraps the list that AddContextWithItems appends each database entry to.
        /// </summary>
        [StructLayout(LayoutKind.Auto)]
        private struct ContextAccumulator
        {
            public List<ContextInfo> Contexts;
        }

        /// <summary>
        /// Per-query state for BindNameReference: Results receives the entries and UnnamedIndex
        /// numbers unaliased expressions. As a struct, it must be passed by ref for counter changes
        /// to reach the caller.
        /// </summary>
        [StructLayout(LayoutKind.Auto)]
        private struct BindingState
        {
            public List<ContextInfo> Results;

            public QuerySpecification Query;

            public SynapseBinder Binder;

            public int UnnamedIndex;
        }

        private sealed class BinderHolder
        {
            public SynapseBinder Binder;
        }
#endregion
    }
}
