/*
 * Builds the syntax trees and text edits that a T-SQL migration uses to emulate sequences,
 * requalify and re-case object names, and comment out or replace clauses in the original script.
 * Sequence emulation works as a set of tree factories: declaration, seed, read and bounds-check
 * builders are put together into a generated function or procedure whose variables share names
 * resolved through StringResolver. Text rewriting works on (Replacement, TextRange) pairs: callers
 * collect edits, use IsEditedNode, IsEditedRange or AddDistinctEdits to avoid edits that overlap,
 * then ApplyTextEdits splices them into the statement text. Every text-based method reads source
 * through the single lexer passed to the constructor, so each range it receives must come from
 * that same lexer's script.
 */
using System;
using System.Collections.Frozen;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.SqlServer.Binding;
using Parser.TSQL.Synapse.Binding;

namespace Parser.TSQL.Base;

/// <summary>
/// Instance members that read source text or tokens need the lexer, while the tree builders are
/// static and depend only on their arguments.
/// </summary>
public class BaseTSqlTransformations
{
	/// <summary>
	/// Supplies the raw text and token list for ranges. The offsets held in every TextRange passed
	/// to instance methods are positions in this lexer's text.
	/// </summary>
	private readonly BaseLexer lexer;

	/// <summary>
	/// Protected, so only derived transformations can create one, each bound to one lexed script.
	/// </summary>
	protected BaseTSqlTransformations(BaseLexer lex)
	{
		lexer = lex;
	}

	protected BaseLexer Lex => lexer;

#region General
	// Context types that represent named references (tables, procedures, views, etc.)
	internal static readonly FrozenSet<ContextType> NamedObjectContextTypes = new ContextType[7]
	{
		ContextType.Table,
		ContextType.Procedure,
		ContextType.Trigger,
		ContextType.View,
		ContextType.Type,
		ContextType.Sequence,
		ContextType.Function
	}.ToFrozenSet();
#endregion
#region SequenceToNumbersTvfHelpers
	/// <summary>
	/// Builds a one-entry DECLARE with an optional initial value. When value is null the
	/// declaration has no initializer.
	/// </summary>
	internal static DeclareVariableStatement CreateVariableDeclaration(string name, DataTypeReference type, SqlExpression value)
	{
		DeclareVariableStatement declaration = new DeclareVariableStatement(TextRange.Empty);
		declaration.SetDeclareType(DeclareType.Variables);
		declaration.Declarations.Add(DeclaredTypeNode.Create(name, type, value));
		return declaration;
	}

	/// <summary>
	/// Declares the five sequence state variables with the sequence's data type, or Int when the
	/// sequence has no options. Each initial value comes from the option of the matching kind
	/// (StartWith, MinValue, MaxValue, Increment), falling back to 0, int.MinValue, int.MaxValue
	/// and 1 when that option is absent. The fifth variable is 1 if any Cycle option exists and 0
	/// otherwise. Later builders refer to these variables by the same resolved names, so the names
	/// must stay in step with BuildSequenceFunction, BuildSequenceProcedure and
	/// BuildSequenceBoundsCheck.
	/// </summary>
	internal static DeclareVariableStatement CreateSequenceDeclarations(CreateSequenceStatement2 sequence)
	{
		DataTypeReference type = DataTypeReference.Create(sequence.Options?.GetDataType() ?? DataType.Int);
		DeclareVariableStatement declaration = new DeclareVariableStatement(TextRange.Empty);
		declaration.SetDeclareType(DeclareType.Variables);
		declaration.Declarations.Add(DeclaredTypeNode.Create(StringResolver.GetString(-322464833), type, sequence.OptionList.FirstOrDefault((SequenceOptions option) => option.GetItemKind() == SequenceItemType.StartWith)?.Increment ?? NumericLiteral.FromValue(0)));
		declaration.Declarations.Add(DeclaredTypeNode.Create(StringResolver.GetString(-322464854), type, sequence.OptionList.FirstOrDefault((SequenceOptions option) => option.GetItemKind() == SequenceItemType.MinValue)?.MaxValue ?? NumericLiteral.FromValue(int.MinValue)));
		declaration.Declarations.Add(DeclaredTypeNode.Create(StringResolver.GetString(-322464805), type, sequence.OptionList.FirstOrDefault((SequenceOptions option) => option.GetItemKind() == SequenceItemType.MaxValue)?.MinValue ?? NumericLiteral.FromValue(int.MaxValue)));
		declaration.Declarations.Add(DeclaredTypeNode.Create(StringResolver.GetString(-322464824), type, sequence.OptionList.FirstOrDefault((SequenceOptions option) => option.GetItemKind() == SequenceItemType.Increment)?.StartValue ?? NumericLiteral.FromValue(1)));
		declaration.Declarations.Add(DeclaredTypeNode.Create(StringResolver.GetString(-322464775), type, (sequence.OptionList.FirstOrDefault((SequenceOptions option) => option.GetItemKind() == SequenceItemType.Cycle) != null) ? NumericLiteral.FromValue(1) : NumericLiteral.FromValue(0)));
		return declaration;
	}

	/// <summary>
	/// Declares the two working variables (the counter and the result) with no initializer. They
	/// get their values from BuildSequenceInitQuery and the assignment in BuildSequenceProcedure.
	/// </summary>
	internal static DeclareVariableStatement CreateCounterDeclarations(CreateSequenceStatement2 sequence)
	{
		DataTypeReference type = DataTypeReference.Create(sequence.Options?.GetDataType() ?? DataType.Int);
		DeclareVariableStatement declaration = new DeclareVariableStatement(TextRange.Empty);
		declaration.SetDeclareType(DeclareType.Variables);
		declaration.Declarations.Add(DeclaredTypeNode.Create(StringResolver.GetString(-322464795), type, null));
		declaration.Declarations.Add(DeclaredTypeNode.Create(StringResolver.GetString(-322465010), type, null));
		return declaration;
	}

