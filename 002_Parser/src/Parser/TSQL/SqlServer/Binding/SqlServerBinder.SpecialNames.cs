/*
 * Binds names in SQL Server script nodes to context entries. Many statement visitors do nothing,
 * while others pass a child name to a resolver for a partition function, sequence, trigger,
 * procedure or function. TryBindName runs a chain of binders over a call-like node: date-part
 * arguments, one special name, a column method, then a reserved-name set. If one of them claims
 * the name without resolving it, the name is marked as a built-in function. Column helpers look a
 * column up through Scope, either under its parent or directly, and record a method or
 * table-valued method reference; BuildMemberContexts appends a query's output columns to a
 * QueryState passed by reference.
 */
using System.Collections.Generic;
using System.Linq;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Omni;
using Parser.TSQL.Base;
using TypeType = Parser.Omni.TypeType;
using Parser.TSQL.Base.Ast;
using Util.Extensions;

namespace Parser.TSQL.SqlServer.Binding;

public partial class SqlServerBinder : BaseBinder
{
    private void BindPartitionFunction(OtherSingleChildStatement node)
    {
        BaseContextManager.ResolveAs(node.Child, ResolvedKind.PartitionFunction, ContextType.Function);
    }

    private static void VisitEmptyStatement(SingleOperandStatement2 node) { }

    private void BindStatementItems(ItemListStatement3 node)
    {
        // Each item is resolved as a function reference, with the statement as its context.
        node.Items.ForEach(item => ResolveFunctionReference(item, node));
    }

    private static void VisitSchemaNode(SingleChildStatement2 node) { }

    private static void VisitAssemblyNode(TargetStatement node) { }

    private static void VisitCertificateNode(WrapperStatement7 node) { }

    private static void VisitCredentialNode(SkipStatementNode node) { }

    private static void VisitEndpointNode(BodyStatement node) { }

    private static void VisitEventNotificationNode(ListStatementNode node) { }

    private static void VisitExternalDataSourceNode(SingleExpressionStatement2 node) { }

    private static void VisitExternalFileFormatNode(SingleOperandStatement node) { }

    private static void VisitLoginNode(FlagStatement2 node) { }

    private static void VisitMessageTypeNode(StatementBlock node) { }

    private static void VisitQueueNode(TableListStatement node) { }

    private static void VisitRouteNode(ExpressionStatementNode node) { }

    private static void VisitServiceNode(WrappedStatement9 node) { }

    private static void VisitSignatureNode(SingleNameStatement2 node) { }

    private static void VisitSynonymNode(WrapperStatement8 node) { }

    private static void VisitTriggerNode(ClauseNode3 node) { }

    private static void VisitUserNode(ItemListStatement node) { }

    private static void VisitXmlSchemaNode(FlaggedStatement node) { }

    private void BindAlterNode(OptionStatement4 node) => ResolveSequenceReference(node.Target, node);

    private void BindTableNode(DropTriggerStatement node)
    {
        // Each trigger name is resolved against every scope visible from the statement, not only
        // the innermost one.
        node.Names.ForEach(name => ResolveObjectReference(name, ContextType.Trigger, node, node.GetAllScope()));
    }

    private static void VisitTypeNode(OptionalStatement2 node) { }

    private static void VisitViewNode(FlaggedStatement3 node) { }

    private void BindIndexNode(OptionStatement node)
    {
        // Each option is resolved as a procedure reference.
        node.Options.ForEach(option => ResolveProcedureReference(option, node));
    }

    private static void VisitFunctionNode(StatementWrapper2 node) { }

    private static void VisitProcedureNode(WrappedStatement5 node) { }

    private static void VisitDatabaseNode(WrappedStatement node) { }

