/*
 * Walks the syntax tree of a DB2 script and links each name to the symbol it refers to. In a
 * header pass, BindObjectDeclarationHeader registers tables and types through
 * DeclareObjectAndEnterScope and fills each table symbol with its columns. A body pass,
 * BindStatementBody, then revisits each statement, switches into that statement's scope and
 * schema, and descends recursively through statements, expressions and queries. Lookup runs from
 * the innermost scope outward and then falls back to global objects under the default schema.
 * Matches are recorded with DefineReference; unmatched and ambiguous names are logged. Scope,
 * CurrentSchema and Master are shared state, and each entry point restores them in a finally
 * block.
 */
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.Db2.Ast;
using Util.Extensions;

namespace Parser.Db2.Binding;

/// <summary>
/// Binds the names used in DB2 statements to their declarations.
/// </summary>
public sealed partial class Db2Binder : BaseBinder
{
	/// <summary>
	/// Builds a fresh binding context with a new DB2 semantic engine and ANSI identifier
	/// comparison.
	/// </summary>
	public Db2Binder() : this(new DB2BindingContext(new Db2SemanticSqlEngine (), IdentifierComparisonMode.UppercasedInsensitive))
	{
	
	}
	
	internal Db2Binder(DB2BindingContext context)
	{
		Context = context;
		// When the context carries no scope, a root scope with no parent and no owner is created,
		// so lookups always have a starting scope.
		Scope = Context.Scope ?? new Scope(parent: null, belongsTo: null, Engine);
	}

	/// <summary>
	/// Declares the table and enters its scope, then adds one column symbol per column item.
	/// PopScope runs in finally, so the entered scope is left even if a column throws. The returned
	/// symbol is what BindTable declares in the statement scope.
	/// </summary>
	private ContextInfo? BindTableDeclaration(CreateTableStatement2 table)
	{

		var tableInfo = DeclareObjectAndEnterScope(
			nameDeclaration: table.TableName,
			declaration: table,
			type: ContextType.Table
		);
	
		try
		{
			// Only column items become symbols here; constraints are bound later, in BindTable.
			var columnsDefined = table.Items.Where(x => x.GetItemType() == TableItemType.Column)
				.Select(s => s.ColumnItem);
			
			foreach (var column in columnsDefined)
			{
				CreateColumnFromColumnDefinition(tableInfo, column);
			}
		
			return tableInfo;
		}
		finally
		{
			PopScope();
		}
	}

	/// <summary>
	/// The symbol is attached to parent only when parent is non-null; otherwise it is returned
	/// unattached.
	/// </summary>
	private static ContextInfo CreateColumnFromColumnDefinition(ContextInfo? parent, ColumnDefinitionNode8 column)
	{
		ContextInfo symbol = new ContextInfo(
			node: column.ColumnName,
			resolvedAs: Parser.Base.ResolvedKind.Column,
			type: ContextType.Column
		);

		parent?.AddItem(symbol);
		return symbol;

	}

	/// <summary>
	/// Plain lookup by full name through FindObject, without walking the scope chain.
	/// </summary>
	private ContextInfo? FindTable(QualifiedName2 name)
	{
		return FindObject(name.FullName2);
	}

	private void BindTypeDeclaration(CreateTypeStatement statement)
	{
		// Only registers the type name; the returned symbol is not kept.
		DeclareObjectAndEnterScope(
			nameDeclaration: statement.Name,
			declaration: statement,
			type: ContextType.Type
		);
		PopScope();
	}

	private void BindTable(CreateTableStatement2 table)
	{
		// Binds in the table statement's own scope, and the previous scope is restored in finally.
		Scope prevScope = Scope;
		try
		{
			Scope = table.Scope;

			// An existing symbol for the table name is reused. A new declaration is made only for
			// a table that has a parent node; a top-level table that isn't found is skipped.
			var tableInfo = FindTable(table.TableName);

			if (tableInfo == null && table.ParentNode != null)
			{
				tableInfo = BindTableDeclaration(table);
			}

			if (tableInfo == null)
			{
				return;
			}

			// Declaring the table in its own scope lets column options and constraint expressions
			// resolve bare column names through LookupInColumnDeclaration.
			Scope.Declare(tableInfo);

			// Materialized with ToArray because it is read twice: once for column options and once
			// per constraint to build the list of column symbols.
			var columns = table.Items.Where(x => x.GetItemType() == TableItemType.Column)
				.Select(s => s.ColumnItem).ToArray();
				
			foreach (var column in columns)
			{
				BindColumn(column);
			}

			foreach (var constraint in table.Items.Where(x => x.GetItemType() == TableItemType.TableConstraint)
				         .Select(s => s.ConstraintItem))
			{
				// Each constraint receives the Info already carried by the column name nodes;
				// entries can be null for columns that aren't resolved.
				BindConstraint(columns.Select(c => c.ColumnName.Info).ToArray(), constraint);
			}
		}
		finally
		{
			Scope = prevScope;
		}
	}