	/// <summary>
	/// Builds an IF whose condition wraps a SELECT 1 over the sequence's table. Its body inserts
	/// the five declared state variables into the sequence table.
	/// </summary>
	internal static IfElseStatement BuildSequenceSeedQuery(CreateSequenceStatement2 sequence)
	{
		// The single SELECT column is the literal 1. Only the row test matters, not what is
		// selected.
		NodeListNode columns = new NodeListNode(TextRange.Empty);
		AssignmentNode2 selectColumn = new AssignmentNode2(TextRange.Empty)
		{
			Value = NumericLiteral.FromValue(1)
		};
		selectColumn.SetColumnKind(ColumnExpressionType.Standard);
		columns.Nodes.Add(selectColumn);
		WrapperNode10 condition = new WrapperNode10(TextRange.Empty);
		WrappedNode2 wrapped = new WrappedNode2(TextRange.Empty);
		QueryExpressionNode query = new QueryExpressionNode(TextRange.Empty);
		QueryExpression2 queryExpression = new QueryExpression2(TextRange.Empty);
		queryExpression.Query = new Parser.TSQL.Base.Ast.QuerySpecification(TextRange.Empty)
		{
			SelectClause = columns,
			GroupByClause = TableSourceList.FromTableName(sequence.SequenceName)
		};
		query.Body = queryExpression;
		wrapped.Inner2 = query;
		condition.Inner5 = wrapped;
		// Columns and values are paired by position. The five column names line up with the five
		// variables from CreateSequenceDeclarations in the same order, so reordering either list
		// changes which state lands in which column.
		InsertStatement insert = new InsertStatement(TextRange.Empty)
		{
			TableName = sequence.SequenceName,
			Columns =
			{
				FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322465021)),
				FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322464977)),
				FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322464929)),
				FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322523523)),
				FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322464945))
			},
			Values =
			{
				new OwnedEntriesNode(TextRange.Empty)
				{
					Entries =
					{
						SimpleName.Create(StringResolver.GetString(-322464833)),
						SimpleName.Create(StringResolver.GetString(-322464854)),
						SimpleName.Create(StringResolver.GetString(-322464805)),
						SimpleName.Create(StringResolver.GetString(-322464824)),
						SimpleName.Create(StringResolver.GetString(-322464775))
					}
				}
			}
		};
		return IfElseStatement.Create(condition, StatementBlock3.FromStatements(new Parser.TSQL.Base.Ast.Statement[1] { insert }));
	}

	/// <summary>
	/// Builds a SELECT that copies one column of the sequence's table into the counter variable,
	/// using the same ToggleOptionNode with condition 1 that BuildSequenceFunction uses.
	/// BuildSequenceProcedure runs it after CreateCounterDeclarations, so the counter exists before
	/// it is assigned.
	/// </summary>
	internal static SelectStatement BuildSequenceInitQuery(CreateSequenceStatement2 sequence)
	{
		NodeListNode columns = new NodeListNode(TextRange.Empty);
		columns.Nodes.AddRange(new SingleItemList<AssignmentNode2>(AssignmentNode2.CreateAssignment(StringResolver.GetString(-322464795), StringResolver.GetString(-322465021))));
		SelectStatement select = new SelectStatement(TextRange.Empty);
		QueryExpressionNode query = new QueryExpressionNode(TextRange.Empty);
		QueryExpression2 queryExpression = new QueryExpression2(TextRange.Empty);
		queryExpression.Query = new Parser.TSQL.Base.Ast.QuerySpecification(TextRange.Empty)
		{
			SelectClause = columns,
			GroupByClause = TableSourceList.FromTableName(sequence.SequenceName),
			FromClause = new ToggleOptionNode(TextRange.Empty)
			{
				Condition = NumericLiteral.FromValue(1)
			}
		};
		query.Body = queryExpression;
		select.SelectClause = query;
		return select;
	}

	/// <summary>
	/// Builds an assignment `b = a` as a local-variable SET. TSet picks the node class by exact
	/// type: WrapperStatementNode and WrappedNode3 get their own node types, and any other
	/// SetStatement type, subclasses included, falls back to a plain SetStatement. All three
	/// branches set the same four properties, so a dialect differs only in the node type the
	/// printer sees.
	/// </summary>
	internal static SetStatement CreateAssignment<TSet>(SqlExpression a, string b) where TSet : SetStatement
	{
		SetStatement statement;
		if (typeof(TSet) == typeof(WrapperStatementNode))
		{
			WrapperStatementNode wrapperStatement = new WrapperStatementNode(TextRange.Empty);
			wrapperStatement.LanguageLiteral = SimpleName.Create(b);
			wrapperStatement.AnsiNullsOption = a;
			wrapperStatement.SetSetKind(SetType.LocalVarOperation);
			wrapperStatement.SetAssignmentKind(AssignmentOperatorType.Assignment);
			statement = wrapperStatement;
		}
		else if (typeof(TSet) == typeof(WrappedNode3))
		{
			WrappedNode3 wrappedStatement = new WrappedNode3(TextRange.Empty);
			wrappedStatement.LanguageLiteral = SimpleName.Create(b);
			wrappedStatement.AnsiNullsOption = a;
			wrappedStatement.SetSetKind(SetType.LocalVarOperation);
			wrappedStatement.SetAssignmentKind(AssignmentOperatorType.Assignment);
			statement = wrappedStatement;
		}
		else
		{
			statement = new SetStatement(TextRange.Empty);
			statement.LanguageLiteral = SimpleName.Create(b);
			statement.AnsiNullsOption = a;
			statement.SetSetKind(SetType.LocalVarOperation);
			statement.SetAssignmentKind(AssignmentOperatorType.Assignment);
		}
		return statement;
	}

	/// <summary>
	/// Builds a SELECT that assigns expression a to variable b. The table source list c goes in the
	/// same GroupByClause slot that the sequence builders use for the sequence table.
	/// </summary>
	internal static SelectStatement CreateSelectAssignment(SqlExpression a, string b, TableSourceList c)
	{
		NodeListNode columns = new NodeListNode(TextRange.Empty);
		AssignmentNode2 selectColumn = new AssignmentNode2(TextRange.Empty);
		selectColumn.SetColumnKind(ColumnExpressionType.VarOperation);
		selectColumn.SetOperatorKind(AssignmentOperatorType.Assignment);
		selectColumn.Name = SimpleName.Create(b);
		selectColumn.Value = a;
		columns.Nodes.Add(selectColumn);
		Parser.TSQL.Base.Ast.QuerySpecification querySpecification = new Parser.TSQL.Base.Ast.QuerySpecification(TextRange.Empty)
		{
			SelectClause = columns,
			GroupByClause = c
		};
		SelectStatement select = new SelectStatement(TextRange.Empty);
		QueryExpressionNode query = new QueryExpressionNode(TextRange.Empty);
		QueryExpression2 queryExpression = new QueryExpression2(TextRange.Empty);
		queryExpression.Query = querySpecification;
		query.Body = queryExpression;
		select.SelectClause = query;
		return select;
	}

	/// <summary>
	/// Builds a right-nested chain of string additions: literal + (literal + (call(call(), literal)
	/// + (literal + name + literal + typed pair to varchar(10)))). The name is spliced between two
	/// copies of the same resolved string inside the fourth literal. Each inner BinaryExpression2
	/// gets its right side and operator only after the innermost one is built, so the nesting is
	/// assembled from the inside out.
	/// </summary>
	internal static BinaryExpression2 BuildNameConcatenation(string name)
	{
		QuotedStringLiteral codeObject = new QuotedStringLiteral(StringResolver.GetString(-322464902), TextRange.Empty);
		QuotedStringLiteral codeObject2 = new QuotedStringLiteral(StringResolver.GetString(-322464923), TextRange.Empty);
		QuotedStringLiteral codeObject3 = new QuotedStringLiteral(StringResolver.GetString(-322465129), TextRange.Empty);
		QuotedStringLiteral codeObject4 = new QuotedStringLiteral(StringResolver.GetString(-322465091) + name + StringResolver.GetString(-322503847), TextRange.Empty);
		TypedPairNode castFunction = new TypedPairNode(TextRange.Empty)
		{
			Key = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322444857)),
			Value = DataTypeReference.Create(DataType.Varchar, NumericLiteral.FromValue(10), null)
		};
		QueryOptionsNode parenthesisExpression = new QueryOptionsNode(TextRange.Empty)
		{
			Name = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322561606)),
			Options =
			{
				new WrappedNode6(TextRange.Empty)
				{
					Operand = new QueryOptionsNode(TextRange.Empty)
					{
						Name = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322561564))
					}
				},
				new WrappedNode6(TextRange.Empty)
				{
					Operand = codeObject3
				}
			}
		};
		BinaryExpression2 binaryExpression = new BinaryExpression2(TextRange.Empty)
		{
			Left = codeObject2
		};
		BinaryExpression2 binaryExpression2 = binaryExpression;
		BinaryExpression2 binaryExpression3 = new BinaryExpression2(TextRange.Empty)
		{
			Left = parenthesisExpression
		};
		BinaryExpression2 binaryExpression4 = binaryExpression3;
		BinaryExpression2 binaryExpression5 = new BinaryExpression2(TextRange.Empty)
		{
			Left = codeObject4,
			Right = castFunction
		};
		binaryExpression5.SetOperatorType(OperatorType.Addition);
		binaryExpression4.Right = binaryExpression5;
		binaryExpression3.SetOperatorType(OperatorType.Addition);
		binaryExpression2.Right = binaryExpression3;
		binaryExpression.SetOperatorType(OperatorType.Addition);
		BinaryExpression2 binaryExpression6 = binaryExpression;
		BinaryExpression2 codeObject5 = new BinaryExpression2(TextRange.Empty)
		{
			Left = codeObject,
			Right = binaryExpression6
		};
		codeObject5.SetOperatorType(OperatorType.Addition);
		return codeObject5;
	}

	/// <summary>
	/// Builds a single-column SELECT whose only value is an EmptyTypedNode. The nesting is
	/// AliasedNode, FourPartNode, SetClauseNode2, OptionalClause2, DelegatingExpression and then
	/// the query, which is the shape the printer expects at this position.
	/// </summary>
	internal static AliasedNode CreateEmptySelect()
	{
		Parser.TSQL.Base.Ast.QuerySpecification qs = new Parser.TSQL.Base.Ast.QuerySpecification(TextRange.Empty)
		{
			SelectClause = new NodeListNode(TextRange.Empty)
		};
		AssignmentNode2 selectColumn = new AssignmentNode2(TextRange.Empty)
		{
			Value = new EmptyTypedNode(TextRange.Empty)
		};
		selectColumn.SetColumnKind(ColumnExpressionType.Standard);
		qs.SelectClause.Nodes.Add(selectColumn);
		QueryExpressionNode query = new QueryExpressionNode(TextRange.Empty);
		QueryExpression2 queryExpression = new QueryExpression2(TextRange.Empty);
		queryExpression.Query = qs;
		query.Body = queryExpression;
		OptionalClause2 clause = new OptionalClause2(TextRange.Empty);
		DelegatingExpression wrapper = new DelegatingExpression(TextRange.Empty);
		wrapper.Inner6 = query;
		clause.Clause = wrapper;
		return new AliasedNode(TextRange.Empty)
		{
			Body = new FourPartNode(TextRange.Empty)
			{
				Condition = new SetClauseNode2(TextRange.Empty)
				{
					Assignments = { clause }
				}
			}
		};
	}

	/// <summary>
	/// Builds a call to the function BuildSequenceFunction generates for a column name: the same
	/// schema, and the object name with the same resolved prefix. The argument is value, or the
	/// integer defaultValue as a literal when value is null.
	/// </summary>
	internal static QueryOptionsNode BuildColumnWithDefault(FullyQualifiedNameNode column, SqlExpression value, int defaultValue)
	{
		QueryOptionsNode parenthesisExpression = new QueryOptionsNode(TextRange.Empty);
		parenthesisExpression.Name = FullyQualifiedNameNode.CreateFromSchemaObject(column.GetSchemaName4(), StringResolver.GetString(-322465102) + column.GetObjectName4());
		parenthesisExpression.Options.Add(new WrappedNode6(TextRange.Empty)
		{
			Operand = (value ?? NumericLiteral.FromValue(defaultValue))
		});
		return parenthesisExpression;
	}

	/// <summary>
	/// Builds an ExecuteAsStatement that targets the procedure name BuildSequenceProcedure
	/// generates (the same prefix on name.Name, under name.Parent). It passes value, or
	/// defaultValue when value is null, as the single argument.
	/// </summary>
	internal static ExecuteAsStatement BuildQualifiedColumn(FullyQualifiedName name, SqlExpression value, int defaultValue)
	{
		ExecuteAsStatement functionCall = new ExecuteAsStatement(TextRange.Empty);
		functionCall.Options = FullyQualifiedNameNode.CreateFromSchemaObject(name.Parent, StringResolver.GetString(-322547402) + name.Name);
		functionCall.Arguments.Add(new FlaggedPairNode4(TextRange.Empty)
		{
			Left = (value ?? NumericLiteral.FromValue(defaultValue))
		});
		return functionCall;
	}

	/// <summary>
	/// Builds a block function that returns the sequence value for the argument. The body runs in a
	/// fixed order: declare the state, declare the result, read the result from the table, fill it
	/// when empty, wrap or clamp it below the minimum, do the same above the maximum, then return
	/// it. The read computes base + increment * (argument - 1). For example, with a base of 10, an
	/// increment of 5 and an argument of 3, the result is 10 + 5 * 2 = 20.
	/// </summary>
	internal static CreateFunctionStatement BuildSequenceFunction<TSet>(CreateSequenceStatement2 sequence) where TSet : SetStatement
	{
		DeclareVariableStatement sequenceDeclarations = CreateSequenceDeclarations(sequence);
		DeclareVariableStatement resultDeclaration = CreateVariableDeclaration(StringResolver.GetString(-322465010), DataTypeReference.Create(sequence.Options?.GetDataType() ?? DataType.Int), null);
		AssignmentNode2 selectColumn = new AssignmentNode2(TextRange.Empty);
		selectColumn.SetColumnKind(ColumnExpressionType.VarOperation);
		selectColumn.Name = SimpleName.Create(StringResolver.GetString(-322465010));
		selectColumn.SetOperatorKind(AssignmentOperatorType.Assignment);
		selectColumn.Value = BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465021)), OperatorType.Addition, DelegatingExpression.Wrap(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464824)), OperatorType.Multiplication, DelegatingExpression.Wrap(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465120)), OperatorType.Subtraction, NumericLiteral.FromValue(1))))));
		NodeListNode columns = new NodeListNode(TextRange.Empty);
		columns.Nodes.Add(selectColumn);
		SelectStatement select = new SelectStatement(TextRange.Empty);
		QueryExpressionNode query = new QueryExpressionNode(TextRange.Empty);
		QueryExpression2 queryExpression = new QueryExpression2(TextRange.Empty);
		queryExpression.Query = new Parser.TSQL.Base.Ast.QuerySpecification(TextRange.Empty)
		{
			SelectClause = columns,
			GroupByClause = TableSourceList.FromTableName(sequence.SequenceName),
			FromClause = new ToggleOptionNode(TextRange.Empty)
			{
				Condition = NumericLiteral.FromValue(1)
			}
		};
		query.Body = queryExpression;
		select.SelectClause = query;
		// Above the maximum, a cycle flag of 0 assigns a fixed resolved name to the result.
		// Otherwise the result wraps to the StartWith variable plus result minus the MaxValue
		// variable. For example, with start 1, max 10 and result 12, it becomes 1 + 12 - 10 = 3.
		IfElseStatement overflowCheck = IfElseStatement.Create(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464775)), OperatorType.Equality, NumericLiteral.FromValue(0)), CreateAssignment<TSet>(SimpleName.Create(StringResolver.GetString(-322465068)), StringResolver.GetString(-322465010)));
		overflowCheck.ElseStatement = CreateAssignment<TSet>(BinaryExpression2.Create(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464833)), OperatorType.Addition, SimpleName.Create(StringResolver.GetString(-322465010))), OperatorType.Subtraction, SimpleName.Create(StringResolver.GetString(-322464805))), StringResolver.GetString(-322465010));
		IfElseStatement maxCheck = IfElseStatement.Create(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465010)), OperatorType.GreaterThan, SimpleName.Create(StringResolver.GetString(-322464805))), StatementBlock3.FromStatements(new Parser.TSQL.Base.Ast.Statement[1] { overflowCheck }));
		// Below the minimum, a cycle flag of 0 assigns the same fixed name. Otherwise the result
		// becomes start - (min - result). For example, with start 10, min 1 and result -2, it
		// becomes 10 - 3 = 7.
		IfElseStatement underflowCheck = IfElseStatement.Create(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464775)), OperatorType.Equality, NumericLiteral.FromValue(0)), CreateAssignment<TSet>(SimpleName.Create(StringResolver.GetString(-322465068)), StringResolver.GetString(-322465010)));
		underflowCheck.ElseStatement = CreateAssignment<TSet>(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464833)), OperatorType.Subtraction, DelegatingExpression.Wrap(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464854)), OperatorType.Subtraction, SimpleName.Create(StringResolver.GetString(-322465010))))), StringResolver.GetString(-322465010));
		IfElseStatement minCheck = IfElseStatement.Create(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465010)), OperatorType.LessThan, SimpleName.Create(StringResolver.GetString(-322464854))), StatementBlock3.FromStatements(new Parser.TSQL.Base.Ast.Statement[1] { underflowCheck }));
		// When the result is still empty after the table read, it falls back to the next-value
		// formula applied to the StartWith variable.
		IfElseStatement missingCheck = IfElseStatement.Create(new NotExpression2(TextRange.Empty)
		{
			Operand = SimpleName.Create(StringResolver.GetString(-322465010))
		}, CreateAssignment<TSet>(BuildNextValueExpression(StringResolver.GetString(-322464833)), StringResolver.GetString(-322465010)));
		SingleExpressionStatement returnStatement = new SingleExpressionStatement(TextRange.Empty)
		{
			Expression = SimpleName.Create(StringResolver.GetString(-322465010))
		};
		CreateFunctionStatement function = new CreateFunctionStatement(TextRange.Empty);
		function.SetFunctionType(FunctionType.Block);
		// The function name is the sequence's object name with a resolved prefix in the sequence's
		// schema. BuildColumnWithDefault builds calls to this same name, so the two prefixes must
		// stay equal.
		function.FunctionName = FullyQualifiedNameNode.CreateFromSchemaObject(sequence.SequenceName.GetSchemaName4(), StringResolver.GetString(-322465102) + sequence.SequenceName.GetObjectName4());
		function.ReturnType = DataTypeReference.Create(sequence.Options?.GetDataType() ?? DataType.Int);
		OptionFlagsNode parameter = new OptionFlagsNode(TextRange.Empty);
		parameter.Target = SimpleName.Create(StringResolver.GetString(-322465120));
		parameter.Source = DataTypeReference.Create(sequence.Options?.GetDataType() ?? DataType.Int);
		function.Parameters.Add(parameter);
		StatementBlock3 body = new StatementBlock3(TextRange.Empty);
		// The order matters. The variables must be declared before the SELECT assigns them, and
		// the missing check must run before the range checks so that an empty result is filled
		// before it is compared.
		body.Statements.AddRange(new ReadOnlyArrayWrapper<Parser.TSQL.Base.Ast.Statement>(new Parser.TSQL.Base.Ast.Statement[7] { sequenceDeclarations, resultDeclaration, select, missingCheck, minCheck, maxCheck, returnStatement }));
		function.FunctionOptions = body;
		return function;
	}

	/// <summary>
	/// Builds a procedure that advances the emulated sequence by the argument and writes the new
	/// value back. It declares the state, seeds the table when the seed condition holds, declares
	/// and loads the counter, computes counter + increment * argument, checks the bounds, then
	/// updates the table column with the result. For example, with a counter of 100, an increment
	/// of 2 and an argument of 5, the new stored value is 110.
	/// </summary>
	internal static CreateProcedureStatement BuildSequenceProcedure<TSet>(CreateSequenceStatement2 sequence) where TSet : SetStatement
	{
		DeclareVariableStatement declarations = CreateSequenceDeclarations(sequence);
		BinaryExpression2 nextValue = BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464795)), OperatorType.Addition, DelegatingExpression.Wrap(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464824)), OperatorType.Multiplication, SimpleName.Create(StringResolver.GetString(-322465120)))));
		// The UPDATE targets the sequence table and sets the same column that
		// BuildSequenceInitQuery read, so the next call starts from the stored value.
		UpdateStatement2 update = new UpdateStatement2(TextRange.Empty);
		update.Filter = sequence.SequenceName;
		UpdateSetItemNode setItem = new UpdateSetItemNode(TextRange.Empty);
		setItem.SetUpdateSetItemType(UpdateSetItemType.Operator);
		setItem.Value = FullyQualifiedNameNode.CreateFromObject(StringResolver.GetString(-322465021));
		setItem.Expression = SimpleName.Create(StringResolver.GetString(-322465010));
		setItem.SetAssignmentOperatorType(AssignmentOperatorType.Assignment);
		update.Hints.Add(setItem);
		StatementBlock3 statements = StatementBlock3.FromStatements(new Parser.TSQL.Base.Ast.Statement[7] { declarations, BuildSequenceSeedQuery(sequence), CreateCounterDeclarations(sequence), BuildSequenceInitQuery(sequence), CreateAssignment<TSet>(nextValue, StringResolver.GetString(-322465010)), BuildSequenceBoundsCheck<TSet>(), update });
		CreateProcedureStatement procedure = new CreateProcedureStatement(TextRange.Empty)
		{
			ProcedureName = FullyQualifiedNameNode.CreateFromSchemaObject(sequence.SequenceName.GetSchemaName4(), StringResolver.GetString(-322547402) + sequence.SequenceName.GetObjectName4()),
			Statements = { statements }
		};
		OptionFlagsNode parameter = new OptionFlagsNode(TextRange.Empty);
		parameter.Target = SimpleName.Create(StringResolver.GetString(-322465120));
		parameter.Source = DataTypeReference.Create(sequence.Options?.GetDataType() ?? DataType.Int);
		procedure.ProcedureParameters.Add(parameter);
		return procedure;
	}

	/// <summary>
	/// Wraps the out-of-range handling in an IF that fires only when the result is greater than the
	/// MaxValue variable or less than the MinValue variable. With a cycle flag of 0 it emits the
	/// statement from CreateDelimited. Otherwise it recomputes the result by wrapping past
	/// whichever bound was crossed, using the counter-based next-value expression.
	/// </summary>
	private static IfElseStatement BuildSequenceBoundsCheck<TSet>() where TSet : SetStatement
	{
		BinaryExpression2 valid_check1 = BinaryExpression2.Create(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465010)), OperatorType.GreaterThan, SimpleName.Create(StringResolver.GetString(-322464805))), OperatorType.Or, DelegatingExpression.Wrap(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465010)), OperatorType.LessThan, SimpleName.Create(StringResolver.GetString(-322464854)))));
		IfElseStatement ifStatement = IfElseStatement.Create(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464775)), OperatorType.Equality, NumericLiteral.FromValue(0)), StatementBlock3.FromStatements(new Parser.TSQL.Base.Ast.Statement[1] { DelimitedStatement.CreateDelimited(StringResolver.GetString(-322465077), 5001, 1) }));
		// The wrap above the maximum is start + next - max, the same shape as in
		// BuildSequenceFunction but based on the counter instead of the stored result.
		SetStatement assignmentSetClause = CreateAssignment<TSet>(BinaryExpression2.Create(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464833)), OperatorType.Addition, DelegatingExpression.Wrap(BuildNextValueExpression(StringResolver.GetString(-322464795)))), OperatorType.Subtraction, SimpleName.Create(StringResolver.GetString(-322464805))), StringResolver.GetString(-322465010));
		IfElseStatement ifStatement2 = IfElseStatement.Create(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465010)), OperatorType.GreaterThan, SimpleName.Create(StringResolver.GetString(-322464805))), StatementBlock3.FromStatements(new Parser.TSQL.Base.Ast.Statement[1] { assignmentSetClause }));
		SetStatement assignmentSetClause2 = CreateAssignment<TSet>(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464833)), OperatorType.Subtraction, DelegatingExpression.Wrap(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464854)), OperatorType.Subtraction, DelegatingExpression.Wrap(BuildNextValueExpression(StringResolver.GetString(-322464795)))))), StringResolver.GetString(-322465010));
		IfElseStatement ifStatement3 = IfElseStatement.Create(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465010)), OperatorType.LessThan, SimpleName.Create(StringResolver.GetString(-322464854))), StatementBlock3.FromStatements(new Parser.TSQL.Base.Ast.Statement[1] { assignmentSetClause2 }));
		// Both wrap checks sit in the else branch and run in sequence, so a value fixed by the
		// first check is still tested against the minimum.
		ifStatement.ElseStatement = StatementBlock3.FromStatements(new Parser.TSQL.Base.Ast.Statement[2] { ifStatement2, ifStatement3 });
		return IfElseStatement.Create(valid_check1, StatementBlock3.FromStatements(new Parser.TSQL.Base.Ast.Statement[1] { ifStatement }));
	}

	/// <summary>
	/// Returns name + increment * (argument - 1), so an argument of 1 gives name itself. For
	/// example, with name = 7, an increment of 3 and an argument of 4, the result is 7 + 9 = 16.
	/// </summary>
	private static BinaryExpression2 BuildNextValueExpression(string name)
	{
		return BinaryExpression2.Create(SimpleName.Create(name), OperatorType.Addition, DelegatingExpression.Wrap(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322464824)), OperatorType.Multiplication, DelegatingExpression.Wrap(BinaryExpression2.Create(SimpleName.Create(StringResolver.GetString(-322465120)), OperatorType.Subtraction, NumericLiteral.FromValue(1))))));
	}
	#endregion
