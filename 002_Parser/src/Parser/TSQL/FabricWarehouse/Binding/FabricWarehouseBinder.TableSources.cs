/*
 * Binds names in a parsed script to their declarations held in nested scopes. Table sources are
 * dispatched by kind to handlers that first bind their inner expressions, then declare aliases,
 * tables or columns in the current Scope, often linking the new context to an existing one with
 * MakeReferenceTo so later column lookups can follow it. Statement work runs in two passes:
 * headers first (schema variables, then object declarations with CurrentSchema restored
 * afterwards), then bodies. Errors are kept in a private list that GetErrors copies out. Static
 * helpers read results after binding, either the resolved context under a source offset or the
 * schema objects a declaration depends on.
 */
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.FabricWarehouse.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.FabricWarehouse;
using Util.Extensions;

using System;
using System.Collections.Generic;
using System.Linq;

namespace Parser.TSQL.FabricWarehouse.Binding;

///<summary>
/// A Binder is responsible for resolving an object name to its declaration.
///Given a possibly fully-qualified object name, the binder will attempt to resolve it to its declaration.
///In cases where a column name could refer to multiple declarations, the binder will indicate the
///issue as an error. This is a fundamentally different operation than hooking a name up to its declaration,
///which the Resolver does in the compilation step.
///
///A <see cref="FabricWarehouseBinder"/> is a "FabricWarehouse-aware" implementation of a Binder, which is able to resolve objects
///with an understanding of the way the Microsoft FabricWarehouse classes types and schemas in relation
///to implicitly available types and functions. It does not itself enforce any explicit configuration.
///Instead, it relies on the Context provider provided at construction.
///</summary>
public partial class FabricWarehouseBinder : BaseBinder
{
	/// <summary>
	/// Filled only by AddError; GetErrors hands out a copy through ToArray, so callers cannot
	/// change this list.
	/// </summary>
	private readonly List<SemanticError> errorHistory = new();

	/// <summary>
	/// Null input is ignored. Each case passes the node member that its handler expects and returns
	/// at once, so control reaches the throw only for a kind with no case here; a new
	/// TableSourceType needs its own case.
	/// </summary>
	private void BindTableSource(TableSourceNode? ast)
	{
		if (ast is null)
			return;

		switch (ast.GetSourceType())
		{
			case TableSourceType.TableNameAlias:
				BindTableNameAlias(ast.TableReference);
				return;
			case TableSourceType.Rowset:
				BindRowset(ast.OptionClause);
				return;
			case TableSourceType.FullTextSearchFunction:
				BindFullTextSearch(ast.JoinHints);
				return;
			case TableSourceType.UserDefinedFunction:
				BindUserDefinedFunction(ast.PivotClause);
				return;
			case TableSourceType.OpenJson:
				BindOpenJson(ast.TailClause);
				return;
			case TableSourceType.OpenXml:
				BindOpenXml(ast.UnpivotClause);
				return;
			case TableSourceType.DerivedTable:
				BindDerivedTable(ast.SampleClause);
				return;
			case TableSourceType.JoinedTable:
				BindTableJoin(ast.JoinedTable);
				return;
			case TableSourceType.Pivot:
				BindPivot(ast.HintClause);
				return;
			case TableSourceType.Unpivot:
				BindUnpivot(ast.ForClause);
				return;
			case TableSourceType.Variable:
				BindVariable(ast.WhereClause);
				return;
			case TableSourceType.VariableFunctionCall:
				BindVariableFunctionCall(ast.WithClause);
				return;
			// A parenthesized join goes through the same join binder as an unparenthesized one,
			// using OperandTable.
			case TableSourceType.ParenthesizedJoinedTable:
				BindTableJoin(ast.OperandTable);
				return;
			case TableSourceType.GenerateSeries:
				BindGenerateSeries(ast.OrderClause);
				return;
			case TableSourceType.Predict:
				BindPredict(ast.LockClause);
				return;
			case TableSourceType.StringSplit:
				BindStringSplit(ast.AnnotationNode);
				return;
		}

		throw new ArgumentOutOfRangeException();
	}