	private void BindConstraint(ContextInfo?[] columns, TableConstraintNode2 s)
	{

		// Primary key and unique constraints have nothing to bind. A foreign key links its local
		// columns to this table's column symbols and its referenced columns to the parent table's
		// items. A check constraint binds its conditions. Any other kind throws.
		switch (s.GetConstraintType())
		{
			case TableConstraintType.PrimaryKey:
			case TableConstraintType.Unique:
				break;
			case TableConstraintType.ForeignKey:
				var parent = FindObjectStrict(s.ColumnsAndReference.ReferencedTable.ReferencedTable, s);
				// When the referenced table can't be found, neither column list is bound.
				if (parent != null)
				{
					foreach (var child in s.ColumnsAndReference.Columns)
					{
						// Matching goes through Is with the engine, so the context's identifier
						// comparison rules apply. A listed column that the table doesn't define is
						// skipped without a report.
						var c = columns.FirstOrDefault(x => x?.Is(child.Name, Engine) == true);

						if (c != null)
						{
							DefineReference(child, ContextType.Column, s, c);
						}
					}
					
					foreach (var parentColumn in s.ColumnsAndReference.ReferencedTable.Columns)
					{
						var column = parent.FindItem(parentColumn.Name);
						if (column != null)
						{
							DefineReference(parentColumn, ContextType.Column, s, column);	
						}
					}
				}
				break;
			case TableConstraintType.Check:
				
				BindExpressions(s.CheckCondition.Values);
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}
	}

	private void BindColumn(ColumnDefinitionNode8 column)
	{
		foreach (var columnOption in column.ColumnOptions)
		{
			BindColumnOption(columnOption);
		}
	}

	private void BindColumnOption(ColumnConstraintNode2 co)
	{
		// Only REFERENCES, CHECK and DEFAULT contain names to bind. The other listed options are
		// accepted with nothing to do, and an unlisted option kind throws.
		switch (co.GetOptionType())
		{
			case ColumnOptionType.ReferencesConstraint:
				BindColumnReferenceConstraint(co.ReferencesClause);
				break;
			case ColumnOptionType.CheckConstraint:
				BindExpressions(co.Check.Values);
				break;
			case ColumnOptionType.Default:
				BindExpression(co.DefaultValue.Operand);
				break;
			case ColumnOptionType.ColumnSecured:
			case ColumnOptionType.CompressSystemDefault:
			case ColumnOptionType.Generated:
			case ColumnOptionType.ImplicitlyHidden:
			case ColumnOptionType.InlineLength:
			case ColumnOptionType.LobOptions:
			case ColumnOptionType.NotHidden:
			case ColumnOptionType.Nullability:
			case ColumnOptionType.PrimaryKeyConstraint:
			case ColumnOptionType.Scope:
			case ColumnOptionType.UniqueConstraint:
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}
	}

	private void BindColumnReferenceConstraint(ReferenceConstraint co)
	{
		var referencedTable = FindObjectStrict(co.ReferencedTable, co);
		// DefineReference is called with the lookup result even when it is null.
		DefineReference(co.ReferencedTable, ContextType.Table, co, referencedTable);

		if (referencedTable == null || co.Columns.Count == 0)
		{
			return;
		}
		
		// Only the first listed column is bound; for REFERENCES T(A, B), only A gets a reference
		// to T's item.
		var column = co.Columns[0];
		
		DefineReference(column, ContextType.Column, co, referencedTable.FindItem(column.Name));
	}
	