#region TVFDateTypeRectification

	internal static void RenameVariableReferences(AstNode declarationBlock, IEnumerable<OptionFlagsNode> variables)
	{
		// Phase 1: Build type lookup from DECLARE statements (O(n))
		Dictionary<string, DataTypeReference> types = new Dictionary<string, DataTypeReference>(StringComparer.OrdinalIgnoreCase);
		foreach (OptionFlagsNode decl in variables)
		{
			AddVariableType(decl.Target, decl.Source, ref types);
		}
		foreach (DeclaredTypeNode item in declarationBlock.GetAllChildrenRecursivelyOfType<DeclaredTypeNode>())
		{
			AddVariableType(item.Identifier, item.DataType, ref types);
		}
		// With no typed variables, no operand can be classified, so the tree walk is skipped.
		if (types.Count == 0)
		{
			return;
		}

		foreach (BinaryExpression2 sv in declarationBlock.GetAllChildrenRecursivelyOfType<BinaryExpression2>())
		{
			// Only Addition matters, because that is the operator that concatenates strings in
			// T-SQL and fails when one operand is numeric.
			if (sv.GetOperatorType() != OperatorType.Addition)
			{
				continue;
			}
			bool leftIsString = IsStringExpression(sv.Left, ref types);
			bool rightIsString = IsStringExpression(sv.Right, ref types);
			// At most one side is wrapped per expression, and the right side is checked first.
			// Nested additions are visited separately by the recursive enumeration, so each level
			// gets its own check.
			if (leftIsString && IsNumericVariable(sv.Right, ref types))
			{
				sv.Right = WrapWithVarcharCast(sv.Right);
			}
			else if (rightIsString && IsNumericVariable(sv.Left, ref types))
			{
				sv.Left = WrapWithVarcharCast(sv.Left);
			}
		}
	}

	/// <summary>
	/// Checks whether the DataType represents a string type (nvarchar, varchar, char, text).
	/// </summary>
	private static bool IsStringType(DataType t)
		=> t is DataType.Char or DataType.NChar or DataType.NText or DataType.NVarchar or DataType.Text or DataType.Varchar;
	/// <summary>
	/// Checks whether the DataType is a definitive numeric type.
	/// </summary>
	private static bool IsNumericType(DataType t)
		=> t is DataType.BigInt or DataType.Decimal or DataType.Float or DataType.Int
			or DataType.Money or DataType.Numeric or DataType.Real or DataType.SmallInt
			or DataType.SmallMoney or DataType.TinyInt;

	/// <summary>
	/// Prefixes every unqualified, non-@ identifier in the block whose text matches a parameter or
	/// declared variable name (compared without its leading @, ignoring case). The prefix is a
	/// resolved string. It reaches parameter and DECLARE names, one-part object references, local
	/// SET targets and SELECT-assignment targets, and changes those nodes in place. Names written
	/// with @ are never changed, so real variable references keep their spelling.
	/// </summary>
	internal static void PrefixConflictingNames(AstNode declarationBlock, IEnumerable<OptionFlagsNode> variables)
	{
		HashSet<string> names = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
		string text;
		// The parameters are enumerated twice, so a lazy sequence is materialized once to avoid
		// running it again.
		IReadOnlyList<OptionFlagsNode> readOnlyList = (variables as IReadOnlyList<OptionFlagsNode>) ?? variables.ToList();
		foreach (OptionFlagsNode item in readOnlyList)
		{
			text = item.Target?.Name;
			if (text != null && text.Length > 0)
			{
				names.Add(StripAtSign(text));
			}
		}

		IReadOnlyList<DeclaredTypeNode> declaredNodes = declarationBlock.GetAllChildrenRecursivelyOfType<DeclaredTypeNode>();
		foreach (DeclaredTypeNode item2 in declaredNodes)
		{
			text = item2.Identifier?.Name;
			if (text != null && text.Length > 0)
			{
				names.Add(StripAtSign(text));
			}
		}

		// If nothing was declared there is nothing to collide with, so the tree walk is skipped.
		if (names.Count == 0)
		{
			return;
		}

		foreach (OptionFlagsNode item3 in readOnlyList)
		{
			PrefixIfUsed(item3.Target, names);
		}

		foreach (DeclaredTypeNode item4 in declaredNodes)
		{
			PrefixIfUsed(item4.Identifier, names);
		}

		foreach (FullyQualifiedNameNode nameNode in declarationBlock.GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>())
		{
			// Only one-part names are checked. A name with a server, database or schema part is a
			// real object reference and is left alone.
			if (nameNode != null && nameNode.ServerIdentifier == null && nameNode.DatabaseIdentifier == null && nameNode.SchemaIdentifier == null)
			{
				PrefixIfUsed(nameNode.ObjectIdentifier, names);
			}
		}

		foreach (SetStatement setNode in declarationBlock.GetAllChildrenRecursivelyOfType<SetStatement>())
		{
			if (setNode.GetSetKind() == SetType.LocalVarOperation)
			{
				PrefixIfUsed(setNode.LanguageLiteral, names);
			}
		}

		foreach (AssignmentNode2 selectCol in declarationBlock.GetAllChildrenRecursivelyOfType<AssignmentNode2>())
		{
			if (selectCol.GetColumnKind() == ColumnExpressionType.VarOperation)
			{
				PrefixIfUsed(selectCol.Name, names);
			}
		}
	}
	#endregion

	#region Removal
	/// <summary>
	/// Splices the edits into the statement's text and returns the result. Edits are sorted by
	/// descending start and then descending end, so each splice happens to the right of the ones
	/// still pending and their offsets stay valid. For example, with a statement at 100, edits at
	/// 120 and 105 are applied in that order, at relative positions 20 and 5. Every edit range must
	/// lie inside the statement's range, and overlapping edits give undefined text. The array is
	/// sorted in place, so the caller's order changes.
	/// </summary>
	internal string ApplyTextEdits(Parser.TSQL.Base.Ast.Statement lineStatement, (string Replacement, TextRange range)[] edits)
	{
		Array.Sort(edits, ((string Replacement, TextRange range) x, (string Replacement, TextRange range) y) =>
		{
			int order = Util.Helper.SortSign(y.range.Offset, x.range.Offset);
			return (order != 0) ? order : Util.Helper.SortSign(y.range.EndOffset, x.range.EndOffset);
		});

		string result = Lex.GetText(lineStatement.TextRange);
		(string, TextRange)[] array = edits;
		foreach ((string Replacement, TextRange range) valueTuple in array)
		{
			string Replacement = valueTuple.Replacement;
			TextRange range = valueTuple.range;
			// The offset is made relative to the statement start because result holds only the
			// statement's text, not the whole script.
			long num = range.Offset - lineStatement.TextRange.Offset;
			result = result.Remove((int)num, range.Length);
			result = result.Insert((int)num, Replacement);
		}

		return result;
	}

	/// <summary>
	/// Returns an edit that replaces the range with its own text, after the StripPattern cleanup,
	/// between two resolved delimiters.
	/// </summary>
	internal (string, TextRange) CreateCommentEdit(TextRange range)
	{
		string s = StripPattern(Lex.GetText(range));
		return (StringResolver.GetString(-322465259) + s + StringResolver.GetString(-322465220), range);
	}

	/// <summary>
	/// Like CreateCommentEdit, but puts the replacement first and then a resolved separator before
	/// the stripped original, so the old text stays in the output after the new text.
	/// </summary>
	internal (string, TextRange) CreateReplaceEdit(TextRange range, string replacement)
	{
		string str = StripPattern(Lex.GetText(range));
		return (replacement + StringResolver.GetString(-322465230) + str + StringResolver.GetString(-322465220), range);
	}

	private static string StripPattern(string text)
	{
		// The 30-second timeout bounds the regex run. When it expires, Regex.Replace throws
		// RegexMatchTimeoutException instead of returning.
		return Regex.Replace(text, StringResolver.GetString(-322465190), string.Empty, RegexOptions.None, TimeSpan.FromSeconds(30.0));
	}

	internal string NormalizeSqlText(string text)
	{
		// Runs two regex replacements in sequence. The second sees the output of the first, so
		// swapping them can change the result.
		string result = Regex.Replace(Regex.Replace(text, StringResolver.GetString(-322465206), StringResolver.GetString(-322465174), RegexOptions.None, TimeSpan.FromSeconds(30.0)), StringResolver.GetString(-322465183), StringResolver.GetString(-322464330), RegexOptions.None, TimeSpan.FromSeconds(30.0));
		return result;
	}

	/// <summary>
	/// Creates a fresh binder of the same concrete type (SQL Server or Synapse) that shares the
	/// given binder's context, then enters a child context on it. Any other binder type gives null,
	/// and the child context is not entered.
	/// </summary>
	internal static IBinder ResolveSpecificBinder(IBinder binder, Scope parentScope)
	{
		IBinder binder2 = ((!(binder is SqlServerBinder sqlServerBinder)) ? ((!(binder is SynapseBinder synapseBinder)) ? ((IBinder)null) : new SynapseBinder((SynapseContextManager)synapseBinder?.Context)) : new SqlServerBinder((SqlServerContextManager)sqlServerBinder?.Context));
		IBinder result = binder2;
		IBinder iBinder = binder2;
		if (iBinder != null)
		{
			iBinder.EnterChildContext();
			return result;
		}

		return result;
	}
	#endregion