	/// <summary>
	/// The two argument nodes are bound before the alias is declared, so they cannot resolve to
	/// that alias. The alias exposes exactly one column, VALUE.
	/// </summary>
	private void BindStringSplit(AssignmentNode3 stringSplitSource)
	{
		BindNode(stringSplitSource.Second);
		BindNode(stringSplitSource.Third);

		var stringSplit = stringSplitSource.Fourth;
		// With no alias, the method ends after binding the arguments and nothing is declared.
		if (stringSplit == null)
			return;

		Scope
			.Declare(stringSplit, ContextType.Alias)
			.AddItem(
					new ContextInfo(
						new FullyQualifiedName("VALUE", false),
						ResolvedKind.Column,
						ContextType.Field
					)
				);
	}

	/// <summary>
	/// Binds Second as a column reference, First as an expression and Fourth's column list, then
	/// declares Third as an alias with no items, so nothing is added here for columns qualified by
	/// that alias.
	/// </summary>
	private void BindPredict(QuadPartNode predictTableReference)
	{
		BindColumnReference(predictTableReference.Second);
		BindNode(predictTableReference.First);
		BindColumnList(predictTableReference.Fourth);

		var predict = predictTableReference.Third;
		if (predict != null)
		{
			Scope.Declare(predict, ContextType.Alias);
		}
	}

	/// <summary>
	/// A null list is skipped. For each item, Left and Right are bound as identifiers and Alias is
	/// passed to BindNoOp.
	/// </summary>
	private void BindColumnList(ColumnListNode2? columnList)
	{
		if (columnList != null)
			columnList.Columns
				.ForEach(BindColumnItem);
	}

	private void BindColumnItem(JoinNode columnItem)
	{
		BindIdentifier(columnItem.Left);
		BindNoOp(columnItem.Alias);
		BindIdentifier(columnItem.Right);
	}

	/// <summary>
	/// All three children are bound, in the order First, Third, Second.
	/// </summary>
	private void BindGenerateSeries(TripleChildNode generateSeriesSource)
	{
		BindNode(generateSeriesSource.First);
		BindNode(generateSeriesSource.Third);
		BindNode(generateSeriesSource.Second);
	}

    private void BindVariableFunctionCall(ColumnSetNode ast) { }

	/// <summary>
	/// If the variable is not found in the scope chain, the method returns and declares nothing.
	/// </summary>
	private void BindVariable(BinaryOperandNode ast)
	{
		var name = ast.LeftOperand;
		var variableContext = Scope.Find(name.FullName2);
		if (variableContext == null)
			return;

		// With an alias, the alias is declared as a table that refers to the variable's context
		// and receives a copy of its items, so alias-qualified columns resolve against the
		// variable's columns.
		if (ast.RightOperand != null)
		{
			var reference = new ContextInfo(name, ResolvedKind.Variable, ContextType.Table);
			reference.MakeReferenceTo(variableContext);
			var aliasContext = Scope.Declare(ast.RightOperand, ContextType.Table);
			aliasContext.MakeReferenceTo(variableContext);
			aliasContext.AddItems(variableContext.Items);
			return;
		}

		// Without an alias, the variable name itself is declared as a table, and its Info is
		// linked to the variable's context.
		Scope.Declare(name, ContextType.Table);
		name.Info.MakeReferenceTo(variableContext);
	}

	/// <summary>
	/// The inner content is bound first: a subquery, or each row of a VALUES list. DML kinds bind
	/// nothing here, and any other kind throws. If Part7 (the alias) is present, it is declared
	/// afterwards, so the inner content cannot see it.
	/// </summary>
	private void BindDerivedTable(DerivedTableNode ast)
	{
		switch (ast.GetDerivedTableType())
		{
			case DerivedTableType.Subquery:
				BindQueryExpression(ast.Part1, false);
				break;
			case DerivedTableType.Values:
				BindValuesRows(ast.Part2);
				break;
			case DerivedTableType.Delete:
			case DerivedTableType.Insert:
			case DerivedTableType.Merge:
			case DerivedTableType.Update:
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}

		if (ast.Part7 != null)
		{
			Scope.Declare(ast.Part7, ContextType.Alias);

			// For a subquery, the alias receives the query's output contexts from
			// GetContextsForQuery, and each entry of Items is declared as a field. For VALUES only
			// the fields are declared, so the alias itself has no items.
			switch (ast.GetDerivedTableType())
			{
				case DerivedTableType.Subquery:
					var items = GetContextsForQuery(ast.Part1);
					ast.Part7.Info.AddItems(items);
					ast.Items.ForEach(aliasColumn => 
					{
						Scope.Declare(aliasColumn, ContextType.Field);
					});
					break;
				case DerivedTableType.Values:
					ast.Items.ForEach(aliasColumn =>
					{
						Scope.Declare(aliasColumn, ContextType.Field);
					});
					break;
			}
		}
	}