	private void BindExpression(Expression? o)
	{
		// Null and expression kinds without a case below are left unbound.
		if (o == null)
		{
			return;
		}
		
		switch (o)
		{
			// Bare and qualified names both go through column resolution, which also finds
			// variables, parameters, cursors and objects in enclosing scopes.
			case QualifiedName2 name:
				BindColumn(name);
				break;
			case IdentifierExpression identifier:
				BindColumn(identifier);
				break;
			case InExpression inExpression:
				BindExpressions(inExpression.Values);
				break;
			case LikeExpression2 like:
				BindLike(like);
				break;
			case BetweenExpression2 between:
				BindBetween(between);
				break;
			case InExpression2 inPredicate:
				BindIn(inPredicate);
				break;
			case IsNullPredicate isNull:
				BindIsNull(isNull);
				break;
			case Db2BinaryExpression be:
				BindBinary(be);
				break;
			case DbUnaryExpression ue:
				BindUnary(ue);
				break;
			case QuantifiedComparisonExpression qp:
				BindQuantified(qp);
				break;
			case NotExpression3 not:
				BindExpression(not.Operand);
				break;
			case ChildWrapperNode wrapper:
				BindFullSelect(wrapper.Child);
				break;
			case SearchedCaseNode searchedCase:
				BindSearchedCase(searchedCase);
				break;
			case DbSimpleCaseExpression simpleCase:
				BindSimpleCase(simpleCase);
				break;
			case Db2StandardFunctionExpression se:
				// A function call with no name is skipped entirely, including its arguments.
				if (se.FunctionName != null)
				{
					BindFunction(se);
				}
				break;
			case IntervalNode interval:
				BindInterval(interval);
				break;
		}
	}

	private void BindInterval(IntervalNode interval)
	{
		// The interval unit is passed to BindUdt, which acts only when the unit is a user-defined
		// type.
		BindExpression(interval.Amount);
		BindUdt(interval.Unit);
	}

	private void BindUdt(DataTypeNode? udt)
	{
		// Only user-defined types are looked up, and the type name is carried in LengthSpec.
		if (udt?.GetDataType() != DataType.UserDefinedType)
		{
			return;
		}

		var fqn = udt.LengthSpec.FullName2;

		// An unqualified type name is qualified with the default schema first: with default schema
		// S, MYTYPE is looked up as S.MYTYPE.
		if (!fqn.HasParent() && HasDefaultSchema)
		{
			fqn = fqn.WithParent(DefaultSchema);
		}

		var type = FindObject(fqn);

		// A match of another kind, such as a table, is ignored without any report.
		if (type != null && type.Type == ContextType.Type)
		{
			DefineReference(udt.LengthSpec, ContextType.Type, udt, type);
		}
	}

	public override void BindObjectDeclarationHeader(IObjectDeclaration statement)
	{
		// The schema is saved and restored, so a schema change made while declaring doesn't carry
		// over to the next statement.
		string tempSchema = CurrentSchema;
		try
		{
			switch (statement)
			{
				case CreateTypeStatement type:
					BindTypeDeclaration(type);
					break;
				case CreateTableStatement2 table:
					BindTableDeclaration(table);
					break;
			}

		}
		finally
		{
			CurrentSchema = tempSchema;
		}


		
	}