    /// <summary>
    /// Returns false without binding anything when the name, its object identifier or the argument
    /// list is missing; TryBindFunctionArguments relies on this because it reads Options[0]. The
    /// binders are tried with short-circuit OR, so only the first one that returns true takes any
    /// action.
    /// </summary>
    private bool TryBindName(QueryOptionsNode node)
    {
        FullyQualifiedNameNode name = node.Name;
        if (name == null || name.ObjectIdentifier == null || node.Options.Count == 0)
        {
            return false;
        }

        string upperName = node.Name.GetObjectName4().ToUpperInvariant();
        bool handled = TryBindFunctionArguments(node, upperName)
            || TryBindSpecialFunction(node, upperName)
            || TryBindColumnReference(node)
            || TryBindReservedKeyword(node, upperName);

        // The special-name and reserved-name binders can claim a node without resolving its name.
        // Creating a built-in function ContextInfo on the name node is the whole step, and the
        // instance is not kept.
        if (handled && !node.Name.IsResolved)
        {
            new ContextInfo(node.Name, ResolvedKind.BuiltInFunction, ContextType.Function, null);
        }

        return handled;
    }

    private bool TryBindReservedKeyword(QueryOptionsNode node, string upperName)
    {
        // A name in BaseTSqlSemanticEngine.antl is claimed, and each argument operand is bound
        // normally.
        if (BaseTSqlSemanticEngine.antl.Contains(upperName))
        {
            node.Options.ForEach(option => BindNode(option.Operand));
            return true;
        }

        return false;
    }

    private bool TryBindSpecialFunction(QueryOptionsNode node, string upperName)
    {
        // Claims the node for one fixed name and leaves its arguments unbound; TryBindName then
        // gives the name a built-in function context.
        return upperName == StringResolver.GetString(-322443605);
    }

    private bool TryBindFunctionArguments(QueryOptionsNode node, string upperName)
    {
        // For four fixed names, a plain-name first argument becomes a date part. A first argument
        // of any other kind is left unbound, and all later arguments are bound normally.
        if (upperName == StringResolver.GetString(-322564532)
            || upperName == StringResolver.GetString(-322567071)
            || upperName == StringResolver.GetString(-322564569)
            || upperName == StringResolver.GetString(-322439045))
        {
            var firstArgument = node.Options[0].Operand as FullyQualifiedNameNode;
            if (firstArgument != null)
            {
                new ContextInfo(firstArgument, ResolvedKind.DatePart, ContextType.BuiltIn, null);
            }

            foreach (SqlExpression argument in node.Options.Skip(1).Select(option => option.Operand))
            {
                BindNode(argument);
            }

            return true;
        }

        return false;
    }

    internal bool TryBindColumnFromScope(QueryOptionsNode node)
    {
        // A method on a column needs a name with more than one part. ShiftedRight is applied once
        // to reach the column, and again to reach its parent.
        if (!node.Name.HasSchema())
        {
            return false;
        }

        FullyQualifiedName name = node.Name.FullName2.ShiftedRight();
        ContextInfo column;
        // A column with no parent is looked up in the enclosing CreateTableStatement7's info, so
        // outside such a statement the call is not claimed.
        if (!name.HasParent())
        {
            var parentStatement = node.FindParentOfType<CreateTableStatement7>();
            if (parentStatement == null)
            {
                return false;
            }
            column = parentStatement.Info.FindItem(name.Name);
        }
        else
        {
            var parent = Scope.Find(name.ShiftedRight());
            if (parent == null)
            {
                return false;
            }
            column = parent.FindItem(name.Name);
        }

        if (column == null)
        {
            return false;
        }

        string methodName = node.Name.GetObjectName4().ToUpperInvariant();
        // Only these ten method names are claimed; a column found under any other method name
        // still gives false.
        if (methodName == StringResolver.GetString(-322550950)
            || methodName == StringResolver.GetString(-322550968)
            || methodName == StringResolver.GetString(-322550983)
            || methodName == StringResolver.GetString(-322551000)
            || methodName == StringResolver.GetString(-322550924)
            || methodName == StringResolver.GetString(-322667920)
            || methodName == StringResolver.GetString(-322667932)
            || methodName == StringResolver.GetString(-322667948)
            || methodName == StringResolver.GetString(-322667961)
            || methodName == StringResolver.GetString(-322443282))
        {
            new ContextInfo(node.Name, ResolvedKind.BuiltInMethod, ContextType.BuiltIn, null);
            return true;
        }

        return false;
    }