	private void BindValuesRows(EntryListNode3 expression)
	{
		expression.Entries
			.ForEach(BindNamedTarget);
	}

	/// <summary>
	/// Language is bound as a column reference. When Query is present it is declared as an alias
	/// with two fixed columns, KEY and RANK, so alias.KEY and alias.RANK can resolve.
	/// </summary>
	private void BindFullTextSearch(FullTextSearchNode searchFunction)
	{
		BindColumnReference(searchFunction.Language);
		if (searchFunction.Query != null)
		{
			var context = Scope.Declare(searchFunction.Query, ContextType.Alias);
			var key = new ContextInfo(new FullyQualifiedName("KEY", false), ResolvedKind.Column,
				ContextType.Column);
			context.AddItem(key);
			var rank = new ContextInfo(new FullyQualifiedName("RANK", false), ResolvedKind.Column,
				ContextType.Column);
			context.AddItem(rank);
		}
		BindNode(searchFunction.SearchKey);
		BindNode(searchFunction.SearchValue);
		BindNode(searchFunction.Options);
		searchFunction.Columns
			.ForEach(BindColumnReference);
	}

	/// <summary>
	/// A null node is ignored. Each option declares one output column through BindJsonColumn.
	/// </summary>
	private void BindOpenJson(TableOptionsNode5 ast)
	{
		if (ast == null)
			return;

		BindNode(ast.Name);
		BindIdentifier(ast.Owner);
		ast.Options.ForEach(BindJsonColumn);
	}

	/// <summary>
	/// The column is declared directly in the current scope with kind Declared. Its Source is only
	/// passed to BindNoOp.
	/// </summary>
	private void BindJsonColumn(SelectClauseNode column)
	{
		var columnContext = new ContextInfo(column.Target, ResolvedKind.Declared, ContextType.Column);
		Scope.Declare(columnContext);
		BindNoOp(column.Source);
	}

	/// <summary>
	/// Arguments are bound before the name lookup.
	/// </summary>
	private void BindUserDefinedFunction(TripleOperandNode ast)
	{
		var call = ast.Target;
		call.Options.ForEach(BindFunctionArgument);

		var existingObj = FindObject(call.Name.FullName2);
		// Only an existing object of type Function is linked here. With an alias, the alias
		// becomes a table that refers to the function and receives a copy of its items. Without
		// one, the call name is declared as a Function together with the call node.
		if (existingObj != null && existingObj.Type == ContextType.Function)
		{
			if (ast.First != null)
			{
				var aliasContext = Scope.Declare(ast.First, ContextType.Table);
				aliasContext.MakeReferenceTo(existingObj);
				aliasContext.AddItems(existingObj.Items);
				return;
			}

			Scope.Declare(call.Name, ContextType.Function, call);
			call.Name.Info.MakeReferenceTo(existingObj);
			return;
		}

		// Any other outcome (not found, or found with a different type) falls through to
		// TryBindDataSetColumnReference.
		TryBindDataSetColumnReference(this, ast);
	}

	private void BindFunctionArgument(WrappedNode6 argument)
	{
		BindNode(argument.Operand);
	}

    /// <summary>
    /// Any script with this source kind stops binding with TranspilationNotImplementedException.
    /// </summary>
    private void BindOpenXml(MultiPartNode ast)
    {
        throw new TranspilationNotImplementedException();
	}

	private void BindRowset(CompoundNode ast)
	{
	}

	/// <summary>
	/// The name is looked up first in the scope chain, and only when that yields null through
	/// FindObjectByName. The table name is always declared and linked to the lookup result,
	/// whichever it is.
	/// </summary>
	private void BindTableNameAlias(NamedObjectReference ast)
	{
		var name = ast.Name;
		var alias = ast.Alias;
		var existingObj = Scope.Find(name);
		existingObj ??= FindObjectByName(name);

		var createdContext = Scope.Declare(name, ContextType.Table, ast);
		createdContext.MakeReferenceTo(existingObj);

		// Schema holds the system-time clause for this source and is bound before the alias is
		// handled.
		BindSystemTime(ast.Schema);
		if (alias == null) return;

		// The alias refers to the table context created above, not straight to the found object,
		// so alias lookups pass through that context.
		var aliasContext = Scope.Declare(alias, ContextType.Alias);
		aliasContext.MakeReferenceTo(createdContext);
	}