	public override void BindStatementBody(AstNode statementNode)
	{
		// Nodes that aren't statements are ignored.
		var statement = statementNode as IStatement;

		if (statement == null)
		{
			return;
		}

		Scope prevScope = Scope;
		string prevSchema = CurrentSchema;
		try
		{
			// Only an object declaration that has its own scope switches Master, the scope and the
			// schema; other statements bind in the current scope. Master is the owner passed to
			// most of the references recorded below.
			if (statement is IObjectDeclaration od && statement.Scope != null)
			{
				Master = od;
				Scope = statement.Scope;
				CurrentSchema = GetObjectSchema(Master);
			}

			switch (statement)
			{
				// Types have no body to bind. Tables take their own path because their columns and
				// constraints need the table symbol.
				case CreateTypeStatement:
				case EmptyStatement5:
					break;
				case CreateTableStatement2 table:
					BindTable(table);
					break;
				default:
					BindStatement(statementNode);
					break;
			}
		}
		catch (Exception e)
		{
			var text = e.Message;
			throw;
		}
		finally
		{
			Scope = prevScope;
			CurrentSchema = prevSchema;
			// Master is cleared only when it still points at this statement.
			if (Master == statement)
			{
				Master = null;
			}
		}
	}

	
	private void BindStatement(AstNode? a)
	{
		// Control-flow statements recurse into their conditions and nested statements. DML binds
		// its target names through column resolution, which falls back to global objects, and then
		// binds its queries. Unlisted statement kinds are ignored.
		if (a is null)
		{
			return;
		}

		switch (a)
		{
			case CompoundStatement9 comp:
				BindStatements(comp.Statements);
				break;
			case DbIfStatement ifStatement:
				BindExpression(ifStatement.Condition);
				BindStatements(ifStatement.Statements);
				foreach (var elseIf in ifStatement.ElseIfClauses)
				{
					BindExpression(elseIf.Condition);
					BindStatements(elseIf.Statements);
				}

				BindStatements(ifStatement.ElseStatements);
				break;
			case CaseStatement3 caseStatement:
				BindExpression(caseStatement.Selector);
				foreach (var when in caseStatement.WhenClauses)
				{
					BindExpression(when.Condition);
					BindStatements(when.Statements);
				}

				BindStatements(caseStatement.ElseBranch);
				break;
			case WhileNode whileStatement:
				BindExpression(whileStatement.Condition);
				BindStatements(whileStatement.Statements);
				break;
			case LoopNode ls:
				BindStatements(ls.Statements);
				break;
			case RepeatStatement repeat:
				BindStatements(repeat.Statements);
				BindExpression(repeat.Condition);
				break;
			case ForLoopStatement2 forLoop:
				if (forLoop.Iterator != null)
				{
					// The iterator is declared in the current scope before the body, so the body
					// can refer to it. No new scope is entered here, so the iterator stays
					// declared after the loop.
					Scope.Declare(forLoop.Iterator, ContextType.Variable);
				}

				BindStatement(forLoop.Body);
				BindStatements(forLoop.Statements);
				break;
			case ReturnStatementNode2 ret:
				BindExpression(ret.ReturnValue);
				BindStatement(ret.Body);
				break;
			case SignalNode signal:
				BindExpression(signal.StateExpression);
				BindExpression(signal.MessageExpression);
				break;
			case GetDiagnosticsStatement diagnostics:
				BindExpression(diagnostics.Target);
				foreach (var item in diagnostics.Items)
				{
					BindColumn(item.Name);
				}

				break;
			case DeclareStatement ds:
				BindDeclare(ds);
				break;
			case SubquerySelectStatement2 s:
				BindFullSelect(s.Query);
				break;
			case InsertStatement2 ins:
				BindColumn(ins.Table);
				BindFullSelect(ins.Query);
				break;
			case Db2UpdateStatement upd:
				if (upd.Table != null)
				{
					BindColumn(upd.Table.TableName);
				}

				BindFullSelect(upd.From);
				foreach (var item in upd.SetItems)
				{
					BindSetClause(item);
				}

				BindWhere(upd.Where);
				break;
			case DeleteStatement2 del:
				if (del.Target != null)
				{
					BindColumn(del.Target.TableName);
				}

				BindFullSelect(del.From);
				BindWhere(del.Where);
				break;
			case MergeStatement4 merge:
				BindColumn(merge.TargetTable?.TableName);
				BindTableReference(merge.SourceTable);
				BindExpression(merge.MergeCondition);
				foreach (var when in merge.MatchClauses)
				{
					BindExpression(when.Condition);
					foreach (var item in when.UpdateItems)
					{
						BindSetClause(item);
					}

					BindValues(when.Values);
					BindExpression(when.Condition);
				}

				break;
			case ProcedureCallStatement call:
				// The procedure name goes through column resolution, so it can match a global
				// object under the default schema.
				BindColumn(call.ProcedureName);
				BindExpressions(call.Arguments);
				break;
			case TruncateStatement2 truncate:
				BindColumn(truncate.TableName);
				break;
			case OpenCursorStatement open:
				BindColumn(open.CursorName);
				BindExpressions(open.Parameters);
				break;
			case FetchCursorStatement fetch:
				BindColumn(fetch.Cursor);
				BindColumns(fetch.IntoVariables);
				break;
			case CloseCursorStatement close:
				BindColumn(close.CursorNameNode);
				break;
			case PrepareStatement prepare:
				BindExpression(prepare.Value);
				BindExpression(prepare.Fallback);
				break;
			case DynamicSqlStatement dynamic:
				BindExpression(dynamic.Expression);
				BindExpressions(dynamic.Arguments);
				BindColumns(dynamic.Parameters);
				BindExpression(dynamic.TailExpression);
				break;
			case CreateProcedureStatement2 procedure:
				// Parameters are declared before the body so that references in the body resolve
				// to them.
				BindArguments(procedure.Parameters);
				BindStatement(procedure.Body);
				break;
			case CreateFunctionStatement3 function:
				BindArguments(function.Parameters);
				BindStatement(function.Body);
				break;
			case TriggerDefinition trigger:
				BindColumn(trigger.TableName);
				foreach (var item in trigger.ExtraClauses)
				{
					// Each extra clause target is declared as a transition variable before the
					// WHEN condition and the body are bound, so both can refer to it.
					if (item.Target != null)
					{
						Scope.Declare(item.Target, ContextType.TransitionVariable);
					}
				}

				BindExpression(trigger.WhenCondition);
				BindStatement(trigger.Body);
				break;
		}
	}

	private void BindStatements(IEnumerable<Statement> statements)
	{
		foreach (var item in statements)
		{
			BindStatement(item);
		}
	}

	private void BindSetClause(SetClauseNode set)
	{
		BindColumn(set.SingleTarget);
		BindColumns(set.TargetList);
		BindExpression(set.SingleExpression);
		BindExpressions(set.ExpressionList);
		BindFullSelect(set.SubSelect);
	}