    internal static bool TryBindDataSetColumn(SqlServerBinder binder, TripleOperandNode node)
    {
        // Claims a call with one fixed method name on a data set column. The target name becomes a
        // table-valued method referring to that column. node.First is declared in Scope as a
        // derived table, and node.Second is added to it as a derived data set column.
        QueryOptionsNode target = node.Target;
        if (!target.Name.FullName2.NameIs(StringResolver.GetString(-322667109)))
        {
            return false;
        }

        ContextInfo column;
        FullyQualifiedName name = target.Name.FullName2.ShiftedRight();
        if (name.HasParent())
        {
            var parent = binder.Scope.Find(name.ShiftedRight());
            if (parent == null)
            {
                return false;
            }
            column = parent.FindItem(name.Name);
        }
        else
        {
            // Without a parent, the column is searched for directly in the current Scope.
            column = binder.Scope.FindItem(name.Name);
        }

        // Columns of any other kind are rejected.
        if (column == null || column.Type != ContextType.DataSetColumn)
        {
            return false;
        }

        DefineReference(target.Name, ContextType.TableValuedMethod, target, column);
        ContextInfo alias = binder.Scope.Declare(node.First, ContextType.DerivedTable, node);
        var aliasColumn = new ContextInfo(node.Second, ResolvedKind.DerivedColumn, ContextType.DataSetColumn, null);
        alias.AddItem(aliasColumn);
        return true;
    }

    internal bool TryBindColumnReference(QueryOptionsNode node)
    {
        // Uses the same lookup as TryBindDataSetColumn, but accepts four method names and either
        // table or data set columns, and records a Method reference.
        string[] methodNames = [StringResolver.GetString(-322667121), StringResolver.GetString(-322667133), StringResolver.GetString(-322667081), StringResolver.GetString(-322667093)];
        if (!node.Name.FullName2.NameIsAnyOf(methodNames))
        {
            return false;
        }

        FullyQualifiedName name = node.Name.FullName2.ShiftedRight();
        ContextInfo column;
        if (name.HasParent())
        {
            var parent = Scope.Find(name.ShiftedRight());
            if (parent == null)
            {
                return false;
            }
            column = parent.FindItem(name.Name);
        }
        else
        {
            column = Scope.FindItem(name.Name);
        }

        if (column == null || (column.Type != ContextType.TableColumn && column.Type != ContextType.DataSetColumn))
        {
            return false;
        }

        DefineReference(node.Name, ContextType.Method, node, column);
        return true;
    }

    internal static bool TryBindBracketedName(SqlServerBinder binder, QueryOptionsNode node)
    {
        // For one fixed name, the context is tied to the whole node through AssignConstruct before
        // each argument operand is bound.
        if (!node.Name.FullName2.NameIs(StringResolver.GetString(-322447140)))
        {
            return false;
        }

        var context = new ContextInfo(node.Name, ResolvedKind.BuiltInFunction, ContextType.Function, null);
        context.AssignConstruct(node);
        foreach (SqlExpression operand in node.Options.Select(option => option.Operand))
        {
            binder.BindNode(operand);
        }

        return true;
    }

    /// <summary>
    /// Returns the built-in objects, built once (BuiltInObjects.Populate) on first use.
    /// </summary>
    public static IReadOnlyCollection<ContextInfo> BuildMasterContext()
        => builtInObjects.Value;