	/// <summary>
	/// Null means there is no clause. Each period type binds only its own nodes, All binds nothing,
	/// and an unlisted type throws.
	/// </summary>
	private void BindSystemTime(SystemTimePeriod? options)
	{
		if (options == null)
			return;

		switch (options.GetPeriodType())
		{
			case SystemTimeType.AsOf:
				BindNode(options.StartColumn);
				return;
			case SystemTimeType.Between:
				BindNode(options.EndColumn);
				BindNode(options.RetentionPeriod);
				return;
			case SystemTimeType.ContainedIn:
				BindNode(options.HistoryTable);
				BindNode(options.PeriodName);
				return;
			case SystemTimeType.FromTo:
				BindNode(options.PeriodStart);
				BindNode(options.PeriodEnd);
				return;
			case SystemTimeType.All:
				return;
		}

		throw new ArgumentOutOfRangeException();
	}

	/// <summary>
	/// The source is bound first, so its objects are in scope before the pivot's own expressions
	/// are bound.
	/// </summary>
	private void BindPivot(ThreePartNode2 ast) 
	{
		BindTableSource(ast.Source); // this might add the objects
		var pivot = ast.Target;
		BindNode(pivot.Primary);
		BindColumnReference(pivot.Name);

		// The pivot output is declared in the nearest enclosing SelectStatement scope, or else in
		// a CreateViewStatement3 scope, not in the current Scope. With neither, nothing is
		// declared and no output columns are registered.
		var scope = ast.FindParentOfType<SelectStatement>()?.Scope
			?? ast.FindParentOfType<CreateViewStatement3>()?.Scope;

		var pivotContext = scope?.Declare(ast.Condition, ContextType.Unknown, ast);

		if (pivotContext == null)
			return;

		// Each item of Target.Items becomes one column of the pivot context.
		foreach (var forClause in ast.Target.Items)
		{
			var column = new ContextInfo(forClause, ResolvedKind.Column, ContextType.Column);
			pivotContext.AddItem(column);
		}
	}

	/// <summary>
	/// Binds the source, then Footer as a column reference. No alias or output columns are declared
	/// here.
	/// </summary>
	private void BindUnpivot(UnpivotClause2 ast)
	{
		BindTableSource(ast.First); // this might add the objects

		var unpivot = ast.Second;
		BindColumnReference(unpivot.Footer);
	}

	/// <summary>
	/// A null block is ignored.
	/// </summary>
	private void BindStatementBodiesOf(StatementBlock3 a)
	{
		if (a == null)
			return;

		BindStatementBodies(a.Statements);
	}

	/// <summary>
	/// Scope is switched to the procedure's own scope before its statements are bound, and this
	/// method does not switch it back.
	/// </summary>
	private void EnterProcedureScope(CreateProcedureStatement stmt)
	{
		Scope = stmt.Scope;

		BindStatementBodies(stmt.Statements);
	}

	/// <summary>
	/// The finally block pops the procedure scope even when a parameter fails to bind, so the outer
	/// scope is restored. Each bound parameter is added to the procedure context, while the body is
	/// bound separately by EnterProcedureScope.
	/// </summary>
	private void DeclareProcedureParameters(CreateProcedureStatement stmt)
	{
		var procContext = DeclareObjectAndEnterScope(stmt.ProcedureName, stmt, ContextType.Procedure);

		try
		{
			// parameters for procedure
			foreach (var param in stmt.ProcedureParameters)
			{
				var paramContext = BindParameter(param);
				procContext.AddParameter(paramContext);
			}
		}
		finally
		{
			PopScope();
		}
	}