	private void BindDeclare(DeclareStatement ds)
	{
		// Names are declared in the current scope before the type, label and default are bound.
		// Handlers declare no name and only bind their body. Other kinds are ignored.
		switch (ds.GetKind())
		{
			case DeclareKind.Variable:
				foreach (var name in ds.Names)
				{
					Scope.Declare(name, ContextType.Variable);
				}

				BindUdt(ds.DataType);
				BindColumn(ds.Label);
				BindExpression(ds.DefaultValue);
				break;
			case DeclareKind.Condition:
				foreach (var name in ds.Names)
				{
					Scope.Declare(name, ContextType.Condition);
				}

				BindExpression(ds.Condition);
				break;
			case DeclareKind.Cursor:
				foreach (var name in ds.Names)
				{
					Scope.Declare(name, ContextType.Cursor);
				}

				BindStatement(ds.CursorQuery);
				break;
			case DeclareKind.Handler:
				BindStatement(ds.HandlerBody);
				break;
		}
	}

	private void BindArguments(IEnumerable<ArgumentDefinition> arguments)
	{
		foreach (var argument in arguments)
		{
			if (argument.Name != null)
			{
				Scope.Declare(argument.Name, ContextType.Parameter);
			}

			BindUdt(argument.DataType);
		}
	}

	public override void EnterChildContext()
	{
		// Replaces the context with a child built from the current one. The cast requires Context
		// to be a DB2BindingContext.
		Context = new DB2BindingContext((DB2BindingContext)Context);
	}

	private void BindColumn(IdentifierExpression col)
	{
		if (col == null)
		{
			return;
		}

		// A direct match in the scope chain wins. Next, each scope from the innermost outward is
		// searched through its declarations' items. If neither matches, the bare name is logged as
		// an unknown column.
		var info = Scope.Find(col.Name);

		if (info != null)
		{
			DefineReference(col, ContextType.Unknown, Master, info);
			return;
		}

		Scope? s = Scope;
		while (s != null)
		{
			if (LookupInColumnDeclaration(col, s))
			{
				return;
			}
			s = s.Parent;
		}

		LogUnknown(new FullyQualifiedName(col.Name, false), col, InvalidReferenceType.Column);
	}

	private void BindColumn(QualifiedName2? fqn)
	{
		// Names that are already resolved are skipped. The order of tries is: the special name,
		// the schema-qualified path, the scope chain, a global object under the default schema,
		// and finally logging.
		if (fqn == null || fqn.IsResolved)
		{
			return;
		}

		if (CheckSpecialFqn(fqn))
		{
			return;
		}

		if (fqn.HasSchema())
		{
			// For a qualified name, the full name is tried first.
			var info = FindInfo(fqn.FullName2);

			if (info != null)
			{
				fqn.AssignInfo(info);
				return;
			}

			//Column is not declared in scope
			info = FindInfoIgnoringParent(fqn.FullName2.Name);

			// Next, only the last part is looked up without its qualifier, and that match is
			// accepted only if it is a table source. Otherwise the name is treated as
			// dataset.column.
			if (info != null && (info.Type == ContextType.TableSource))
			{
				DefineReference(fqn, info.Type, info.Construct, info);
				return;
			}

			BindQualifiedColumn(fqn);
			return;
		}

		Scope? x = Scope;
		while (x != null)
		{
			if (LookupInColumnDeclaration(fqn, x))
			{
				return;
			}
			x = x.Parent;
		}

		// An unqualified name is tried as a global object under the default schema; with default
		// schema S, T is looked up as S.T.
		var result = FindObject(fqn.FullName2.WithParent(DefaultSchema));

		if (result != null)
		{
			DefineReference(fqn, result.Type, result.Construct, result);
			return;
		}

		// When LogMissingAutomaticallyQualifiedColumn returns true, it has handled the report;
		// otherwise a generic unknown column is logged.
		if (LogMissingAutomaticallyQualifiedColumn(fqn))
		{
			return;
		}

		LogUnknown(fqn.FullName2, fqn, InvalidReferenceType.Column);
	}