#region Rename
	/// <summary>
	/// Adds replace edits that re-case and requalify names in the given nodes and appends them to
	/// edits. The first loop handles aliases and column qualifiers: a qualified name is rebuilt
	/// from its resolved parent, and an unqualified one that is not all lowercase is lowercased.
	/// The second loop rebuilds object references from their resolved end reference. Because the
	/// first loop's edits are already in the list, the second loop skips any name inside them.
	/// </summary>
	internal void QualifyUnresolvedNames(AstNode[] nodes, List<(string Replacement, TextRange range)> edits)
	{
		foreach (SimpleName item in GetRenameCandidates(nodes))
		{
			// Names that start with the resolved prefix, and names already covered by an edit, are
			// never rewritten.
			if (item == null || item.Name.StartsWith(StringResolver.GetString(-322521094)) || IsEditedNode(edits, item))
			{
				continue;
			}
			FullyQualifiedNameNode r;
			if ((r = item.ParentNode as FullyQualifiedNameNode) != null && r.SchemaIdentifier != null)
			{
				string parentObject1 = r.Info?.Parent?.EndReference?.Name.Parent;
				string objectName = r.Info?.Parent?.EndReference?.Name.Name;
				FullyQualifiedName fullyQualifiedName = new FullyQualifiedName(parentObject1, objectName, r.Info?.Name?.Name);
				// If the written name already equals the name rebuilt from the resolved parent and
				// that parent is a table, the reference is already correct and is skipped.
				if (r.FullName2.AsString.Equals(fullyQualifiedName.AsString))
				{
					ContextType? type = r.Info?.Parent?.EndReference?.Type;
					if (type.HasValue && type.GetValueOrDefault() == ContextType.Table)
					{
						continue;
					}
				}
				ContextType? type2 = r.Info?.Parent?.Type;
				// This treats the qualifier as an alias when the resolved parent is not a table
				// source (or its name starts with the resolved prefix) and the written object name
				// matches the resolved one. An alias that is already lowercase needs no edit.
				bool isAlias = (!type2.HasValue || type2.GetValueOrDefault() != ContextType.TableSource || objectName.StartsWith(StringResolver.GetString(-322441981))) && r.Info != null && r.ObjectIdentifier.Name.Equals(r.Info.Name.Name);
				if (IsAllLowercase(item.Name) && isAlias)
				{
					continue;
				}
				SimpleName identifier = null;
				SimpleName identifier2 = CreateNameLike(r.SchemaIdentifier.Name.ToLowerInvariant(), r.SchemaIdentifier);
				ContextType? type3 = r.Info?.Parent?.Type;
				// For a table-source parent whose name lacks the prefix, the parent's schema and
				// name become the database and schema parts in place of the lowercased qualifier.
				if (type3.HasValue && type3.GetValueOrDefault() == ContextType.TableSource && !objectName.StartsWith(StringResolver.GetString(-322441981)))
				{
					identifier = CreateNameLike(parentObject1, r.DatabaseIdentifier);
					identifier2 = CreateNameLike(objectName, r.SchemaIdentifier);
				}
				FullyQualifiedNameNode codeObject = new FullyQualifiedNameNode(TextRange.Empty)
				{
					DatabaseIdentifier = identifier,
					SchemaIdentifier = identifier2,
					ObjectIdentifier = ((r.Info.ResolvedAs == ResolvedKind.AllColumnsStar || !(r.ObjectIdentifier is BracketedIdentifier2)) ? SimpleName.Create(r.Info.Name.Name) : new BracketedIdentifier2(r.Info.Name.Name, TextRange.Empty))
				};
				StringOutput stringOutput = new StringOutput();
				stringOutput.PrintNode(codeObject);
				TextRange range = r.TextRange;
				// The end of the replaced range is pulled back by GetPrefixLength, so text near
				// the end of the reference stays outside the edit.
				range.EndOffset = r.TextRange.EndOffset - GetPrefixLength(r);
				edits.Add(CreateReplaceEdit(range, stringOutput.ToString()));
			}
			else if (!IsAllLowercase(item.Name))
			{
				SimpleName codeObject2 = CreateNameLike(item.Name.ToLowerInvariant(), item);
				StringOutput stringOutput2 = new StringOutput();
				stringOutput2.PrintNode(codeObject2);
				edits.Add(CreateReplaceEdit(item.TextRange, stringOutput2.ToString()));
			}
		}

		foreach (FullyQualifiedNameNode item2 in GetQualifiedReferences(nodes))
		{
			// Object names that start with the second resolved prefix are left unchanged.
			if (!item2.GetObjectName4().StartsWith(StringResolver.GetString(-322464340)) && !IsEditedNode(edits, item2))
			{
				ContextInfo endReference = item2.Info?.EndReference;
				if (endReference != null)
				{
					SimpleName ast2 = CreateNameLike(endReference.Name.Parent2, item2.DatabaseIdentifier);
					SimpleName ast3 = CreateNameLike(endReference.Name.Parent, item2.SchemaIdentifier);
					SimpleName ast4 = CreateNameLike(endReference.Name.Name, item2.ObjectIdentifier);
					FullyQualifiedNameNode codeObject3 = new FullyQualifiedNameNode(TextRange.Empty)
					{
						SchemaIdentifier = ast3,
						ObjectIdentifier = ast4
					};
					// Table, procedure, view and the other named-object kinds are rewritten as
					// schema.object with the database part dropped. Any other kind keeps the
					// resolved database part.
					if (!NamedObjectContextTypes.Contains(item2.Info.EndReference.Type))
					{
						codeObject3.DatabaseIdentifier = ast2;
					}
					StringOutput stringOutput3 = new StringOutput();
					stringOutput3.PrintNode(codeObject3);
					TextRange range2 = item2.TextRange;
					range2.EndOffset = item2.TextRange.EndOffset - GetPrefixLength(item2);
					edits.Add(CreateReplaceEdit(range2, stringOutput3.ToString()));
				}
			}
		}
	}

	/// <summary>
	/// Returns the distance from the start of the token before the expression's Inner name to the
	/// end of that name, or 0 when there is no Inner name or it is the first token. For example,
	/// with the previous token at 40 and the name ending at 52, the result is 12.
	/// </summary>
	private int GetPrefixLength(SqlExpression expression)
	{
		SimpleName inner = expression?.Inner;
		if (inner == null)
		{
			return 0;
		}
		int num = Lex.GetTokenIndex(inner.TextRange.Offset);
		if (num <= 0)
		{
			return 0;
		}
		Token token = Lex.Tokens[num - 1];
		return inner.TextRange.EndOffset - token.TextRange.Offset;
	}

	/// <summary>
	/// Copies only the bracketing style of template onto the new name. It returns null when the
	/// name is empty or there is no template, which leaves that part out of the printed name.
	/// </summary>
	private static SimpleName CreateNameLike(string name, SimpleName template)
	{
		if (string.IsNullOrEmpty(name) || template == null)
		{
			return null;
		}
		if (template is BracketedIdentifier2)
		{
			return new BracketedIdentifier2(name, TextRange.Empty);
		}
		return SimpleName.Create(name);
	}

	/// <summary>
	/// Collects the identifiers that may need re-casing: the qualifier (or the name itself when
	/// unqualified) of references to aliases or columns, explicit aliases on named object
	/// references, and the Part7 of derived tables. Union removes repeated entries across the three
	/// sources.
	/// </summary>
	private static IEnumerable<SimpleName> GetRenameCandidates(AstNode[] astArray)
	{
		return Enumerable.Union(Enumerable.Union(Enumerable.Select(Enumerable.Where(Enumerable.OfType<FullyQualifiedNameNode>(astArray), delegate(FullyQualifiedNameNode e)
		{
			if (e == null)
			{
				return false;
			}
			// An unqualified name is a candidate only if it points directly at a dataset alias. A
			// qualified one is a candidate if its end reference is a table column, an alias or a
			// dataset column.
			if (e.SchemaIdentifier == null)
			{
				return e.Info?.ReferenceTo?.Type == ContextType.DatasetAlias;
			}
			ContextType? type = e.Info?.EndReference?.Type;
			return type == ContextType.TableColumn || type == ContextType.DatasetAlias || type == ContextType.DataSetColumn;
		}), (FullyQualifiedNameNode x) => x.SchemaIdentifier ?? x.ObjectIdentifier), Enumerable.Select(Enumerable.Where(Enumerable.OfType<NamedObjectReference>(astArray), (NamedObjectReference t) => t.Alias != null), (NamedObjectReference t) => t.Alias)), Enumerable.Select(Enumerable.Where(Enumerable.OfType<DerivedTableNode>(astArray), (DerivedTableNode t) => t.Part7 != null), (DerivedTableNode t) => t.Part7));
	}

	/// <summary>
	/// Picks references whose resolved name equals the effective name but is written differently
	/// (the two compare equal yet their AsString text differs). It also picks database-qualified
	/// references to named objects. All other references are skipped.
	/// </summary>
	private static IEnumerable<FullyQualifiedNameNode> GetQualifiedReferences(AstNode[] nodes)
	{
		return Enumerable.Where(Enumerable.OfType<FullyQualifiedNameNode>(nodes), delegate(FullyQualifiedNameNode e)
		{
			ContextInfo endReference = e.Info?.EndReference;
			if (endReference == null || !endReference.Name.Equals(GetEffectiveName(e)) || endReference.Name.AsString.Equals(GetEffectiveName(e).AsString))
			{
				if (e != null && e.DatabaseIdentifier != null)
				{
					ContextInfo info = e.Info;
					if (info != null && info.EndReference != null)
					{
						return NamedObjectContextTypes.Contains(e.Info.EndReference.Type);
					}
				}
				return false;
			}
			return true;
		});
	}

	/// <summary>
	/// True when no character is an uppercase letter. Digits, underscores and the empty string all
	/// pass, so "abc_1" is true and "Abc" is false.
	/// </summary>
	private static bool IsAllLowercase(string text)
	{
		return text.All((char c) => char.IsLower(c) || !char.IsLetter(c));
	}

	/// <summary>
	/// Returns the name to compare against the resolved reference. For a named object, or a
	/// declared object, written without a schema, it supplies a resolved default schema. Otherwise
	/// it returns the name as written.
	/// </summary>
	internal static FullyQualifiedName GetEffectiveName(FullyQualifiedNameNode q)
	{
		ContextInfo info = q.Info;
		bool flag;
		if (info == null)
		{
			flag = false;
		}
		else
		{
			ContextInfo endReference = info.EndReference;
			if (endReference == null)
			{
				flag = false;
			}
			else
			{
				// Reading Type has no effect here. The flag records only that both Info and
				// EndReference are present.
				_ = endReference.Type;
				flag = true;
			}
		}
		if (!flag || (!NamedObjectContextTypes.Contains(q.Info.EndReference.Type) && !(q.Info?.EndReference.Construct is IObjectDeclaration)))
		{
			return q.FullName2;
		}
		if (!string.IsNullOrEmpty(q.GetSchemaName4()))
		{
			return q.FullName2;
		}
		return new FullyQualifiedName(StringResolver.GetString(-322566374), q.ObjectIdentifier.Name);
	}
	#endregion