	/// <summary>
	/// CurrentSchema is saved and then restored in finally, so a handler may change it for a
	/// qualified name without affecting later statements, even when it throws. Unlisted declaration
	/// kinds return without binding.
	/// </summary>
	public override void BindObjectDeclarationHeader(IObjectDeclaration statement)
	{
		var originalSchema = CurrentSchema;

		try
		{
			switch (statement)
			{
				case CreateSequenceStatement2 x:
					DeclareProcedureHeader(x);
					break;
				case CreateTableStatement3 x:
					BindTableDefinition(x);
					break;
				case CreateExternalTableStatement x:
					BindExternalTableDefinition(x);
					break;
				case CreateViewStatement3 x:
					BindViewDeclaration(x);
					break;
				case CreateViewStatement2 x:
					BindIndexedViewDeclaration(x);
					break;
				case CreateProcedureStatement procedure:
					DeclareProcedureParameters(procedure);
					break;
				case CreateFunctionStatement x:
					BindRoutineDeclaration(x);
					break;
				case CreateTriggerStatement x:
					BindTriggerDefinition(x);
					break;
				case CreateSynonymStatement x:
					BindObjectDeclarationScope(x);
					break;
				default:
					return;
			}
		}
		finally
		{
			CurrentSchema = originalSchema;
		}
	}

	/// <summary>
	/// Declares the sequence name as a ScalarFunction and enters its scope; the returned context is
	/// discarded.
	/// </summary>
	private void DeclareProcedureHeader(CreateSequenceStatement2 a)
	{
		DeclareObjectAndEnterScope(a.SequenceName, a, ContextType.ScalarFunction);
		PopScope();
	}

	/// <summary>
	/// Declares each top-level SingleChildStatement4, then every one nested below it found by the
	/// recursive scan.
	/// </summary>
	private void DeclareSchemaNodes(AstNode[] nodes)
	{
		var decls = nodes
			.OfType<SingleChildStatement4>();
		
		foreach (var decl in decls)
		{
			DeclareSchemaNode(decl);

			foreach (var item in decl.GetAllChildrenRecursivelyOfType<SingleChildStatement4>())
			{
				DeclareSchemaNode(item);
			}
		}
	}

	/// <summary>
	/// The variable goes into the scope returned by GetTargetScope, not necessarily the current
	/// Scope.
	/// </summary>
	internal void DeclareSchemaNode(SingleChildStatement4 param)
	{
		var c = GetTargetScope();
		c.Declare(param.Body, ContextType.Variable);
	}	

	/// <summary>
	/// The input is materialized once (an existing Statement[] is reused), because it is walked
	/// here and again by the base class.
	/// </summary>
	protected override void BindStatementHeaders(IEnumerable<AstNode> statementNodes)
	{
		var statements = statementNodes as Statement[] ?? statementNodes.ToArray();

		// Every top-level and nested SingleChildStatement4 is declared before the base header
		// pass, so these variables already exist when other headers bind.
		foreach (var node in statements)
		{
			if (node is SingleChildStatement4 decl)
				DeclareSchemaNode(decl);

			var recusiveCheck = node.GetAllChildrenRecursivelyOfType<SingleChildStatement4>();

			foreach (var item in recusiveCheck)
			{
				DeclareSchemaNode(item);
			}
		}

		base.BindStatementHeaders(statements);
	}

	/// <summary>
	/// Identifier comparison rules come entirely from the current context manager.
	/// </summary>
	internal bool IsSameIdentifier(string id, SimpleName other)
		=> Context.IsSameIdentifier(id, other);

	internal SemanticError[] GetErrors() => errorHistory.ToArray();

    private void AddError(SemanticError err)
    {
        this.errorHistory.Add(err);
    }

    /// <summary>
    /// The cast throws InvalidCastException if Context is not a FabricWarehouseContextManager.
    /// </summary>
    public override void EnterChildContext()
		=> Context = new FabricWarehouseContextManager((FabricWarehouseContextManager)Context);

    /// <summary>
    /// Only _unknowns and _ambiguities are cleared. errorHistory keeps its entries.
    /// </summary>
    public void ClearErrors()
    {
        this._unknowns?.Clear();
        this._ambiguities?.Clear();
    }