	private void BindQualifiedColumn(QualifiedName2 name)
	{
		// Splits the name into a dataset part and a column: T1.COL gives dataset T1 and column
		// COL. Column aliases are excluded from the dataset search.
		var fqn = name.FullName2;
		var datasetFqn = fqn.ShiftedRight();
		var dataset = Scope.FindExceptColumnAlias(datasetFqn);

		// When no dataset matches and the qualifier is a single part, plain Find is tried as well,
		// which can reach symbols that FindExceptColumnAlias skips.
		if (dataset == null && !datasetFqn.HasParent())
		{
			var item = Scope.Find(datasetFqn)?.FindItem(fqn.Name);

			if (item != null)
			{
				DefineReference(name, ContextType.QualifiedColumn, Master, item);
				return;
			}
		}

		if (dataset != null)
		{
			var column = dataset.FindItem(fqn.Name);

			if (column != null)
			{
				// The reference's parent is set to the dataset, so the column stays tied to the
				// table or alias it was reached through.
				DefineReference(name, ContextType.QualifiedColumn, Master, column).Parent = dataset;
				return;
			}

			// For an alias, the unknown name is reported as alias plus column, for example X.NOPE.
			// An alias with no name node throws.
			if (dataset.Type == ContextType.DatasetAlias)
			{
				var aliasName = dataset.NameNode;

				if (aliasName == null)
				{
					throw new Exception(StringResolver.GetString(-322517577));
				}

				LogUnknown(aliasName.FullName2.AddChild(fqn.Name), name, InvalidReferenceType.Column);
				return;
			}
		}

		LogUnknown(fqn, name, InvalidReferenceType.Column);
	}

	private void BindIn(InExpression2 inPredicate)
	{
		BindExpression(inPredicate.Operand);

		if (inPredicate.Subquery != null)
		{
			BindFullSelect(inPredicate.Subquery);
		}

		foreach (var value in inPredicate.Values)
		{
			BindExpression(value);
		}
	}

	private void BindIsNull(IsNullPredicate isNull)
	{
		BindExpression(isNull.Operand);
	}

	private void BindBinary(Db2BinaryExpression be)
	{
		BindExpression(be.LeftExpression);
		BindExpression(be.RightExpression);
	}

	private void BindUnary(DbUnaryExpression ue)
	{
		BindExpression(ue.Operand);
	}

	private void BindQuantified(QuantifiedComparisonExpression qp)
	{
		BindExpression(qp.Operand);
	}

	private void BindSearchedCase(SearchedCaseNode searchedCase)
	{
		foreach (var condition in searchedCase.Conditions)
		{
			BindExpression(condition);
		}

		foreach (var result in searchedCase.Results)
		{
			BindExpression(result);
		}

		if (searchedCase.ElseResult != null)
		{
			BindExpression(searchedCase.ElseResult);
		}
	}

	private void BindSimpleCase(DbSimpleCaseExpression simpleCase)
	{
		BindExpression(simpleCase.Selector);
		simpleCase.Conditions.ForEach(BindExpression);
		simpleCase.Results.ForEach(BindExpression);
		BindExpression(simpleCase.ElseResult);
	}

	private void BindFunction(Db2StandardFunctionExpression function)
	{
		// IsSpecialFunction always returns false, so every named call continues past this check.
		if (IsSpecialFunction(function))
		{
			return;
		}

		if (!function.FunctionName.IsResolved)
		{
			// Function names are resolved with a global lookup by full name. An unresolved
			// function name is not reported, and the arguments are always bound.
			var info = FindTable(function.FunctionName);

			if (info != null)
			{
				DefineReference(function.FunctionName, ContextType.Function, function, info);
			}
		}

		BindExpressions(function.Parameters);
	}

	private static bool IsSpecialFunction(Db2StandardFunctionExpression function)
	{
		return false;
	}

	private void BindFullSelect(FullSelectNode? query)
	{
		if (query == null)
		{
			return;
		}

		// Binds the parenthesized inner query first, then the query block, trailing VALUES, ORDER
		// BY, OFFSET and FETCH, and then each set-operation operand.
		BindFullSelect(query.ParenthesizedFullSelect);
		BindSelectBlock(query.QueryBlock, false);
		BindValues(query.TrailingClause);
		BindOrderBy(query.OrderByClause);
		BindOffset(query.OffsetClause);
		BindFetch(query.FetchClause);
		query.JoinedQueries.ForEach(BindSetOperation);
	}

	private void BindSetOperation(SetOperationNode2 operation)
	{
		BindFullSelect(operation.Subquery);
	}

	private void BindFetch(ExpressionWrapper3? fetch)
	{
		if (fetch == null)
		{
			return;
		}

		BindExpression(fetch.Expression);
	}

	private void BindOffset(Db2ExpressionWrapper? offset)
	{
		if (offset == null)
		{
			return;
		}

		BindExpression(offset.Operand);
	}

	private void BindValues(ValuesClauseNode? values)
	{
		if (values == null)
		{
			return;
		}

		values.Rows.ForEach(BindRow);
	}