#region Checker
	/// <summary>
	/// True when some edit's range fully contains the node's range, both ends included. A partial
	/// overlap does not count, so a node that straddles an edit boundary is reported as not edited.
	/// </summary>
	internal bool IsEditedNode(List<(string Replacement, TextRange range)> occurrences, AstNode occurrence)
	{
		return occurrences.Any(((string Replacement, TextRange range) a) => a.range.Offset <= occurrence.TextRange.Offset && a.range.Length + a.range.Offset >= occurrence.TextRange.Length + occurrence.TextRange.Offset);
	}

	/// <summary>
	/// The same containment test as IsEditedNode, applied to a bare range.
	/// </summary>
	internal bool IsEditedRange(List<(string Replacement, TextRange range)> occurrences, TextRange occurrence)
	{
		return occurrences.Any(((string Replacement, TextRange range) a) => a.range.Offset <= occurrence.Offset && a.range.Length + a.range.Offset >= occurrence.Length + occurrence.Offset);
	}

	/// <summary>
	/// The same containment test against the recorded ranges of non-distributed temp tables. The
	/// names in the set are ignored.
	/// </summary>
	internal bool IsNonDistributedTempRange(HashSet<(FullyQualifiedName FQN, TextRange TextRange)> coll, TextRange occurrence)
	{
		return coll.Any(((FullyQualifiedName FQN, TextRange TextRange) x) => x.TextRange.Offset <= occurrence.Offset && x.TextRange.Length + x.TextRange.Offset >= occurrence.Length + occurrence.Offset);
	}
	#endregion