    /// <summary>
    /// Attempts to find the Context for the name at the given position.
    /// </summary>
    public static ContextInfo? GetInfoAtOffset(
        CompilationUnit? compilationUnit,
        int offset
    )
    {
        // A null unit or null statement list yields an empty sequence. Cast throws if any item is
        // not a Statement.
        var statements = compilationUnit?.Statements
            ?.Cast<Statement>() ?? Array.Empty<Statement>();

        foreach (var statement in statements)
        {
            var implicitVisitor = new NamesAtOffsetVisitor
            {
                Offset = offset,
                Results = new(2)
            };

            statement.AcceptChildren(ref implicitVisitor);

            // The search stops at the first statement with any hit. Two or more hits (for example,
            // a name nested inside another name node at the same offset) give null, and a single
            // hit gives its Info only if it is a resolved INameNode.
            if (implicitVisitor.Results.Count == 0)
                continue;

            return implicitVisitor.Results.Count > 1
                ? null
                : (
                implicitVisitor.Results[0] is INameNode { IsResolved: true } colNode
                    ? colNode.Info
                    : null
            );
        }

        return null;
    }

    /// <summary>
    /// A statement that is not an IObjectDeclaration throws InvalidCastException. Each resolved
    /// name is followed to its EndReference, and only schema-level contexts that are not built-in
    /// functions are kept, without duplicates. The statement's own name is dropped last, so a view
    /// that reads T and names itself yields only T.
    /// </summary>
    public static IEnumerable<TypedQualifiedName> GetExternalReferences(Statement stmt)
    {
        var name = ((IObjectDeclaration)stmt).DeclaredName.FullName2;

        return stmt
            .GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>()
            .Where(IsResolvedNode)
            .Select(a => a.Info.EndReference)
            .Where(IsSchemaContext)
            .Where(a => a.ResolvedAs != ResolvedKind.BuiltInFunction)
            .Distinct()
            .Where(a => a.Name != name)
            .Select(a => new TypedQualifiedName { Name = a.Name, Type = a.Type });
    }

	private void BindSimpleName(ChildStatement2 a)
	{
		BindColumnReference(a.Child);
	}

	private void BindArgumentNode(WrappedStatement7 a)
	{
		BindIdentifier(a.Expression);
	}

	private void BindExecuteNode(ConditionalBlockStatement2 a)
	{
		BindIdentifierNames(a.Blocks);
	}

	private void BindReturnNode(OptionalStatement a)
	{
		BindIdentifier(a.Body);
	}

	private void BindReferenceNode(NamedFlagStatement a)
	{
		BindIdentifier(a.NameNode);
	}

	/// <summary>
	/// These handlers are deliberately empty: statements of these kinds bind nothing.
	/// </summary>
	private static void SkipWrappedStatement3(WrappedStatement3 a) { }

	private static void SkipWrappedValueStatement(WrappedValueStatement a) { }

	private static void SkipClauseStatement(ClauseStatement a) { }

	private static void SkipContentStatement(ContentStatement a) { }

	private static void SkipWrappedStatement6(WrappedStatement6 a) { }

	private static void SkipWrapperStatement2(WrapperStatement2 a) { }

	private static void SkipWrapperStatement6(WrapperStatement6 a) { }

	private static void SkipWrappedStatement4(WrappedStatement4 a) { }

	private static void SkipChildStatement(ChildStatement a) { }

	private static void SkipOptionStatement3(OptionStatement3 a) { }

	/// <summary>
	/// Each option is resolved as a database name.
	/// </summary>
	private void BindNameListNode(OptionStatement2 a)
	{
		a.Options.ForEach(ResolveAsDatabase);
	}

	private static void SkipItemListStatement2(ItemListStatement2 a) { }

	private static void SkipStatementHolderNode(StatementHolderNode a) { }

	private static void SkipReturnStatementNode(ReturnStatementNode a) { }

	private static void SkipSingleChildStatement3(SingleChildStatement3 a) { }

	private static void SkipExpressionStatement(ExpressionStatement a) { }

	private static void SkipCompoundStatement7(CompoundStatement7 a) { }

	private static void SkipWrapperStatement4(WrapperStatement4 a) { }

	private static void SkipSingleChildStatement(SingleChildStatement a) { }

	private static void SkipDropEventNotificationStatement(DropEventNotificationStatement a) { }

	private static void SkipWrappedStatement10(WrappedStatement10 a) { }

	private static void SkipContractStatement(ContractStatement a) { }

	private static void SkipTsqlWrapperStatement(TsqlWrapperStatement a) { }

	private static void SkipWrapperStatement9(WrapperStatement9 a) { }

	/// <summary>
	/// Each statement's name is resolved as a runtime object of type Function, with no lookup of a
	/// declaration.
	/// </summary>
	private void BindNameSet(BlockStatement4 a)
	{
		a.Statements.ForEach(_ =>
		{
			ResolveNameAs(_, ResolvedKind.RuntimeObject, ContextType.Function);
		});
	}