	private void BindRow(ExpressionListNode4 row)
	{
		BindExpressions(row.Expressions);
	}

	private void BindOrderBy(OrderByNode? orderBy)
	{
		if (orderBy == null)
		{
			return;
		}

		foreach (var item in orderBy.Items)
		{
			BindOrderByItem(item);
		}
	}

	private void BindOrderByItem(OrderByItem item)
	{
		BindExpression(item.Expression);
	}

	private void BindSelectBlock(SelectBlockNode? block, bool nested)
	{
		if (block == null)
		{
			return;
		}

		// Binds FROM, WHERE, GROUP BY and HAVING before the select list, so select aliases are
		// declared only after the clauses that precede them have been bound.
		BindFrom(block.From);
		BindWhere(block.Where);

		if (block.GroupBy != null)
		{
			foreach (var item in block.GroupBy.GroupByItemList)
			{
				BindExpression(item.Expression);
			}
		}

		BindExpression(block.Having);

		foreach (var column in block.SelectList.Items)
		{
			BindSelectColumn(column, ContextType.ColumnAlias);
		}
	}

	private void BindSelectColumn(SelectColumnExpression column, ContextType type)
	{
		// The alias is declared after its expression is bound, so the expression can't resolve to
		// its own alias.
		BindExpression(column.Expression3);
		DeclareAlias(column.AliasName, type);
	}

	private ContextInfo? DeclareAlias(IdentifierExpression? alias, ContextType type)
	{
		if (alias == null)
		{
			return null;
		}

		// Declares the alias in the current scope and returns whatever symbol the alias node
		// carries afterwards.
		Scope.Declare(alias, type);
		return alias.Info;
	}

	private void BindWhere(WhereClauseNode? where)
	{
		if (where == null)
		{
			return;
		}

		BindExpression(where.Condition);
	}

	private void BindFrom(FromClause2? from)
	{
		if (from == null)
		{
			return;
		}

		foreach (var table in from.TableReferences)
		{
			BindTableReference(table);
		}
	}

	private static void BindTableReference(TableReferenceNode3 table)
	{
		// Binds nothing for table references. Unlisted kinds throw.
		switch (table.GetReferenceType())
		{
			case TableReferenceType.AnalyzeTable:
			case TableReferenceType.CollectionDerivedTable:
			case TableReferenceType.DataChangeTable:
			case TableReferenceType.ExternalTable:
			case TableReferenceType.NestedTable:
			case TableReferenceType.OnlyTable:
			case TableReferenceType.OuterTable:
			case TableReferenceType.SingleName:
			case TableReferenceType.TableFunction:
			case TableReferenceType.JoinedTable:
				break;
			default:
				throw new ArgumentOutOfRangeException();
		}
	}

	private void BindBetween(BetweenExpression2 between)
	{
		BindExpression(between.Expression4);
		BindExpression(between.LeftExpression);
		BindExpression(between.RightExpression);
	}

	private void BindLike(LikeExpression2 like)
	{
		BindExpression(like.Expression2);
		BindExpression(like.Pattern);
	}
	
	private bool LookupInColumnDeclaration(INameNode fqn, Scope scope)
    {
        // Collects candidates from a single scope. A declaration counts when its whole name
        // matches. One of its items counts when the name is unqualified, or when the qualifier
        // matches that declaration. An unqualified match is dropped if the item requires
        // qualification. Returns false only when there are no candidates, so the caller keeps
        // walking outward.
        var queries = new List<ContextInfo>();
        var currentFqn = fqn.FullName2;
      
        foreach (var declaration in scope.Declarations)
        {
            if (declaration.Is(currentFqn, Engine))
            {
                queries.Add(declaration);
            } 
            else if (!currentFqn.HasParent() || declaration.Is(currentFqn.ShiftedRight(), Engine))
            {
				var item = declaration.FindItem(currentFqn.Name);

				if (item != null)
				{
					//doesn't matter if info is resolved, items are variables

					if (!item.QualificationRequiredInReferences(true) || currentFqn.HasParent())
					{
						queries.Add(item);
					}
				}
            }
        }

        // For example, a bare X that only one declaration's item matches gives one candidate,
        // which is bound directly.
        switch (queries.Count)
        {
	        case 0:
		        return false;
	        case 1: //one
		        DefineReference(fqn, queries[0].Type, Master, queries[0]);
		        return true;
        }

        // Only the first two candidates are compared. If one of them references the other, the one
        // holding the reference is chosen.
        var q1 = queries[0];
        var q2 = queries[1];

        if (ReferenceEquals(q1.ReferenceTo, q2))
        {
	        DefineReference(fqn, q1.Type, Master, q1);
	        return true;
        }
        
        if (ReferenceEquals(q2.ReferenceTo, q1))
        {
	        DefineReference(fqn, q2.Type, Master, q2);
	        return true;
        }

        AstNode node = (AstNode)fqn;

        // For two candidates of different kinds inside an ORDER BY item, the column alias is
        // preferred.
        var match = GetIfSingle(queries, node);

        if (match != null)
		{
			DefineReference(fqn, match.Type, Master, match);
			return true;
		}

		// Returns true even after reporting an ambiguity, so outer scopes aren't searched and no
		// unknown-name report follows.
		LogAmbiguous(currentFqn, node, InvalidReferenceType.Column, queries);
		return true;
	}
        