#region TableHelpers

	/// <summary>
	/// Appends each target whose range overlaps no edit already in the list, including targets
	/// accepted earlier in the same call, so the first edit at a position wins. Two zero-length
	/// insertions at the same offset do not overlap and are both kept.
	/// </summary>
	internal void AddDistinctEdits(List<(string Replacement, TextRange range)> existing, IEnumerable<(string Replacement, TextRange range)> targets)
	{
		using IEnumerator<(string, TextRange)> enumerator = targets.GetEnumerator();
		while (enumerator.MoveNext())
		{
			(string Replacement, TextRange range) target = enumerator.Current;
			if (!existing.Any(((string Replacement, TextRange range) old) => RangesOverlap(old.range, target.range)))
			{
				existing.Add(target);
			}
		}
	}

	/// <summary>
	/// Tests half-open intervals. [10,15) and [15,20) do not touch, while a zero-length range at 5
	/// does overlap [0,10).
	/// </summary>
	private bool RangesOverlap(TextRange a, TextRange aa)
	{
		return a.Offset < aa.Offset + aa.Length && aa.Offset < a.Offset + a.Length;
	}

	/// <summary>
	/// Returns (name, default expression, column index) for each item that has both a named default
	/// and a Default constraint expression. Each extra pair is added with the index of the first
	/// item whose default name matches its full name, and is dropped when none matches. An extra
	/// pair for a column that already has an inline default appears twice.
	/// </summary>
	internal static (SimpleName names, SqlExpression manager, int index)[] CollectColumnDefaults<T>(OwnedList<T> items, (SimpleName, SqlExpression)[] extra) where T : TableItem
	{
		List<(SimpleName, SqlExpression, int)> list = Enumerable.ToList(Enumerable.Where(Enumerable.Select((IEnumerable<T>)items, delegate(T item, int index)
		{
			SimpleName name = item.DefaultValue?.Name;
			SqlExpression defaultValue = item?.DefaultValue?.Options?.FirstOrDefault((ColumnConstraintNode c) => c.GetConstraintType() == ColumnConstraintType.Default)?.Reference?.Option;
			return (name, defaultValue, index);
		}),
			(
				(
					SimpleName names,
					SqlExpression manager,
					int index
				) y) => y.names != null && y.manager != null)
		);
		(SimpleName, SqlExpression)[] entries = extra;
		for (int j = 0; j < entries.Length; j++)
		{
			(SimpleName, SqlExpression) locals = entries[j];
			int num = ((IEnumerable<T>)items).Select((T a, int b) => (Item: a, Index: b)).Where(a => a.Item.DefaultValue != null && a.Item.DefaultValue.Name.FullName2.Equals(locals.Item1.FullName2)).Select(a => a.Index).DefaultIfEmpty(-1).First();
			if (num != -1)
			{
				list.Add((locals.Item1, locals.Item2, num));
			}
		}

		return list.ToArray();
	}

	/// <summary>
	/// Finds the first column definition that has identity bounds and returns its name, its
	/// position and its seed and increment. Both default to 1 when the bounds are not literals. It
	/// returns null when no column qualifies.
	/// </summary>
	internal static BoundedRange GetIdentitySpec<T>(OwnedList<T> items) where T : TableItem
	{
		Pair4<T, int> match = Enumerable.FirstOrDefault(Enumerable.Select((IEnumerable<T>)items, (T n, int i) => new Pair4<T, int>(n, i)), (Pair4<T, int> t) => t.First() is T item && item.GetItemType() == TableItemType.ColumnDefinition && item.DefaultValue?.Extra != null);
		long id = 1L;
		long offset = 1L;
		T column = (match == null) ? default(T) : match.First();
		FramePair frame = column?.DefaultValue?.Extra;
		if (frame != null)
		{
			IsNonDefaultIdentity(frame, out id, out offset);
		}
		if (column == null)
		{
			return null;
		}
		return new BoundedRange(column.DefaultValue.Name, match.Second(), id, offset);
	}

	/// <summary>
	/// Reads seed and increment from plain or negated numeric literals. Any other expression leaves
	/// the default of 1. It returns true unless both are 1. For example, IDENTITY(100, -5) gives id
	/// 100 and offset -5 and returns true, while (1, 1) returns false.
	/// </summary>
	internal static bool IsNonDefaultIdentity(FramePair n, out long id, out long offset)
	{
		id = 1L;
		offset = 1L;
		SqlExpression bound = n.LowerBound;
		if (bound is NumericLiteral lower)
		{
			id = lower.AsInt64();
		}
		else if (bound is UnaryExpression3 negativeLower && negativeLower.GetOperatorType() == UnaryOperatorType.Negative && negativeLower.Operand is NumericLiteral lowerValue)
		{
			id = -lowerValue.AsInt64();
		}
		bound = n.UpperBound;
		if (bound is NumericLiteral upper)
		{
			offset = upper.AsInt64();
		}
		else if (bound is UnaryExpression3 negativeUpper && negativeUpper.GetOperatorType() == UnaryOperatorType.Negative && negativeUpper.Operand is NumericLiteral upperValue)
		{
			offset = -upperValue.AsInt64();
		}
		return id != 1 || offset != 1;
	}
	#endregion
#region TVFUpdateDeleteHelpers
	/// <summary>
	/// Comments out a trailing clause. It starts at the first case-insensitive match of a resolved
	/// keyword in the statement text and ends one character past the first match of a second
	/// resolved string after the last block. For example, with the keyword 40 characters into a
	/// statement at 1000, the last block ending at 1200 and the second match 3 characters later,
	/// the range is [1040, 1204). It returns no edit when either match or the block is missing.
	/// </summary>
	internal (string, TextRange)[] GetOptionalClauseEdit(StatementAndBlockNode a)
	{
		int num = Lex.GetText(a.TextRange).IndexOf(StringResolver.GetString(-322464347), StringComparison.OrdinalIgnoreCase);
		if (num == -1)
		{
			return Array.Empty<(string, TextRange)>();
		}
		SetOptionsStatement ast = Enumerable.LastOrDefault(a.Blocks);
		if (ast == null)
		{
			return Array.Empty<(string, TextRange)>();
		}
		string text = Lex.GetText(new TextRange(ast.EndOffset, a.EndOffset));
		string text2 = StringResolver.GetString(-322502800);
		int num2 = text.IndexOf(text2, StringComparison.OrdinalIgnoreCase);
		if (num2 == -1)
		{
			return Array.Empty<(string, TextRange)>();
		}
		return new(string, TextRange)[1] { CreateCommentEdit(new TextRange(a.TextRange.Offset + num, ast.EndOffset + num2 + 1)) };
	}

	/// <summary>
	/// True only for an ExecuteAsStatement whose target name matches a resolved name.
	/// </summary>
	internal bool IsTempTableDeclaration(AstNode pattern_0)
	{
		if (!(pattern_0 is ExecuteAsStatement codeObject))
		{
			return false;
		}
		if (codeObject.Options != null)
		{
			return codeObject.Options.FullName2.NameIs(StringResolver.GetString(-322464298));
		}
		return false;
	}

	/// <summary>
	/// Returns the value of the last SET that starts before offset, wrapped in parentheses. For
	/// example, with SETs at 10, 50 and 90 and an offset of 60, the SET at 50 is used. It returns
	/// null when no SET comes earlier, or when that value is a numeric literal with a particular
	/// resolved text.
	/// </summary>
	internal SqlExpression GetPrecedingDefault(SetStatement[] setClauses, int offset)
	{
		int offsetCapture = offset;
		SetStatement possibleResult = Enumerable.FirstOrDefault(Enumerable.OrderByDescending(setClauses, (SetStatement a) => a.StartOffset), (SetStatement x) => x.StartOffset < offsetCapture);
		if (possibleResult == null || (possibleResult.FormatOnlyOption is NumericLiteral e && e.GetName() == StringResolver.GetString(-322505773)))
		{
			return null;
		}
		return WrapInParentheses(possibleResult.FormatOnlyOption);
	}

	/// <summary>
	/// Adds only one layer, and returns an expression that is already parenthesized unchanged, so
	/// calling it twice does not double the parentheses.
	/// </summary>
	internal SqlExpression WrapInParentheses(SqlExpression e)
	{
		if (!(e is DelegatingExpression))
		{
			DelegatingExpression ast = new DelegatingExpression(TextRange.Empty);
			ast.Inner6 = e;
			return ast;
		}
		return e;
	}

	/// <summary>
	/// Returns a zero-length insertion edit that puts the scripted statements b, each set on its
	/// own lines, at the start of a. When atFirstStatement is true the insertion point is the first
	/// statement inside a's body. It returns no edit when that body yields no range.
	/// </summary>
	internal (string, TextRange)[] BuildStatementEdit(Parser.TSQL.Base.Ast.Statement a, Parser.TSQL.Base.Ast.Statement[] b, bool atFirstStatement, bool option)
	{
		TextRange? textRange = ((!atFirstStatement) ? new TextRange?(a.TextRange) : GetStatementStartRange(a, option));
		if (!textRange.HasValue)
		{
			return Array.Empty<(string, TextRange)>();
		}
		TextRange valueOrDefault = textRange.GetValueOrDefault();
		StringOutput io = new StringOutput();
		StringBuilder stringBuilder = new StringBuilder();
		stringBuilder.AppendLine();
		string str = io.Script(b).TrimEnd();
		stringBuilder.AppendLine(str);
		TextRange item = new TextRange(valueOrDefault.Offset, valueOrDefault.Offset);
		return new(string, TextRange)[1] { (stringBuilder.ToString(), item) };
	}

	/// <summary>
	/// Finds where new statements should go inside a: the first inner statement of a procedure,
	/// function or block. It falls back to the whole statement's range when the block is empty or a
	/// is not a container.
	/// </summary>
	internal static TextRange? GetStatementStartRange(Parser.TSQL.Base.Ast.Statement a, bool b)
	{
		if (a is CreateProcedureStatement procedure)
		{
			return GetFirstStatementRange(procedure.Statements);
		}
		if (a is CreateFunctionStatement function)
		{
			return GetFirstStatementRange(function.FunctionOptions.Statements);
		}
		if (a is StatementBlock3 l1)
		{
			return (l1.Statements != null && l1.Statements.Count > 0) ? l1.Statements[0].TextRange : a.TextRange;
		}
		if (a is StatementAndBlockNode l2)
		{
			return (l2.Statements != null && l2.Statements.Count > 0) ? l2.Statements[0].TextRange : a.TextRange;
		}
		if (a is BlockStatement l3 && l3.Body != null && l3.Body.Count > 0)
		{
			return l3.Body[0].TextRange;
		}
		return a.TextRange;
	}

	/// <summary>
	/// When the list holds exactly one block, this looks one level inside it for the first
	/// statement. Otherwise it returns the first statement's range, or null for an empty list.
	/// </summary>
	internal static TextRange? GetFirstStatementRange(OwnedList<Parser.TSQL.Base.Ast.Statement> stmts)
	{
		if (stmts != null && stmts.Count == 1)
		{
			Parser.TSQL.Base.Ast.Statement obj = stmts[0];
			if (obj is StatementBlock3 l1)
			{
				if (l1.Statements != null && l1.Statements.Count > 0)
				{
					return l1.Statements[0].TextRange;
				}
			}
			else if (obj is BlockStatement l2)
			{
				if (l2.Body != null && l2.Body.Count > 0)
				{
					return l2.Body[0].TextRange;
				}
			}
			else if (obj is StatementAndBlockNode l3 && l3.Statements != null && l3.Statements.Count > 0)
			{
				return l3.Statements[0].TextRange;
			}
		}
		return stmts.FirstOrDefault()?.TextRange;
	}

	/// <summary>
	/// Turns each inline PRIMARY KEY or UNIQUE option on the column into its own ALTER TABLE ADD
	/// CONSTRAINT on that column alone. All other option kinds are ignored. Names are a resolved
	/// prefix followed by the schema and a separator (when the table has a schema) and the table
	/// name. Unique names also append the separator and the column name, so two unique columns on
	/// one table get different names.
	/// </summary>
	internal AlterTableStatement3[] BuildColumnConstraints(ColumnDefinitionNode2 a, FullyQualifiedNameNode table)
	{
		List<AlterTableStatement3> list = new List<AlterTableStatement3>();
		string text = (Util.Extensions.StringExtensions.IsNullOrEmpty(table.GetSchemaName4()) ? string.Empty : (table.GetSchemaName4() + StringResolver.GetString(-322509621)));
		foreach (ColumnConstraintNode item in a.Options)
		{
			switch (item.GetConstraintType())
			{
			case ColumnConstraintType.PrimaryKey:
				list.Add(AlterTableStatement3.Create(table, new ConstraintNode2[1] { ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(AlterTableConstraintType.PrimaryKey, SimpleName.Create(StringResolver.GetString(-322464318) + text + table.GetObjectName4()), null, true), new SingleItemList<ConstraintEntry>(ConstraintEntry.Create(FullyQualifiedNameNode.CreateFromObject(a.Name.Name), false)), Array.Empty<SimpleName>(), Array.Empty<SimpleName>()) }, AlterTableType.Constraint));
				break;
			case ColumnConstraintType.UniqueKey:
				list.Add(AlterTableStatement3.Create(table, new ConstraintNode2[1] { ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(AlterTableConstraintType.Unique, SimpleName.Create(StringResolver.GetString(-322464264) + text + table.GetObjectName4() + StringResolver.GetString(-322509621) + a.Name.Name), null, true), new SingleItemList<ConstraintEntry>(ConstraintEntry.Create(FullyQualifiedNameNode.CreateFromObject(a.Name.Name), false)), Array.Empty<SimpleName>(), Array.Empty<SimpleName>()) }, AlterTableType.Constraint));
				break;
			}
		}

		return list.ToArray();
	}

	/// <summary>
	/// Turns a table-level constraint into one ALTER TABLE statement, keeping its written name when
	/// one exists. A foreign key also carries its local and referenced columns, but only when the
	/// node is an OptionedNode. Any other constraint type gives no statements.
	/// </summary>
	internal AlterTableStatement3[] BuildTableConstraints(TableConstraintNode a, FullyQualifiedNameNode table)
	{
		return a.GetConstraintType() switch
		{
			TableConstraintType.ForeignKey => (a is not OptionedNode foreignKeyTableConstraint) ? Array.Empty<AlterTableStatement3>() : new AlterTableStatement3[1] { AlterTableStatement3.Create(table, new ConstraintNode2[1] { ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(AlterTableConstraintType.ForeignKey, foreignKeyTableConstraint.Expression?.ObjectIdentifier, foreignKeyTableConstraint.SecondOption.ReferencedTable, true), Array.Empty<ConstraintEntry>(), foreignKeyTableConstraint.SecondOption.Columns, foreignKeyTableConstraint.SecondOption.ReferencedColumns) }, AlterTableType.Constraint) },
			TableConstraintType.PrimaryKey => new AlterTableStatement3[1] { AlterTableStatement3.Create(table, new ConstraintNode2[1] { ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(AlterTableConstraintType.PrimaryKey, a.Expression?.ObjectIdentifier, null, true), a.Columns, Array.Empty<SimpleName>(), Array.Empty<SimpleName>()) }, AlterTableType.Constraint) },
			TableConstraintType.UniqueKey => new AlterTableStatement3[1] { AlterTableStatement3.Create(table, new ConstraintNode2[1] { ConstraintNode2.CreateConstraint(AlterTableConstraint.CreateForeignKey(AlterTableConstraintType.Unique, a.Expression?.ObjectIdentifier, null, true), a.Columns, Array.Empty<SimpleName>(), Array.Empty<SimpleName>()) }, AlterTableType.Constraint) },
			_ => Array.Empty<AlterTableStatement3>(),
		};
	}
	#endregion
