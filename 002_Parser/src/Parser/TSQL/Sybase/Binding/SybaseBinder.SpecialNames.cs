/*
 * Resolves names in parsed statements for this dialect: built-in functions whose arguments name
 * columns or indexes, column-based string functions, dropped triggers and the members a select
 * list produces. Most handlers either pass child nodes to BindNode or record a resolution by
 * constructing a ContextInfo for the name node. Node kinds with nothing to bind get empty
 * handlers. ResolveIdentifier runs its resolvers in a fixed order and stops at the first that
 * succeeds. AddMemberContext builds a query's column list one select item at a time, carrying the
 * members and a counter for unnamed expressions in a ProcessingState.
 */
namespace Parser.TSQL.Sybase.Binding
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Meta;
    using Parser.Base;
    using Parser.Base.Binding;
    using Parser.Omni;
    using Parser.TSQL.Base;
    using Parser.TSQL.Base.Ast;
    using Util.Extensions;

    public partial class SybaseBinder : BaseBinder
    {
        #region BuiltIn Contexts

        /// <summary>
        /// Exposes the shared BuiltInContexts value as the master context.
        /// </summary>
        public static IReadOnlyCollection<ContextInfo> BuildMasterContext() => BuiltInContexts.Value;

        #endregion

        /// <summary>
        /// Each item is bound as a trigger reference, with the statement passed along as its owner.
        /// </summary>
        void BindItems(ItemListStatement3 a) =>
            a.Items.ForEach(b => BindTriggerReference(b, a));

        /// <summary>
        /// Empty handlers mark node kinds that bind nothing; their children are not visited from
        /// here.
        /// </summary>
        static void SkipSingleChildStatement2(SingleChildStatement2 a) { }

        static void SkipTargetStatement(TargetStatement a) { }

        static void SkipWrapperStatement7(WrapperStatement7 a) { }

        static void SkipSkipStatementNode(SkipStatementNode a) { }

        static void SkipBodyStatement(BodyStatement a) { }

        static void SkipListStatementNode(ListStatementNode a) { }

        static void SkipSingleExpressionStatement2(SingleExpressionStatement2 a) { }

        static void SkipSingleOperandStatement(SingleOperandStatement a) { }

        static void SkipFlagStatement2(FlagStatement2 a) { }

        static void SkipStatementBlock(StatementBlock a) { }

        static void SkipTableListStatement(TableListStatement a) { }

        static void SkipExpressionStatementNode(ExpressionStatementNode a) { }

        static void SkipWrappedStatement9(WrappedStatement9 a) { }

        static void SkipSingleNameStatement2(SingleNameStatement2 a) { }

        static void SkipWrapperStatement8(WrapperStatement8 a) { }

        static void SkipClauseNode3(ClauseNode3 a) { }

        static void SkipItemListStatement(ItemListStatement a) { }

        static void SkipFlaggedStatement(FlaggedStatement a) { }

        private void BindTableReference(OptionStatement4 a) =>
            BindTypeReference(a.Target, a);

        /// <summary>
        /// Each dropped name is looked up as a trigger across every scope from GetAllScope, not
        /// only the current one.
        /// </summary>
        private void BindReferencedItems(DropTriggerStatement a) =>
            a.Names.ForEach(b => ResolveObjectReference(b, ContextType.Trigger, a,
                a.GetAllScope()));

        static void SkipOptionalStatement2(OptionalStatement2 a) { }

        static void SkipFlaggedStatement3(FlaggedStatement3 a) { }

        private void BindFunctionItems(OptionStatement a) =>
            a.Options.ForEach(b => BindProcedureReference(b, a));

        static void SkipStatementWrapper2(StatementWrapper2 a) { }

        static void SkipWrappedStatement5(WrappedStatement5 a) { }

        static void SkipWrappedStatement(WrappedStatement a) { }

        /// <summary>
        /// Returns false and binds nothing when the call has no name, no object identifier or no
        /// arguments.
        /// </summary>
        bool ResolveIdentifier(QueryOptionsNode a)
        {
            if (a.Name == null || a.Name.ObjectIdentifier == null ||
                a.Options.Count == 0)
                return false;

            // Upper-casing lets the resolvers compare against upper-case literals, so "datalength"
            // and "DataLength" both match DATALENGTH.
            var b = a.Name.GetObjectName4().ToUpperInvariant();
            // The || chain short-circuits, so only the first resolver that succeeds runs; each
            // resolver binds arguments as it goes, and running a second one would bind them again.
            var c = TryResolveFunctionCall(a, b) || TryResolveKeywordLiteral(a, b) || TryResolveColumnReference(a) || TryResolveReservedWord(a, b);

            // When the winning resolver did not already mark the name resolved, it is recorded as
            // a built-in function; the instance is discarded and is built only for its effect on
            // the name node.
            if (c && !a.Name.IsResolved)
                _ = new ContextInfo(a.Name, ResolvedKind.BuiltInFunction,
                    ContextType.Function);

            return c;
        }

        #pragma warning disable RCS1046 // Use asynchronous method name: method is not asynchronous
        bool TryResolveReservedWord(QueryOptionsNode a, string b)
        #pragma warning restore RCS1046 // Use asynchronous method name
        {
            // Only names in the antl set qualify; each argument's operand is then bound normally.
            if (!BaseTSqlSemanticEngine.antl.Contains(b)) return false;

            a.Options.ForEach(c => BindNode(c.Operand));

            return true;
        }

        /// <summary>
        /// Accepts CURSOR_STATUS alone and binds none of its arguments.
        /// </summary>
        bool TryResolveKeywordLiteral(QueryOptionsNode a, string b) =>
            b == "CURSOR_STATUS" || false;

        bool TryResolveFunctionCall(QueryOptionsNode a, string b)
        {
            if (!(b == "DATALENGTH" || b == "DATA_PGS" || b == "DATA_PAGES" ||
                b == "RESERVED_PGS" || false))
                return false;

            // Options[0] exists because ResolveIdentifier already rejected an empty argument list;
            // a qualified-name first argument is recorded as a column reference of Index kind
            // instead of being bound as an expression.
            if (a.Options[0].Operand is FullyQualifiedNameNode f) _ = new ContextInfo(f, ResolvedKind.ColumnReference, ContextType.Index);

            // Every argument after the first is bound the ordinary way.
            a.Options.Skip(1).Select(c => c.Operand).ForEach(BindNode);

            return true;
        }

        internal bool TryResolveTypeName(QueryOptionsNode a)
        {
            // Only schema-qualified calls are considered.
            if (!a.Name.HasSchema()) return false;

            var b = a.Name.FullName2.ShiftedRight();

            // After ShiftedRight, a prefix with a parent is looked up in Scope and its last part
            // searched as an item there; without a parent, the item is searched in the enclosing
            // CREATE TABLE's info.
            var c = b.HasParent()
                ? Scope.Find(b.ShiftedRight())?.FindItem(b.Name)
                : a.FindParentOfType<CreateTableStatement4>()?.Info.FindItem(b.Name);

            // The owner must be found before the function name is checked at all.
            if (c is null)
                return false;

            var d = a.Name.GetObjectName4().ToUpperInvariant();

            if (!(d == "DATALENGTH" || d == "DATA_PGS" || d == "DATA_PAGES" ||
                d == "INDEX_COL" || d == "DATA_PAGES" || d ==
                "INDEXPROPERTY" || d == "RESERVED_PGS" || d == "ROWCNT" ||
                d == "SPACE_USED" || false))
                return false;

            // A matching name is recorded as a runtime object of Index kind.
            _ = new ContextInfo(a.Name, ResolvedKind.RuntimeObject,
                ContextType.Index);

            return true;
        }

        internal static bool TryBindDataSetColumn(SybaseBinder a, TripleOperandNode b)
        {
            var c = b.Target;

            // Only this exact literal is accepted.
            if (!c.Name.FullName2.NameIs("DM_DB_PARTITION_STATS"))
                return false;

            ContextInfo? d;

            var j = c.Name.FullName2.ShiftedRight();

            // Same owner lookup as TryResolveTypeName, except a missing parent fails at once and a
            // parentless name is searched directly in the binder's scope.
            if (j.HasParent())
            {
                var k = a.Scope.Find(j.ShiftedRight());
                if (k == null) return false;
                d = k.FindItem(j.Name);
            }
            else
                d = a.Scope.FindItem(j.Name);

            // The owner must be a data-set column; any other context type, or none, rejects the
            // call.
            if (d is not { Type: ContextType.DataSetColumn }) return false;

            // Links the name to the owner context as a Column reference.
            DefineReference(c.Name, ContextType.Column, c, d);

            // b.First becomes an object data set in the binder's scope, holding b.Second as its
            // single derived column.
            var e = a.Scope.Declare(b.First, ContextType.ObjectDataSet, b);
            e.AddItem(new ContextInfo(b.Second, ResolvedKind.DerivedColumn, ContextType.Argument));

            return true;
        }

        #pragma warning disable RCS1046 // Use asynchronous method name: method is not asynchronous
        internal bool TryResolveColumnReference(QueryOptionsNode a)
        #pragma warning restore RCS1046 // Use asynchronous method name
        {
            // Only these four string functions are considered.
            if (!a.Name.FullName2.NameIsAnyOf(["CHARINDEX", "PATINDEX", "SOUNDEX",
                "DIFFERENCE"]))
                return false;

            var c = a.Name.FullName2.ShiftedRight();

            ContextInfo? d;

            if (c.HasParent())
            {
                var e = Scope.Find(c.ShiftedRight());
                if (e == null) return false;
                d = e.FindItem(c.Name);
            }
            else
                d = Scope.FindItem(c.Name);

            // The owner must be a table or data-set column; the function name is then defined as a
            // Method reference to it.
            var f = d is { Type: ContextType.TableColumn or ContextType.DataSetColumn };
            if (!f) return false;

            DefineReference(a.Name, ContextType.Method, a, d);

            return true;
        }

        internal static bool TryBindConstructedName(SybaseBinder a, QueryOptionsNode b)
        {
            // Only IDENT_DBID is handled; the ContextInfo is kept so the construct can be attached
            // before the arguments are bound through the passed binder.
            if (!b.Name.FullName2.NameIs("IDENT_DBID")) return false;

            var c = new ContextInfo(b.Name, ResolvedKind.BuiltInFunction,
                ContextType.Function);

            c.AssignConstruct(b);

            foreach (var d in b.Options.Select(n => n.Operand)) a.BindNode(d);

            return true;
        }

        /// <summary>
        /// b is the select item's alias and may be null; c is passed by ref so the anonymous
        /// counter's increments reach the caller.
        /// </summary>
        private void AddMemberContext(AssignmentNode2 a, string? b, ref ProcessingState c)
        {
            var d = a.Value;

            // A simple-name value takes its type from GetMetaDataType and is named by the alias,
            // or by its own name when there is no alias.
            if (d is SimpleName f)
            {
                var h = TypeContextInfo.BuildFromMetadataType(GetMetaDataType(a.Value), null,
                    Parser.Omni.TypeType.BaseTypeDerivation);
                var i = new MemberContextInfo(
                    new FullyQualifiedName(b ?? f.Name, false),
                    ResolvedKind.Column, h, ContextType.Argument, null);

                c.Members.Add(i);

                return;
            }

            if (d is FullyQualifiedNameNode g)
            {
                // "$identity" with a GROUP BY adds every column from the group-by table sources
                // for that schema part.
                if (g.GetObjectName4() == "$identity" && c.Query.GroupByClause != null)
                {
                    c.Members.AddRange(CollectFromTableSources(c.Query.GroupByClause, g.GetSchemaName4()));

                    return;
                }

                // Otherwise candidates are the group-by source columns whose name equals the
                // reference without its parent.
                var k = CollectFromTableSources(c.Query.GroupByClause, g.GetSchemaName4())
                    .FindAll(e => e.Name == g.FullName2.WithoutParent())
                    .ToArray();

                // Only a single match counts; zero matches or several leave l null.
                var l = k != null && k.Length == 1 && k[0] != null
                    ? AsMemberContextInfo(k[0])
                    : null;

                ContextInfo m;

                // With an alias, the alias names the member; the type is copied from the single
                // match when there is one, otherwise a plain untyped context is made.
                if (!string.IsNullOrEmpty(b))
                {
                    var n = l?.TypeInfo;

                    m = n != null
                        ? new MemberContextInfo(new FullyQualifiedName(b, false),
                            ResolvedKind.Column, n, ContextType.Argument, null)
                        : new ContextInfo(new FullyQualifiedName(b, false),
                            ResolvedKind.Column, ContextType.Argument);
                }
                else
                {
                    // Without an alias, the matched context itself is reused; otherwise a plain
                    // context named after the object name is added.
                    m = l != null
                        ? k![0]
                        : new ContextInfo(new FullyQualifiedName(g.GetObjectName4(), false),
                            ResolvedKind.Column, ContextType.Argument);
                }

                c.Members.Add(m);

                return;
            }

            /*
             *  Simply create a dummy expression that
             *  we cannot explicitly identify the result for.
             */
            var j = TypeContextInfo.BuildFromMetadataType(GetMetaDataType(a.Value), null,
                Parser.Omni.TypeType.BaseTypeDerivation);

            // Unnamed expressions are numbered in order: the first gets "$Node_0", the next
            // "$Node_1", since the counter post-increments.
            c.Members.Add(new MemberContextInfo
            (
                new FullyQualifiedName(b ?? "$Node_" + c.AnonymousCounter++, false),
                ResolvedKind.Column, j, ContextType.Argument, null
            ));
        }

        /// <summary>
        /// For example (null, 5) gives 5, (3, 7) gives 7 and (null, null) gives null.
        /// </summary>
        internal static int? MaxOfNullables(int? a, int? b)
        {
            /*
             *  If type a is NULL; return B.
             *
             *  If type b is NULL; return A.
             */

            if (a is null)
                return b;

            if (b is null)
                return a;

            /*
             *  Return the maximum of A and B.
             */
            return Math.Max(a.Value, b.Value);
        }

        /// <summary>
        /// The value is bound as an identifier rather than as a general node.
        /// </summary>
        private void BindHeader(EncryptorOptionNode a) =>
            BindIdentifier(a.Value);

        private void BindContentNode(ContentNode a) =>
            BindNode(a.Content);

        internal static void SkipPlaceholderNode4(PlaceholderNode4 a) { }

        internal static void SkipMarker(Marker a) { }

        internal static void SkipEmptyNode3(EmptyNode3 a) { }

        internal static void SkipPlaceholderNode10(PlaceholderNode10 a) { }

        internal static void SkipEmptyNode6(EmptyNode6 a) { }

        internal static void SkipConstraintNode3(ConstraintNode3 a) { }

        internal static void SkipPlainNode(PlainNode a) { }

        /// <summary>
        /// Only the left side is bound; the right side is not visited.
        /// </summary>
        void BindArgumentValue(FlaggedPairNode4 a)
        {
            BindNode(a.Left);
        }

        /// <summary>
        /// The select-item logic is reused with Parameter as the context kind.
        /// </summary>
        private void BindParameter(AssignmentNode2 a) =>
            BindSelectItem(a, ContextType.Parameter);

        /// <summary>
        /// null is passed as the first argument of BindProcedureParameter.
        /// </summary>
        private void BindBuiltInArgument(FlaggedPairNode4 a) => BindProcedureParameter(null, a);

        /// <summary>
        /// Being a struct, this state must be passed by ref for AnonymousCounter changes to persist
        /// between select items.
        /// </summary>
        private struct ProcessingState
        {
            public List<ContextInfo> Members;
            public QuerySpecification Query;
            public SybaseBinder Binder;
            public int AnonymousCounter;
        }
    }
}
