/*
 * Binds the table sources of T-SQL statements. BindTableSource sends each source by its kind to a
 * binder that binds the argument expressions and then declares an alias in the current Scope. The
 * binder fills that alias with column infos, either copied from the referenced object, variable or
 * derived query or created as implicit output columns. A header pass runs first.
 * BindObjectDeclarationHeader and BindStatementHeaders declare objects, routine parameters and
 * statement labels, and the body binders then switch Scope to each statement's own scope before
 * binding its statements. The static GetInfoAtOffset and GetExternalReferences only read the infos
 * that binding has attached to name nodes, so they give useful results only after binding.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.SqlServer.Ast;
using Util.Extensions;
namespace Parser.TSQL.SqlServer.Binding;

public partial class SqlServerBinder : BaseBinder
{
	#region TableSource

	/// <summary>
	/// Dispatches on the source kind. Pivot, unpivot and joined sources call back into this method
	/// or the join binder for their inner sources, so nested FROM clauses are bound depth-first
	/// before their own aliases are declared.
	/// </summary>
	private void BindTableSource(TableSourceNode tableSource)
	{
		// A missing source is allowed and binds nothing.
		if (tableSource is null)
			return;

		switch (tableSource.GetSourceType())
		{
			case TableSourceType.TableNameAlias:
				BindTableNameAlias(tableSource.TableReference);

				break;
			case TableSourceType.Rowset:
				BindRowset(tableSource.OptionClause);

				break;
			case TableSourceType.FullTextSearchFunction:
				BindFullTextSearch(tableSource.JoinHints);

				break;
			case TableSourceType.UserDefinedFunction:
				BindUserDefinedFunction(tableSource.PivotClause);

				break;
			case TableSourceType.OpenJson:
				BindOpenJson(tableSource.TailClause);

				break;
			case TableSourceType.OpenXml:
				BindOpenXml(tableSource.UnpivotClause);

				break;
			case TableSourceType.DerivedTable:
				BindDerivedTable(tableSource.SampleClause);

				break;
			case TableSourceType.JoinedTable:
				BindJoinByType(tableSource.JoinedTable);

				break;
			case TableSourceType.Pivot:
				BindPivot(tableSource.HintClause);

				break;
			case TableSourceType.Unpivot:
				BindUnpivot(tableSource.ForClause);

				break;
			case TableSourceType.Variable:
				BindVariable(tableSource.WhereClause);

				break;
			case TableSourceType.VariableFunctionCall:
				BindVariableFunction(tableSource.WithClause);

				break;
			case TableSourceType.ParenthesizedJoinedTable:
				BindJoinByType(tableSource.OperandTable);

				break;
			case TableSourceType.GenerateSeries:
				BindGenerateSeries(tableSource.OrderClause);

				break;
			case TableSourceType.Predict:
				BindPredict(tableSource.LockClause);

				break;
			case TableSourceType.StringSplit:
				BindStringSplit(tableSource.AnnotationNode);

				break;
			// A source kind with no case here stops binding with an exception instead of leaving
			// names unresolved without notice.
			default:
				throw new ArgumentOutOfRangeException();
		}
	}

	/// <summary>
	/// Binds both call arguments first. When an output alias exists, it gets exactly one implicit
	/// column named value (spelled from its token name), which qualified column references through that
	/// alias can resolve to.
	/// </summary>
	private void BindStringSplit(AssignmentNode3 stringSplit)
	{
		BindNode(stringSplit.Second);
		BindNode(stringSplit.Third);

		var output = stringSplit.Fourth;

		if (output is not null)
		{
			var scope = Scope.Declare(output, ContextType.TableAlias);

			scope.AddItem(new
				ContextInfo(new FullyQualifiedName(nameof(TokenId.Value).ToLowerInvariant(), false), ResolvedKind.Implicit, ContextType.Column));
		}
	}

	/// <summary>
	/// The Second node is resolved as a column before the other parts are bound. The column list
	/// binds each mapping's names and data type, and the optional alias is declared as a table
	/// alias with no columns added here.
	/// </summary>
	private void BindPredict(QuadPartNode predict)
	{
		ResolveColumn(predict.Second);
		BindNode(predict.First);
		BindColumnList(predict.Fourth);

		var output = predict.Third;

		if (output is not null)
			Scope.Declare(output, ContextType.TableAlias);
	}

	private void BindColumnList(ColumnListNode2 clause)
	{
		clause?.Columns.ForEach(BindColumnMapping);
	}

	/// <summary>
	/// Each mapping has three parts: a name on the left, a data type reference in Alias, and a name
	/// on the right.
	/// </summary>
	private void BindColumnMapping(JoinNode column)
	{
		ResolveSimpleName(column.Left);
		BindDataTypeReference(column.Alias);
		ResolveSimpleName(column.Right);
	}

	private void BindGenerateSeries(TripleChildNode series)
	{
		BindNode(series.First);
		BindNode(series.Third);
		BindNode(series.Second);
	}

	/// <summary>
	/// When the called name is found in scope, a TableFunction info is made that refers to it. If
	/// the name is not found, the parameters are still bound.
	/// </summary>
	private void BindVariableFunction(ColumnSetNode functionCall)
	{
		var fqn = functionCall.Primary;

		if (fqn is not null)
		{
			var existingNameInfo = Scope.Find(fqn.FullName2);

			if (existingNameInfo is not null)
			{
				var info = new ContextInfo(
					fqn, // The variable name identifier (@variable)
					ResolvedKind.Variable,
					ContextType.TableFunction);

				info.MakeReferenceTo(existingNameInfo);
			}
		}

		foreach (var param in functionCall.ColumnItems)
			BindNode(param);

		// No name is returned, but we can still create an info object for the table
		// (it's "columns" can't be determined, though - maybe binding them at run-time would allow that? Seems unlikely)
		var tableInfo = new ContextInfo(
			functionCall.Secondary, // Use the alias as the name
			ResolvedKind.Alias, // It's still possible to qualify the name
			ContextType.TableFunctionAlias);

		// Ties the alias info to the whole call node so that lookups through the alias can reach
		// the construct.
		tableInfo.AssignConstruct(functionCall);

		var output = functionCall.Tertiary;

		// Columns as an (alias name, column)-list
		if (output is not null)
		{
			// With an output alias, every name in ConstraintItems becomes a declared OutputColumn
			// of that alias. Those names are then the only columns known for it.
			var alias = Scope.Declare(output, ContextType.Alias, functionCall);

			foreach (var column in functionCall.ConstraintItems)
			{
				var columnInfo = new ContextInfo(
					column, // The column name
					ResolvedKind.Declared,
					ContextType.OutputColumn);

				alias.AddItem(columnInfo);
			}
		}
	}

	/// <summary>
	/// If the variable is not found in scope, this returns before anything is declared and nothing
	/// is logged, so later column references through it stay unresolved.
	/// </summary>
	private void BindVariable(BinaryOperandNode v)
	{
		var fqn = v.LeftOperand;
		var existingNameInfo = Scope.Find(fqn.FullName2);

		if (existingNameInfo is null)
			return; // Unknown variable

		if (v.RightOperand is not null)
		{
			// If there's an alias, create a local reference to the variable
			var aliasInfo = new ContextInfo(
				fqn, // The variable name identifier (@variable)
				ResolvedKind.Variable,
				ContextType.Alias);

			aliasInfo.MakeReferenceTo(existingNameInfo);

			// Declare the actual alias, pointing to the variable
			var info = Scope.Declare(v.RightOperand, ContextType.Alias);

			// Make the alias reference the variable
			info.MakeReferenceTo(existingNameInfo);

			// Inherit its columns (needed for table variables with column definitions)
			info.AddItems(existingNameInfo.Items);
		}
		else
		{
			// No alias - the variable name itself becomes the table alias
			// but we still need to create a reference to the original variable for query execution

			Scope.Declare(fqn, ContextType.Alias);

			// Declaring the fqn sets its Info, which is then pointed at the variable's original
			// declaration.
			fqn.Info.MakeReferenceTo(existingNameInfo);
		}
	}

	private void BindOpenXml(MultiPartNode openXml)
	{
		if (openXml is null)
			return;

		BindNode(openXml.FirstPart);
		BindNode(openXml.SecondPart);
		BindNode(openXml.ThirdPart);

		// The alias, when present, is declared before any columns are collected, so both the
		// inherited columns and the WITH columns can be added to it.
		var nameInfo = openXml.Options is null ? null : Scope.Declare(openXml.Options, ContextType.Alias, openXml);

		ContextInfo objectInfo;

		// There can be a variable or an object with the OPENXML function call
		if (openXml.Tail is not null)
		{
			// Tail names either a variable or an object, and the same lookup covers both. If the
			// name is not found, nothing is inherited and only the explicit columns below define
			// the schema.
			objectInfo = FindObject(openXml.Tail.FullName2);

			if (objectInfo is not null)
			{
				DefineReference(openXml.Tail, ContextType.Alias, openXml,
				                objectInfo); // remember reference to an in-scene object

				// The rowset function returns a schema of the proper named object - let's inherit it
				nameInfo?.AddItems(objectInfo.Items);
			}
		}

		// Default return schema
		foreach (var column in openXml.Clauses)
		{
			BindNode(column.Trailer);

			var columnInfo = new ContextInfo(
				column.FirstOperand,
				ResolvedKind.Name,
				ContextType.OutputColumn);

			if (nameInfo is not null)
				nameInfo.AddItem(columnInfo);
			else
				Scope.Declare(columnInfo);
		}
	}

	/// <summary>
	/// Binds the JSON input expression and resolves the path name. Each WITH column is declared
	/// directly in the current scope as an OutputColumn, because no alias scope is created here.
	/// </summary>
	private void BindOpenJson(TableOptionsNode5 openJson)
	{
		if (openJson is null)
			return;

		BindNode(openJson.Name);
		ResolveSimpleName(openJson.Owner);

		openJson.Options.ForEach(BindJsonColumn);
	}

	private void BindJsonColumn(SelectClauseNode column)
	{
		var columnInfo = new ContextInfo(
			column.Target,
			ResolvedKind.Name,
			ContextType.OutputColumn);

		Scope.Declare(columnInfo);

		BindDataTypeReference(column.Source);
	}

	/// <summary>
	/// The arguments are bound before the function name is looked up, so a lookup failure never
	/// leaves them unbound.
	/// </summary>
	private void BindUserDefinedFunction(TripleOperandNode function)
	{
		var call = function.Target;

		call.Options.ForEach(BindFunctionArgument);

		var objectInfo = FindObject(call.Name.FullName2);

		// Only an object whose type is Function takes this path. A table or view with the same
		// name falls through to the data-set check below.
		if (objectInfo is not null && objectInfo.Type == ContextType.Function)
		{
			if (function.First is not null)
			{
				// With an alias, the call name records a reference to the function, and the alias
				// both refers to the function and copies its items. For example, a function with
				// three result columns makes alias.c resolve for each of those three.
				DefineReference(call.Name, objectInfo.Type, objectInfo.Construct, objectInfo);

				var aliasInfo = Scope.Declare(function.First, ContextType.Alias);

				aliasInfo.MakeReferenceTo(objectInfo);
				aliasInfo.AddItems(objectInfo.Items);

				return;
			}

			// Without an alias, the call name itself is declared as a Function entry in scope and
			// linked to the resolved object, so its columns can be reached through the name.
			Scope.Declare((IFullName)call.Name, ContextType.Function, call);

			call.Name.Info.MakeReferenceTo(objectInfo);

			return;
		}

		// When the name is not a known function and TryBindDataSetColumn does not accept it, an
		// alias is still declared, so references qualified by it resolve to the alias even though
		// it has no columns.
		if (!TryBindDataSetColumn(this, function))
		{
			new ContextInfo(call.Name, ResolvedKind.Reference, ContextType.Function);

			if (function.First is not null)
				Scope.Declare(function.First, ContextType.Alias);
		}
	}

	private void BindFunctionArgument(WrappedNode6 argument)
	{
		BindNode(argument.Operand);
	}

	private void BindRowset(CompoundNode rowset)
	{
	}

	/// <summary>
	/// The inner query or VALUES rows are bound before the alias is declared. Names inside the
	/// derived table therefore cannot resolve to its own alias. DML-backed derived tables bind
	/// nothing here.
	/// </summary>
	private void BindDerivedTable(DerivedTableNode derivedTable)
	{
		switch (derivedTable.GetDerivedTableType())
		{
			case DerivedTableType.Subquery:
				BindQueryExpression(derivedTable.Part1, false);

				break;
			case DerivedTableType.Values:
				BindValuesClause(derivedTable.Part2);

				break;
			case DerivedTableType.Delete:
			case DerivedTableType.Insert:
			case DerivedTableType.Merge:
			case DerivedTableType.Update:
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}

		// An unaliased derived table adds nothing to the scope.
		if (derivedTable.Part7 is null)
			return;

		var aliasInfo = Scope.Declare(derivedTable.Part7, ContextType.TableAlias);

		switch (derivedTable.GetDerivedTableType())
		{
			case DerivedTableType.Subquery:
				// For a subquery, the alias receives the output columns of the inner query. Each
				// entry of the explicit column list is then declared as a derived column of the alias.
				derivedTable.Part7.Info.AddItems(GetContextsFromQueryStatement(derivedTable.Part1));
				derivedTable.Items.ForEach(item =>
					                           aliasInfo.AddItem(new ContextInfo(item, ResolvedKind.Name, ContextType.DerivedColumn)));

				break;
			case DerivedTableType.Values:
				// For VALUES, the columns come only from the explicit column list. Each name
				// becomes a DerivedColumn of the alias, because the rows themselves carry no
				// names.
				derivedTable.Items.ForEach(item =>
					                           aliasInfo.AddItem(new ContextInfo(item, ResolvedKind.Name, ContextType.DerivedColumn)));

				break;
		}
	}

	private void BindValuesClause(EntryListNode3 values)
	{
		values.Entries.ForEach(entry => BindAllNodes(entry.Entries));
	}

	private void BindFullTextSearch(FullTextSearchNode search)
	{
		ResolveColumn(search.Language);

		if (search.Query is not null)
		{
			// A full-text alias always gets two implicit output columns with fixed names, so it
			// resolves in the same way whichever search options are used.
			var info = Scope.Declare(search.Query, ContextType.TableAlias);

			var firstColumn = new ContextInfo(new FullyQualifiedName(StringResolver.GetString(-322479606), false), ResolvedKind.Implicit, ContextType.OutputColumn);

			info.AddItem(firstColumn);

			var secondColumn = new ContextInfo(new FullyQualifiedName(StringResolver.GetString(-322440200), false), ResolvedKind.Implicit, ContextType.OutputColumn);

			info.AddItem(secondColumn);
		}

		// The search arguments and the searched column list are bound after the alias is declared.
		BindNode(search.SearchKey);
		BindNode(search.SearchValue);
		BindNode(search.Options);

		search.Columns.ForEach(ResolveColumn);
	}

	/// <summary>
	/// The name is looked up among scope-visible names first, such as CTEs and variables, and only
	/// then among known objects. A local declaration therefore hides an object with the same name.
	/// </summary>
	private void BindTableNameAlias(NamedObjectReference nameWithAlias)
	{
		var lookupName = nameWithAlias.Name;
		var tableAlias = nameWithAlias.Alias;

		var nameInfo = Scope.Find((INameNode)lookupName);
		ContextInfo lookupNameInfo = null;

		nameInfo ??= FindObjectByName(lookupName);

		if (nameInfo is not null || tableAlias is not null)
		{
			var testCurrentBinding = lookupName.Info;

			// A name node that earlier binding already resolved keeps its info. Otherwise it is
			// declared as an Alias that references the lookup result, which is null when only an
			// explicit alias made this branch run.
			if (testCurrentBinding is not null)
				lookupNameInfo = testCurrentBinding;
			else
			{
				lookupNameInfo = Scope.Declare((IFullName)lookupName, ContextType.Alias, nameWithAlias);

				lookupNameInfo.MakeReferenceTo(nameInfo);
			}
		}

		// An unknown name is logged only when there is also no alias. With an alias, the
		// unresolved table still gives qualified references a place to bind.
		if (nameInfo is null && tableAlias is null)
			LogUnknown(lookupName.FullName2, lookupName, InvalidReferenceType.Object);

		BindSystemTimeClause(nameWithAlias.Schema); // The clause is bound, if it exists

		if (tableAlias is not null)
		{
			Scope.Declare(tableAlias, ContextType.TableAlias).MakeReferenceTo(lookupNameInfo); // Named table alias

			return;
		}

		// Without an explicit alias, a schema-qualified name also declares its object-name part as
		// a table alias. For example, dbo.T adds T, so T.col resolves, while an unqualified T
		// needs no extra alias.
		if (lookupName.HasSchema()) // Generate table alias if there's none
		{
			Scope.Declare(lookupName.GetObjectName4(), ContextType.TableAlias).MakeReferenceTo(lookupNameInfo);
		}
	}

	/// <summary>
	/// Each period form binds only the operands that it uses. ALL has none, and an unlisted form
	/// throws.
	/// </summary>
	private void BindSystemTimeClause(SystemTimePeriod systemTimeClause)
	{
		if (systemTimeClause is null)
			return;

		switch (systemTimeClause.GetPeriodType())
		{
			case SystemTimeType.AsOf:
				BindNode(systemTimeClause.StartColumn);

				break;
			case SystemTimeType.Between:
				BindNode(systemTimeClause.EndColumn);
				BindNode(systemTimeClause.RetentionPeriod);

				break;
			case SystemTimeType.ContainedIn:
				BindNode(systemTimeClause.HistoryTable);
				BindNode(systemTimeClause.PeriodName);

				break;
			case SystemTimeType.FromTo:
				BindNode(systemTimeClause.PeriodStart);
				BindNode(systemTimeClause.PeriodEnd);

				break;
			case SystemTimeType.All:
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}
	}

	private void BindPivot(ThreePartNode2 pivotTable)
	{
		BindTableSource(pivotTable.Source);

		var clause = pivotTable.Target;

		BindNode(clause.Primary);
		ResolveColumn(clause.Name);

		// The pivot result is declared in the scope of the enclosing SELECT, or else of the
		// enclosing view, not in the current Scope. Without either of these, nothing is declared.
		var scope = pivotTable.FindParentOfType<SelectStatement>()?.Scope
		            ?? pivotTable.FindParentOfType<CreateViewStatement3>()?.Scope;

		if (scope is null)
			return;

		var resultScope = scope.Declare(pivotTable.Condition, ContextType.PivotTable, pivotTable); // Scope containing the result table

		if (resultScope is null)
			return;

		var columns = Array.Empty<ContextInfo>();
		var query = pivotTable.Source.SampleClause?.Part1;

		if (query is not null)
			columns = GetContextsFromQueryStatement(query);

		// Source columns that have no parent are shared as they are. The others are wrapped in a
		// new Reference info, so the result table owns its item while lookups still reach the
		// original column.
		foreach (var column in columns)
		{
			if (column.Parent is null)
				resultScope.AddItem(column);
			else
			{
				var columnCopy = new ContextInfo(column.Name, ResolvedKind.Reference, ContextType.OutputColumn);

				columnCopy.MakeReferenceTo(column);
				resultScope.AddItem(columnCopy);
			}
		}

		// The names in the pivot IN list are added after the source columns. For example, 3 source
		// columns and 2 listed values give 5 result columns.
		foreach (var name in pivotTable.Target.Items)
		{
			var pivotColumn = new ContextInfo(name, ResolvedKind.Implicit, ContextType.OutputColumn);

			resultScope.AddItem(pivotColumn);
		}
	}

	private void BindUnpivot(UnpivotClause2 unpivotTable)
	{
		// The source must be bound first, because CollectSourceColumns reads the alias infos that
		// binding creates.
		BindTableSource(unpivotTable.First);

		var block = unpivotTable.Second;
		var schema = CollectSourceColumns(unpivotTable.First);

		foreach (var entry in block.Entries)
		{
			// Entries are matched to source columns without regard to case. An entry with no
			// matching column is left without a reference.
			var referenced = schema.FirstOrDefault(x => MatchesNameIgnoreCase(entry, x));

			if (referenced is not null)
				DefineReference(entry.ObjectIdentifier, ContextType.OutputColumn, unpivotTable, referenced);
		}

		var tableRes = unpivotTable.Third is null ? null : Scope.Declare(unpivotTable.Third, ContextType.PivotTable, unpivotTable);

		// The set ignores case to match the lookup above. If two entries differ only in case, they
		// collapse into one entry.
		var filteredOut = new HashSet<string>(block.Entries.Select(x => x.GetObjectName4()), StringComparer.OrdinalIgnoreCase);

		// Copy the columns that are not referenced
		foreach (var column in schema)
			if (!filteredOut.Contains(column.Name.Name))
				tableRes?.AddItem(new ContextInfo(column.Name, ResolvedKind.Implicit, ContextType.OutputColumn));

		var header = block.Header;

		if (header is not null)
		{
			var pivotNameCol = new ContextInfo(header, ResolvedKind.Implicit, ContextType.OutputColumn);

			tableRes?.AddItem(pivotNameCol);
		}

		var footer = block.Footer;

		if (footer is not null)
		{
			var pivotValCol = new ContextInfo(footer.ObjectIdentifier, ResolvedKind.Implicit, ContextType.OutputColumn);

			tableRes?.AddItem(pivotValCol);
		}
	}

	/// <summary>
	/// Takes columns from the first available of three places, in this order: the derived table
	/// alias, the explicit table alias, then the object that the table name references. If none of
	/// them is bound, the list is empty.
	/// </summary>
	private static List<ContextInfo> CollectSourceColumns(TableSourceNode source)
	{
		var res = new List<ContextInfo>();

		// Derived table alias
		if (source.SampleClause?.Part7?.Info is { } derivedScope)
			res.AddRange(derivedScope.Items);
		else
		{
			// Explicit table alias
			if (source.TableReference?.Alias?.Info is { } aliasScope)
				res.AddRange(aliasScope.Items);
			else
			{
				// Referenced named object
				if (source.TableReference?.Name?.Info?.ReferenceTo is { } objectScope)
					res.AddRange(objectScope.Items);
			}
		}

		return res;
	}

	#endregion

	private void BindBatchBody(StatementBlock3 statement)
	{
		if (statement is null)
			return;

		BindStatementBodies(statement.Statements);
	}

	/// <summary>
	/// Scope is switched to the scope made during header binding, so the body sees the parameters
	/// and labels declared there.
	/// </summary>
	private void BindObjectBody(CreateProcedureStatement statement)
	{
		Scope = statement.Scope;

		BindStatementBodies(statement.Statements);
	}

	private void BindScopedBody(CompoundStatement8 statement)
	{
		Scope = statement.Scope;

		BindStatementBodies(statement.Statements);
	}

	private void BindScopedStatementBody(TriggerStatement2 statement)
	{
		Scope = statement.Scope;

		BindStatementBodies(statement.Statements);
	}

	/// <summary>
	/// Declaring the procedure pushes its scope. PopScope in the finally block pops it even when a
	/// parameter declaration throws, so a later declaration does not nest inside a broken scope.
	/// </summary>
	private void BindObjectParameters(CreateProcedureStatement stmt)
	{
		var scope = DeclareObjectAndEnterScope(stmt.ProcedureName, stmt, ContextType.Procedure);

		try
		{
			foreach (var param in stmt.ProcedureParameters)
			{
				var paramInfo = DeclareRoutineParameter(param);

				scope.AddParameter(paramInfo);
			}
		}
		finally
		{
			PopScope();
		}
	}

	/// <summary>
	/// CurrentSchema is saved and restored in the finally block, so a schema change made while
	/// binding one declaration does not carry over to the next. The first matching statement type
	/// wins, and other declaration types are ignored.
	/// </summary>
	public override void BindObjectDeclarationHeader(IObjectDeclaration statement)
	{
		var old = CurrentSchema;

		try
		{
			if (statement is CreateTypeNode typeStatement)
			{
				BindUserTypeDeclaration(typeStatement);

				return;
			}

			if (statement is CreateSequenceStatement2 sequenceStatement)
			{
				BindObjectHeader(sequenceStatement);

				return;
			}

			if (statement is CreateTableStatement7 tableStatement)
			{
				DeclareTableObject(tableStatement);

				return;
			}

			if (statement is CreateExternalTableStatement externalTableStatement)
			{
				DeclareExternalTable(externalTableStatement);

				return;
			}

			if (statement is CreateViewStatement3 viewStatement)
			{
				DeclareValuesSource(viewStatement);

				return;
			}

			if (statement is CreateProcedureStatement procedureStatement)
			{
				BindObjectParameters(procedureStatement);

				return;
			}

			if (statement is CreateFunctionStatement functionStatement)
			{
				BindRoutineDeclaration(functionStatement);

				return;
			}

			if (statement is CreateTriggerStatement triggerStatement)
			{
				BindTrigger(triggerStatement);

				return;
			}

			if (statement is CreateSynonymStatement synonymStatement)
				BindObjectDeclaration(synonymStatement);
		}
		finally
		{
			CurrentSchema = old;
		}
	}

	private void BindObjectHeader(CreateSequenceStatement2 stmt)
	{
		DeclareObjectAndEnterScope(stmt.SequenceName, stmt, ContextType.Sequence);
		PopScope();
	}

	private void BindNestedNameNodes(AstNode[] statementNodes)
	{
		foreach (var stmt in statementNodes.OfType<SingleChildStatement4>())
		{
			DeclareNameNode(stmt);

			foreach (var sub in stmt.GetAllChildrenRecursivelyOfType<SingleChildStatement4>())
				DeclareNameNode(sub);
		}
	}

	/// <summary>
	/// Labels go into GetTargetScope rather than the innermost Scope, so a label nested in a block
	/// is still found from anywhere that resolves against the target scope.
	/// </summary>
	internal void DeclareNameNode(SingleChildStatement4 node)
	{
		var scope = GetTargetScope();

		scope.Declare(node.Body, ContextType.Label);
	}

	/// <summary>
	/// The input is turned into an array because it is enumerated twice, once here and once by the
	/// base class. A lazy sequence could otherwise be rebuilt or consumed before the base class
	/// reads it.
	/// </summary>
	protected override void BindStatementHeaders(IEnumerable<AstNode> statementNodes)
	{
		var items = statementNodes as AstNode[] ?? statementNodes.ToArray();

		foreach (var stmt in items)
		{
			if (stmt is SingleChildStatement4 p)
				DeclareNameNode(p);

			// Nested labels are declared here during the header pass, before any body is bound. A
			// statement that refers to a label appearing later in the text can therefore still
			// resolve it.
			foreach (var sub in stmt.GetAllChildrenRecursivelyOfType<SingleChildStatement4>())
				DeclareNameNode(sub);
		}

		base.BindStatementHeaders(items);
	}

	internal bool IsSameIdentifier(string first, SimpleName second)
	{
		return Context.IsSameIdentifier(first, second);
	}

	internal SemanticError[] GetSemanticErrors()
	{
		// Returns a separate array, so errors added after the call do not appear in the result.
		var list = errors.ToArray();

		return list;
	}

	private void AddSemanticError(SemanticError parserError)
	{
		errors.Add(parserError);
	}

	public override void EnterChildContext()
	{
		// The new manager is built from the current one, which must be a SqlServerContextManager
		// or the cast throws.
		Context = new SqlServerContextManager((SqlServerContextManager)Context);
	}

	public void ClearErrors()
	{
		// Either collection may not exist yet, so each is cleared only when present.
		_unknowns?.Clear();
		_ambiguities?.Clear();
	}

	/// <summary>
	///     Returns a ContextInfo instance for the name at the offset, or null if it doesn't exist
	/// </summary>
	/// <param name="compilationUnit">Result of parsing/binding, also containing ICodeComment instances</param>
	/// <param name="offset">Character offset into the original source</param>
	/// <returns>ContextInfo associated with the node at offset</returns>
	public static ContextInfo GetInfoAtOffset(CompilationUnit compilationUnit, int offset)
	{
		// Get all possibly relevant statements

		var root = compilationUnit?.Statements?.Cast<Statement>() ?? [];

		// Each statement gets a fresh visitor. The first statement with any hit decides the
		// result, and later statements are not searched.
		foreach (var stmt in root)
		{
			var visitor = new NamesAtOffsetVisitor
			              {
				              Offset = offset,
				              Results = new List<AstNode>(2),
			              };

			stmt.AcceptChildren(ref visitor);

			if (visitor.Results.Count > 0)
			{
				// Exactly one reference at an offset is normal
				if (visitor.Results.Count > 1)
					return null;

				// A node that was found but not resolved also gives null.
				if (visitor.Results[0] is INameNode { IsResolved: true } id)
					return id.Info;

				return null;
			}
		}

		return null;
	}


	public static IEnumerable<TypedQualifiedName> GetExternalReferences(Statement stmt)
	{
		// The statement must implement IObjectDeclaration, or the cast throws. Its own name is
		// used below to leave out self-references.
		var name = ((IObjectDeclaration)stmt).DeclaredName.FullName2;

		// The query is lazy and runs each time the result is enumerated. It keeps resolved name
		// nodes whose info is a table, view, procedure or function, drops duplicate infos and the
		// declaring object, and then reports the object each info refers to.
		var nodes = stmt.GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>()
		                .Where(x => x.IsResolved)
		                .Select(x => x.Info)
		                .Where(a => a!.Type is ContextType.Table or ContextType.View or ContextType.Procedure or ContextType.Function)
		                .Where(x => x.ResolvedAs != ResolvedKind.Unresolved)
		                .Distinct()
		                .Where(a => a.Name != name) // Remove this object
		                .Select(info => new TypedQualifiedName { Name = info.ReferenceTo!.Name, Type = info.Type });
		// Convert named nodes to their referenced info

		return nodes;
	}

	private void BindChildStatement2(ChildStatement2 statement)
	{
		ResolveColumn(statement.Child);
	}

	private void BindWrappedStatement7(WrappedStatement7 statement)
	{
		ResolveSimpleName(statement.Expression);
	}

	private void BindConditionalBlockStatement2(ConditionalBlockStatement2 statement)
	{
		BindAllNames(statement.Blocks);
	}

	private void BindOptionalStatement(OptionalStatement statement)
	{
		ResolveSimpleName(statement.Body);
	}

	private void BindNamedFlagStatement(NamedFlagStatement statement)
	{
		ResolveSimpleName(statement.NameNode);
	}

	private static void SkipWrappedStatement3(WrappedStatement3 statement)
	{
	}

	private static void SkipWrappedValueStatement(WrappedValueStatement statement)
	{
	}

	private static void SkipClauseStatement(ClauseStatement statement)
	{
	}

	private static void SkipContentStatement(ContentStatement statement)
	{
	}

	private static void SkipWrappedStatement6(WrappedStatement6 statement)
	{
	}

	private static void SkipWrapperStatement2(WrapperStatement2 statement)
	{
	}

	private static void SkipWrapperStatement6(WrapperStatement6 statement)
	{
	}

	private static void SkipWrappedStatement4(WrappedStatement4 statement)
	{
	}

	private static void SkipChildStatement(ChildStatement statement)
	{
	}

	private static void SkipOptionStatement3(OptionStatement3 statement)
	{
	}

	private void BindOptionStatement2(OptionStatement2 statement)
	{
		statement.Options.ForEach(BindNode);
	}

	private static void SkipItemListStatement2(ItemListStatement2 statement)
	{
	}

	private static void SkipStatementHolderNode(StatementHolderNode statement)
	{
	}

	private static void SkipReturnStatementNode(ReturnStatementNode statement)
	{
	}

	private static void SkipSingleChildStatement3(SingleChildStatement3 statement)
	{
	}

	private static void SkipExpressionStatement(ExpressionStatement statement)
	{
	}

	private static void SkipCompoundStatement7(CompoundStatement7 statement)
	{
	}

	private static void SkipWrapperStatement4(WrapperStatement4 statement)
	{
	}

	private static void SkipSingleChildStatement(SingleChildStatement statement)
	{
	}

	private static void SkipDropEventNotificationStatement(DropEventNotificationStatement statement)
	{
	}

	private static void SkipWrappedStatement10(WrappedStatement10 statement)
	{
	}

	private static void SkipContractStatement(ContractStatement statement)
	{
	}

	private static void SkipTsqlWrapperStatement(TsqlWrapperStatement statement)
	{
	}

	private static void SkipWrapperStatement9(WrapperStatement9 statement)
	{
	}

	private void BindBlockStatement4(BlockStatement4 statement)
	{
		// Each name is bound as an expression.
		statement.Statements.ForEach(BindNode);
	}

	private static void SkipSingleNameStatement(SingleNameStatement statement)
	{
	}

	private static void SkipEmptyStatement3(EmptyStatement3 statement)
	{
	}

	private static void SkipWrappedStatement2(WrappedStatement2 statement)
	{
	}
}