#region DDLRemoval

	/// <summary>
	/// Finds references that include a database part and equal a fixed three-part name, and
	/// replaces each with its schema.object form. References already inside an edit are skipped, so
	/// they are not rewritten twice.
	/// </summary>
	internal (string, TextRange)[] BuildTableNameEdits(Parser.TSQL.Base.Ast.Statement ddl, List<(string Replacement, TextRange range)> occurrences)
	{
		FullyQualifiedName tempTableName = new FullyQualifiedName(StringResolver.GetString(-322464274), StringResolver.GetString(-322566374), StringResolver.GetString(-322464285));
		List<(string Replacement, TextRange range)> list = new List<(string Replacement, TextRange range)>();
		FullyQualifiedNameNode[] array = Enumerable.ToArray(Enumerable.Where(ddl.GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>(), (FullyQualifiedNameNode a) => a.HasDatabase() && a.FullName2.Equals(tempTableName)));
		foreach (FullyQualifiedNameNode item in array)
		{
			if (!IsEditedNode(occurrences, item))
			{
				StringOutput stringOutput = new StringOutput();
				stringOutput.PrintNode(FullyQualifiedNameNode.CreateFromSchemaObject(item.GetSchemaName4(), item.GetObjectName4()));
				list.Add((stringOutput.ToString(), item.TextRange));
			}
		}

		return list.ToArray();
	}
	#endregion
#region IdentityHelpers
	/// <summary>
	/// Keeps only schema-less calls with a resolved name whose single argument is a string literal
	/// containing a resolved marker. Distinct then removes repeated nodes.
	/// </summary>
	internal static QueryOptionsNode[] DistinctColumns(QueryOptionsNode[] infos)
	{
		return Enumerable.ToArray(Enumerable.Distinct(Enumerable.Where((IEnumerable<QueryOptionsNode>)infos, delegate(QueryOptionsNode a)
		{
			if (!a.Name.HasSchema() && a.Name.GetObjectName4().Equals(StringResolver.GetString(-322444198), StringComparison.OrdinalIgnoreCase) && a != null)
			{
				OwnedList<WrappedNode6> options = a.Options;
				if (options != null && options.Count == 1 && options[0]?.Operand is QuotedStringLiteral obj)
				{
					return obj.GetName().Contains(StringResolver.GetString(-322464884), StringComparison.OrdinalIgnoreCase);
				}
			}
			return false;
		})));
	}

	/// <summary>
	/// Rewrites the literal argument of such a call: it removes every occurrence of one resolved
	/// character, drops the resolved marker prefix when present (ignoring case), and when the rest
	/// starts with another resolved prefix it replaces the first two characters with a resolved
	/// string and lowercases the remainder. The result is re-quoted with the removed character and
	/// applied as a replace edit. Calls without exactly one literal argument give no edit.
	/// </summary>
	internal (string, TextRange)[] BuildDefaultNameEdit(QueryOptionsNode ii)
	{
		if (ii != null && ii.Options is { Count: 1 } options && options[0]?.Operand is QuotedStringLiteral literal)
		{
			string seed = literal.GetName().Replace(StringResolver.GetString(-322503847), string.Empty);
			string text = StringResolver.GetString(-322464884);
			string text2 = (seed.StartsWith(text, StringComparison.OrdinalIgnoreCase) ? seed.Substring(text.Length) : seed);
			if (text2.StartsWith(StringResolver.GetString(-322464340)))
			{
				text2 = StringResolver.GetString(-322464496) + text2.Substring(2).ToLowerInvariant();
			}
			QuotedStringLiteral ast = new QuotedStringLiteral(StringResolver.GetString(-322503847) + text2 + StringResolver.GetString(-322503847), TextRange.Empty);
			StringOutput stringOutput = new StringOutput();
			stringOutput.PrintNode(ast);
			return new(string, TextRange)[1] { CreateReplaceEdit(literal.TextRange, stringOutput.ToString()) };
		}
		return Array.Empty<(string, TextRange)>();
	}
	#endregion
#region BaseHelpers
	/// <summary>
	/// Finds the first case-insensitive matches of toRemove and toKeep in the statement's text. It
	/// outputs the range from the start of toRemove to one character before toKeep, in script
	/// offsets. For example, with the statement at 100, toRemove at 7 and toKeep at 20, the range
	/// is 107 to 119. It fails when either is missing or toRemove comes after toKeep.
	/// </summary>
	protected bool RemoveKeywordBefore(Parser.TSQL.Base.Ast.Statement statement, string toRemove, string toKeep, out TextRange removeRange)
	{
		removeRange = TextRange.Empty;
		int offset = statement.StartOffset;
		ReadOnlySpan<char> span = Lex.GetSpan(statement.TextRange);
		int num = span.IndexOf(toRemove.AsSpan(), StringComparison.OrdinalIgnoreCase);
		int num2 = span.IndexOf(toKeep.AsSpan(), StringComparison.OrdinalIgnoreCase);
		if (num == -1 || num2 == -1 || num > num2)
		{
			return false;
		}
		removeRange = new TextRange(offset + num, offset + num2 - 1);
		return true;
	}

	/// <summary>
	/// Comments out the keyword together with the token just before it. When the keyword is null or
	/// is the script's first token there is no previous token, so no edit is made.
	/// </summary>
	internal (string, TextRange)[] CreateTokenPrefixEdit(AstNode keyword)
	{
		AstNode ast;
		if (keyword != null)
		{
			ast = keyword;
		}
		else
		{
			return Array.Empty<(string, TextRange)>();
		}
		TextRange textRange = ast.TextRange;
		int tokenIndex = Lex.GetTokenIndex(textRange.Offset);
		if (tokenIndex <= 0)
		{
			return Array.Empty<(string, TextRange)>();
		}
		Token token = Lex.Tokens[tokenIndex - 1];
		TextRange range = new TextRange(token.TextRange.Offset, keyword.TextRange.EndOffset);
		return new(string, TextRange)[1] { CreateCommentEdit(range) };
	}

	/// <summary>
	/// Collects the edits for an external table: the text between two resolved keywords, each
	/// column's extra clause with its preceding token, and the whole options clause. These are
	/// returned together so the caller can merge them through AddDistinctEdits.
	/// </summary>
	internal IEnumerable<(string, TextRange)> BuildStatementEdits(CreateExternalTableStatement a)
	{
		List<(string, TextRange)> list = new List<(string, TextRange)>();
		if (RemoveKeywordBefore(a, StringResolver.GetString(-322523244), StringResolver.GetString(-322528701), out var removeRange))
		{
			list.Add(CreateCommentEdit(removeRange));
		}
		foreach (ColumnDefinitionNode7 column in a.Columns)
		{
			list.AddRange(CreateTokenPrefixEdit(column.Extra));
		}
		AddOptionsEdit(ref a, ref list);
		return list;
	}
	#endregion