	private static void SkipSingleNameStatement(SingleNameStatement a) { }

	private static void SkipEmptyStatement3(EmptyStatement3 a) { }

	private static void SkipWrappedStatement2(WrappedStatement2 a) { }

	private void BindPartitionFunction(OtherSingleChildStatement a)
	{
		// resolve partition function as function
        Parser.Base.Binding.BaseContextManager.ResolveAs(a.Child, ResolvedKind.PartitionFunction, ContextType.Function);
	}

	private static void SkipNodeAa(SingleOperandStatement2 a) { }

	/// <summary>
	/// Each item is resolved as a procedure.
	/// </summary>
	private void BindNameListHolder(ItemListStatement3 a)
	{
		a.Items.ForEach(ResolveAsProcedure);
	}

	private static void SkipNodeAb(SingleChildStatement2 a) { }

	private static void SkipNodeAc(TargetStatement a) { }

	private static void SkipNodeAd(WrapperStatement7 a) { }

	private static void SkipNodeAe(SkipStatementNode a) { }

	private static void SkipNodeAf(BodyStatement a) { }

	private static void SkipNodeAg(ListStatementNode a) { }

	private static void SkipNodeAh(SingleExpressionStatement2 a) { }

	private static void SkipNodeAi(SingleOperandStatement a) { }

	private static void SkipNodeAj(FlagStatement2 a) { }

	private static void SkipNodeAk(StatementBlock a) { }

	private static void SkipNodeAl(TableListStatement a) { }

	private static void SkipNodeAm(ExpressionStatementNode a) { }

	private static void SkipNodeAn(WrappedStatement9 a) { }

	private static void SkipNodeAo(SingleNameStatement2 a) { }

	private static void SkipNodeAp(WrapperStatement8 a) { }

	private static void SkipNodeAq(ClauseNode3 a) { }

	private static void SkipNodeAr(ItemListStatement a) { }

	private static void SkipNodeAs(FlaggedStatement a) { }

	private void BindDeclaredNodeWrapper(OptionStatement4 a)
	{
		ResolveTypeObject(a.Target, a);
	}

	/// <summary>
	/// Each name is resolved as a trigger.
	/// </summary>
	private void BindNameListHolderB(DropTriggerStatement a)
	{
		a.Names.ForEach(ResolveAsTrigger);
	}

	private static void SkipNodeAt(OptionalStatement2 a) { }

	private static void SkipNodeAu(FlaggedStatement3 a) { }

	/// <summary>
	/// Each option is resolved as a runtime object of type View.
	/// </summary>
	private void BindViewNameHolder(OptionStatement a)
	{
		a.Options.ForEach(_ =>
		{
			ResolveNameAs(_, ResolvedKind.RuntimeObject, ContextType.View);
		});
	}

	private static void SkipNodeAv(StatementWrapper2 a) { }

	private static void SkipNodeAw(WrappedStatement5 a) { }

	private static void SkipNodeAx(WrappedStatement a) { }

	/// <summary>
	/// The binder is passed in explicitly because the method is static. Calls with no options
	/// return false at once, so parameterless calls are never bound here.
	/// </summary>
	internal static bool TryBindFunctionCall(FabricWarehouseBinder ths, QueryOptionsNode functionCall)
    {
	    if (functionCall.Options.Count == 0)
		    return false;      

		// The object name is upper-cased with invariant culture, so "my_fn" and "MY_FN" take the
		// same path below.
		var identifier = functionCall.Name.GetObjectName4()
            .ToUpperInvariant();

        // The strategies run in a fixed order (table function, special name, column reference,
        // argument list), and the first match stops the rest.
        var matched = TryBindTableFunction(ths, functionCall, identifier);

        if (!matched)
            matched = IsSpecialName(ths, functionCall, identifier);

        if (!matched)
            matched = TryBindColumnReference(ths, functionCall);

        if (!matched)
            matched = TryBindArgumentList(ths, functionCall, identifier);

        // On a match whose name is still unresolved, a Function ContextInfo is created for the
        // name.
        if (matched && !functionCall.Name.IsResolved)
            new ContextInfo(functionCall.Name, ResolvedKind.Function, ContextType.Function);

        return matched;
    }
}