    /// <summary>
    /// Appends exactly one output column context to state.Contexts for each select assignment,
    /// except in the expansion case below, which adds all matching source contexts.
    /// </summary>
    private void BuildMemberContexts(AssignmentNode2 assignment, string alias, ref QueryState state)
    {
        SqlExpression value = assignment.Value;
        if (value is SimpleName simpleName)
        {
            // A plain name takes its type from metadata and is named by the alias if present,
            // otherwise by itself.
            TypeContextInfo typeInfo = TypeContextInfo.BuildFromMetadataType(ResolveMetaDataType(assignment.Value), null, TypeType.BaseTypeDerivation);
            var member = new MemberContextInfo(new FullyQualifiedName(alias ?? simpleName.Name, false), ResolvedKind.QueryColumn, typeInfo, ContextType.DataSetColumn, null, null);
            state.Contexts.Add(member);
            return;
        }

        if (value is FullyQualifiedNameNode column)
        {
            // If the column's object name equals one fixed string and a GROUP BY exists, the
            // column expands to every table-source context under its schema name.
            if (column.GetObjectName4() == StringResolver.GetString(-322505900) && state.Query.GroupByClause != null)
            {
                state.Contexts.AddRange(GetContextsFromTableSources(state.Query.GroupByClause, column.GetSchemaName4()));
                return;
            }

            // The same GroupByClause argument is passed here, and on this path it can be null.
            // Candidates are the source contexts whose name equals the column name without its
            // parent.
            ContextInfo[] matches = GetContextsFromTableSources(state.Query.GroupByClause, column.GetSchemaName4())
                .FindAll(context => context.Name == column.FullName2.WithoutParent())
                .ToArray();

            // Only exactly one match is used. Zero or several matches, or a match that
            // AsMemberContext does not convert, leave memberContext null.
            MemberContextInfo memberContext = matches != null && matches.Length == 1 && matches[0] != null
                ? AsMemberContext(matches[0])
                : null;

            ContextInfo result;
            // With an alias, the column is renamed to the alias and keeps the match's type when
            // one is known; otherwise it is untyped.
            if (!alias.IsNullOrEmpty())
            {
                TypeContextInfo typeInfo = memberContext?.TypeInfo;
                result = typeInfo != null
                    ? new MemberContextInfo(new FullyQualifiedName(alias, false), ResolvedKind.QueryColumn, typeInfo, ContextType.DataSetColumn, null, null)
                    : new ContextInfo(new FullyQualifiedName(alias, false), ResolvedKind.QueryColumn, ContextType.DataSetColumn, null);
            }
            else
            {
                // Without an alias, the single match is reused as it is; if there is none, an
                // untyped column named by the object name is created.
                result = memberContext != null
                    ? matches[0]
                    : new ContextInfo(new FullyQualifiedName(column.GetObjectName4(), false), ResolvedKind.QueryColumn, ContextType.DataSetColumn, null);
            }

            state.Contexts.Add(result);
            return;
        }

        TypeContextInfo expressionType = TypeContextInfo.BuildFromMetadataType(ResolveMetaDataType(assignment.Value), null, TypeType.BaseTypeDerivation);
        // An unaliased expression gets a fixed prefix plus the counter, which then increments. For
        // example, counter 0 yields prefix0, and the next unaliased expression yields prefix1.
        string columnName = alias ?? StringResolver.GetString(-322677515) + state.Counter++;
        state.Contexts.Add(new MemberContextInfo(new FullyQualifiedName(columnName, false), ResolvedKind.QueryColumn, expressionType, ContextType.DataSetColumn, null, null));
    }

    /// <summary>
    /// Treats null as unknown: (null, 5) gives 5, (3, 7) gives 7, and (null, null) gives null.
    /// </summary>
    internal static int? MaxLength(int? a, int? b)
    {
        if (a == null)
        {
            return b;
        }

        if (b == null)
        {
            return a;
        }

        return Math.Max(a.Value, b.Value);
    }

    private void BindPivotClause(EncryptorOptionNode node) => ResolveSimpleName(node.Value);

    private void BindUnpivotClause(ContentNode node) => BindNode(node.Content);

    internal static void VisitOrderByNode(PlaceholderNode4 node) { }

    internal static void VisitGroupByNode(Marker node) { }

    internal static void VisitHavingNode(EmptyNode3 node) { }

    internal static void VisitWindowNode(PlaceholderNode10 node) { }

    internal static void VisitOverNode(EmptyNode6 node) { }

    internal static void VisitCteNode(ConstraintNode3 node) { }

    internal static void VisitValuesNode(PlainNode node) { }

    private void BindSetNode(FlaggedPairNode4 node) => BindNode(node.Left);

    /// <summary>
    /// A parameter assignment is bound as an aliased column of kind Parameter.
    /// </summary>
    private void BindParameterNode(AssignmentNode2 node) => BindAliasedColumn(node, ContextType.Parameter);

    /// <summary>
    /// Binds a declaration as a procedure parameter with no owning procedure.
    /// </summary>
    private void BindDeclareNode(FlaggedPairNode4 node) => BindProcedureParameter(null, node);

    /// <summary>
    /// A struct passed by ref, so Counter increments and added contexts carry across
    /// BuildMemberContexts calls.
    /// </summary>
    private struct QueryState
    {
        public List<ContextInfo> Contexts;
        public QuerySpecification Query;
        public SqlServerBinder Binder;
        public int Counter;
    }
}