#region TVFQuerySpecificationAssignment
	/// <summary>
	/// Strips every parenthesis layer, so ((x)) gives x. Null gives null.
	/// </summary>
	internal static SqlExpression UnwrapParentheses(SqlExpression sc)
	{
		if (sc == null)
		{
			return null;
		}
		while (sc is DelegatingExpression p)
		{
			sc = p.Inner6;
		}
		return sc;
	}

	/// <summary>
	/// True when the name starts with one resolved prefix but not with a second one, which the
	/// first check alone would also accept.
	/// </summary>
	internal static bool IsVariableName(string a)
	{
		return a.StartsWith(StringResolver.GetString(-322521094)) && !a.StartsWith(StringResolver.GetString(-322464340));
	}

	/// <summary>
	/// Decides whether uses of the sequence f can be rewritten. Any INSERT or SELECT that mentions
	/// f and also mentions a different built-in table or non-distributed temp table blocks it. With
	/// no such statements it is allowed. Otherwise it is allowed when an INSERT has a query source
	/// with a table list, when a SELECT also uses a variable-like or prefixed table-source name, or
	/// when requireReference is false.
	/// </summary>
	internal static bool CanRewriteSequence(AstNode[] a, SimpleName f, bool requireReference, TransformationContext i)
	{
		FullyQualifiedName fqn = f.FullName2;
		(InsertStatement Statement, IReadOnlyList<FullyQualifiedNameNode> Names)[] inserts = Enumerable.Select(Enumerable.OfType<InsertStatement>(a), (InsertStatement e) => (Statement: e, Names: (IReadOnlyList<FullyQualifiedNameNode>)e.GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>().ToList())).Where(col => col.Names.Any((FullyQualifiedNameNode c) => c.FullName2.Equals(fqn))).ToArray();
		bool flag = false;
		foreach (var insert in inserts)
		{
			// Being an INSERT with a query source is recorded, but the loop keeps going, because a
			// later INSERT can still block the rewrite.
			if (insert.Statement.Top?.SelectClause?.Body?.Query?.GroupByClause != null)
			{
				flag = true;
			}
			if (ReferencesBuiltInOrTempTable(insert.Names, fqn, i))
			{
				return false;
			}
		}
		(SelectStatement Statement, IReadOnlyList<FullyQualifiedNameNode> Names)[] selects = Enumerable.Select(Enumerable.OfType<SelectStatement>(a), (SelectStatement s) => (Statement: s, Names: (IReadOnlyList<FullyQualifiedNameNode>)s.GetAllChildrenRecursivelyOfType<FullyQualifiedNameNode>().ToList())).Where(col => col.Names.Any((FullyQualifiedNameNode c) => c.FullName2.Equals(fqn))).ToArray();
		if ((inserts == null || inserts.Length <= 0) && (selects == null || selects.Length <= 0))
		{
			return true;
		}
		bool found = false;
		foreach (var select in selects)
		{
			if (ReferencesBuiltInOrTempTable(select.Names, fqn, i))
			{
				return false;
			}
			if (ReferencesVariableOrTempSource(select.Names, fqn, i))
			{
				found = true;
			}
		}
		// This groups as (found | flag) || !requireReference. When requireReference is false, it
		// is true whenever no blocking reference was found.
		return found | flag || !requireReference;
	}

	/// <summary>
	/// True when any name under the SELECT resolves to a built-in table.
	/// </summary>
	internal static bool HasBuiltInTableSource(SelectStatement a)
	{
		return a.HasDescendantOfTypeWhere((FullyQualifiedNameNode b) => b.Info?.EndReference?.ResolvedAs == ResolvedKind.BuiltInTable);
	}

	/// <summary>
	/// Ignores the name being checked itself. Any other name that is a built-in table or a listed
	/// non-distributed temp table counts.
	/// </summary>
	private static bool ReferencesBuiltInOrTempTable(IReadOnlyList<FullyQualifiedNameNode> a, FullyQualifiedName b, TransformationContext c)
	{
		return a.Any((FullyQualifiedNameNode s) => !s.FullName2.Equals(b) && (s.Info?.EndReference?.ResolvedAs == ResolvedKind.BuiltInTable || IsNonDistributedTempTable(s.FullName2, c)));
	}

	/// <summary>
	/// Besides the checked name and temp tables, this counts names that start with the variable
	/// prefix, or with the other resolved prefix when they resolve to a table source.
	/// </summary>
	private static bool ReferencesVariableOrTempSource(IReadOnlyList<FullyQualifiedNameNode> a, FullyQualifiedName b, TransformationContext c)
	{
		return a.Any(delegate (FullyQualifiedNameNode node)
		{
			if (!node.FullName2.Equals(b) && !IsNonDistributedTempTable(node.FullName2, c))
			{
				if (!node.GetObjectName4().StartsWith(StringResolver.GetString(-322521094)))
				{
					if (node.GetObjectName4().StartsWith(StringResolver.GetString(-322441981)))
					{
						ContextType? type = node.Info?.Type;
						return type == ContextType.TableSource;
					}
					return false;
				}
				return true;
			}
			return false;
		});
	}

	/// <summary>
	/// Matches by name only. The recorded ranges are ignored here.
	/// </summary>
	private static bool IsNonDistributedTempTable(FullyQualifiedName a, TransformationContext b)
	{
		return b.NonDistributedTempTables.Any(((FullyQualifiedName FQN, TextRange TextRange) x) => x.FQN.Equals(a));
	}

	/// <summary>
	/// Keys have all leading @ removed and are compared without case. Writing a name again replaces
	/// its type, so a DECLARE can override a parameter. Entries with no name or no type are
	/// skipped.
	/// </summary>
	private static void AddVariableType(SimpleName? name, DataTypeReference? type, ref Dictionary<string, DataTypeReference> lookup)
	{
		string text = name?.Name;
		if (text != null && text.Length > 0 && type != null)
		{
			lookup[text.TrimStart('@')] = type;
		}
	}

	private static bool IsStringExpression(SqlExpression expr, ref Dictionary<string, DataTypeReference> lookup)
	{
		if (expr is QuotedStringLiteral)
		{
			return true;
		}
		if (expr is DelegatingExpression wrapper && wrapper.Inner6 != null)
		{
			return IsStringExpression(wrapper.Inner6, ref lookup);
		}
		if (expr is BinaryExpression2 binary && binary.GetOperatorType() == OperatorType.Addition)
		{
			return IsStringExpression(binary.Left, ref lookup) || IsStringExpression(binary.Right, ref lookup);
		}
		DataTypeReference type = LookupVariableType(expr, ref lookup);
		return type != null && IsStringType(type.GetDataType());
	}

	private static bool IsNumericVariable(SqlExpression expr, ref Dictionary<string, DataTypeReference> lookup)
	{
		DataTypeReference dataTypeReference = LookupVariableType(expr, ref lookup);
		return dataTypeReference != null && IsNumericType(dataTypeReference.GetDataType());
	}

	/// <summary>
	/// Only a plain name or a one-part qualified name is looked up. Qualified column references
	/// give null, so they are never treated as variables.
	/// </summary>
	private static DataTypeReference LookupVariableType(SqlExpression a, ref Dictionary<string, DataTypeReference> lookup)
	{
		string name = null;
		if (a is FullyQualifiedNameNode l1)
		{
			if (l1.ServerIdentifier == null && l1.DatabaseIdentifier == null && l1.SchemaIdentifier == null && l1.ObjectIdentifier?.Name != null)
			{
				name = l1.ObjectIdentifier.Name;
			}
		}
		else if (a is SimpleName l2)
		{
			name = l2.Name;
		}
		DataTypeReference value;
		return (name != null && lookup.TryGetValue(name.TrimStart('@'), out value)) ? value : null;
	}

	/// <summary>
	/// The cast node takes the inner expression's text range, so range-based checks still find it
	/// at the original position. The target type is always varchar(50).
	/// </summary>
	internal static SqlExpression WrapWithVarcharCast(SqlExpression inner)
	{
		SqlExpression element = inner;
		TypedPairNode c = new TypedPairNode(element.TextRange)
		{
			Key = element
		};
		TypedPairNode castFn = c;
		DataTypeReference ast = new DataTypeReference(TextRange.Empty);
		ast.SetDataType(DataType.Varchar);
		ast.FirstChild = NumericLiteral.FromValue(50);
		castFn.Value = ast;
		return c;
	}

	/// <summary>
	/// Strips the '@' prefix from a variable name.
	/// </summary>
	internal static string StripAtSign(string a)
	{
		// Removes a single leading @, so "@@x" becomes "@x". AddVariableType's TrimStart removes
		// all of them, so the two only agree on names with one @.
		if (!a.StartsWith('@'))
		{
			return a;
		}
		return a.Substring(1);
	}

	/// <summary>
	/// Renames in place. Names written with @ are skipped, so only bare identifiers that collide
	/// with a declared variable are prefixed.
	/// </summary>
	internal static void PrefixIfUsed(SimpleName? id, HashSet<string> lookup)
	{
		string name = id?.Name;
		if (name != null && name.Length > 0 && !name.StartsWith('@') && lookup.Contains(name))
		{
			id.Name = StringResolver.GetString(-322441981) + name;
		}
	}

	/// <summary>
	/// When options are present the whole options clause becomes one comment edit. An external
	/// table without options adds nothing.
	/// </summary>
	private void AddOptionsEdit(ref CreateExternalTableStatement s, ref List<(string, TextRange)> results)
	{
		ItemListNode10 options = s.Options;
		if (options == null)
		{
			return;
		}
		results.Add(CreateCommentEdit(options.TextRange));
	}
#endregion
}