    private static ContextInfo? GetIfSingle(List<ContextInfo> queries, AstNode? node)
	{
		// Returns a result only for exactly two candidates of different kinds whose node sits
		// directly in an ORDER BY item. For ORDER BY C, where C is both a select alias and a table
		// column, the alias is returned; in every other case the result is null.
		if (queries.Count != 2)
		{
			return null;
		}

		var q1 = queries[0];
		var q2 = queries[1];

		if (q1.Type == q2.Type)
		{
			return null;
		}

		var single = node is { ParentNode: OrderByItem } ? q1.Type switch
			{
				ContextType.ColumnAlias => q1,
				_ => q2.Type == ContextType.ColumnAlias ? q2 : null
			} : null;

		return single;
	}

	private static bool CheckSpecialFqn(QualifiedName2 a)
	{
		// Recognized only when the object name equals the resource string and the name sits
		// directly in a select column. A keyword ContextInfo is built for it, and true reports the
		// name as handled.
		if (a.GetObjectName3() != StringResolver.GetString(-322505900))
		{
			return false;
		}

		if (a.ParentNode is not SelectColumnExpression)
		{
			return false;
		}

		new ContextInfo(
			node: a,
			resolvedAs: Parser.Base.ResolvedKind.Keyword,
			type: ContextType.QualifiedColumn
		);
		return true;
	}

	/// <summary>
	/// Gets a lexical construct based on its fully qualified name
	/// </summary>
	/// <param name="fqn"></param>
	/// <param name="node"></param>
	/// <returns></returns>
	private ContextInfo? FindObjectStrict(QualifiedName2 fqn, AstNode? node)
	{
		// Tries the current scope chain first, then a global table by name, then FindScopedInfo,
		// which is accepted only when it yields a table.
		var scoped = Scope?.Find(fqn);

		if (scoped != null)
		{
			DefineReference(fqn, ContextType.Table, node, scoped);
			return scoped;
		}

		var global = FindTable(fqn);

		if (global != null)
		{
			// This path records a reference, like the other two successful paths.
			DefineReference(fqn, ContextType.Table, node, global);
			return global;
		}

		var db2object = FindScopedInfo(fqn.FullName2);

		if (db2object == null)
		{
			return null;
		}

		if (db2object.Type == ContextType.Table)
		{
			DefineReference(fqn, ContextType.Table, node, db2object);
			return db2object;
		}

		return null;
	}
	
	private ContextInfo? FindViewStrict(QualifiedName2 statementObjectName, AstNode? node)
	{
		// These wrappers fix the expected object kind and pass false to ResolveObjectReference.
		return ResolveObjectReference(statementObjectName, ContextType.View, node, false);

	}

	private ContextInfo? FindProcedureStrict(QualifiedName2 statementObjectName, AstNode? node)
	{
		return ResolveObjectReference(statementObjectName, ContextType.Procedure, node, false);

	}

	private ContextInfo? FindFunctionStrict(QualifiedName2 statementObjectName, AstNode? node)
	{
		return ResolveObjectReference(statementObjectName, ContextType.Function, node, false);
	}

	private ContextInfo? FindSequenceStrict(QualifiedName2 statementObjectName, AstNode? node)
	{
		return ResolveObjectReference(statementObjectName, ContextType.Sequence, node, false);
	}

	private ContextInfo? FindTriggerStrict(QualifiedName2 statementObjectName, AstNode? node)
	{
		return ResolveObjectReference(statementObjectName, ContextType.Trigger, node, false);
	}

	private void BindColumns(IEnumerable<QualifiedName2> expressions)
	{
		// Each of these helpers applies the single-item binder to every element, in order.
		expressions.ForEach(BindColumn);
	}

	private void BindNames(IEnumerable<IdentifierExpression> expressions)
	{
		expressions.ForEach(s => BindColumn(s));
	}

	private void BindExpressions(IEnumerable<Expression?> expressions)
	{
		expressions.ForEach(BindExpression);
	}

}
