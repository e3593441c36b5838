/*
 * Recursive-descent routines that parse fragments of a Teradata-style SQL dialect. Each routine
 * reads tokens through PeekTokenKind, IsCurrentToken and Advance, builds one syntax node, and
 * returns false at the first token it cannot accept. A node's range starts at the lookahead token
 * before anything is consumed, and on success EndOffset is stretched to the last consumed token,
 * so each node spans exactly the text it took. ParseStatement dispatches on leading keywords,
 * ParseSelectStatement chains a query specification, set operations, ParseOrderByClause and
 * trailing clauses, and most lists reuse ParseOrExpression for their items. On failure the out
 * node may be partly filled, and callers pass the false result upward.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

/// <summary>
/// Semantic analyzer for Teradata SQL.
/// </summary>
internal sealed partial class TeradataSemanticParser : BaseSemantic
{
	/// <summary>
	/// Accepts a single numeric token: an integer literal becomes IntegerLiteralNode and a real
	/// literal becomes FloatLiteral, each built from the consumed token's text and range. Any other
	/// token leaves the result null and returns false without consuming input, so callers such as
	/// ParseQueryLogging reject a non-numeric value.
	/// </summary>
	private bool ParseLiteral(out NamedNodeBase a)
	{
		a = null;

		switch (PeekTokenKind())
		{
		case TokenId.IntegerLiteral:
			// Advance comes first so that TokenText and Token describe the literal just consumed
			// rather than the lookahead.
			Advance();
			a = new IntegerLiteralNode(TokenText, Token.TextRange);
			break;

		case TokenId.RealLiteral:
			Advance();
			a = new FloatLiteral(TokenText, Token.TextRange);
			break;

		default:
			return false;
		}
		a.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the leading keyword, reads an object name as Target, then reads an optional USING list
	/// of comma-separated expressions into Arguments in source order. ParseStatement routes RETURN
	/// here. Without USING the argument list stays empty and the parse still succeeds.
	/// </summary>
	private bool ParseUsingClause(out TeradataCallStatement a)
	{
		// The range starts at the keyword, which is skipped without a check because the caller has
		// already matched it.
		a = new TeradataCallStatement(LookAheadToken.TextRange);
		Advance();

		if (!ParseObjectName(out IdentifierNode t1))
			return false;
		a.Target = t1;

		if (PeekTokenKind() == TokenId.Using)
		{
			Advance();

			if (!ParseOrExpression(out Parser.Teradata.Ast.Expression t2))
				return false;
			a.Arguments.Add(t2);

			// Each comma must be followed by another expression; a trailing comma makes
			// ParseOrExpression fail, and the whole clause returns false.
			while (PeekTokenKind() == TokenId.Comma)
			{
				Advance();

				if (!ParseOrExpression(out Parser.Teradata.Ast.Expression t3))
					return false;
				a.Arguments.Add(t3);
			}
		}
		a.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the first keyword, then requires BY and at least one item. Items are collected in
	/// order, so ORDER BY a, b DESC yields two ConditionalNode entries, and only the second has the
	/// negated flag.
	/// </summary>
	private bool ParseOrderByClause(out OrderByListNode a)
	{
		a = new OrderByListNode(LookAheadToken.TextRange);
		Advance();

		if (!ExpectToken(TokenId.By))
			return false;

		if (!ParseOrderByItem(out ConditionalNode t1))
			return false;
		a.OrderItems.Add(t1);

		while (PeekTokenKind() == TokenId.Comma)
		{
			Advance();

			if (!ParseOrderByItem(out ConditionalNode t2))
				return false;
			a.OrderItems.Add(t2);
		}
		a.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Wraps one sort key. The expression goes into Expression, DESC sets the negated flag, and ASC
	/// or no keyword leaves the flag unset, so ascending is the default.
	/// </summary>
	private bool ParseOrderByItem(out ConditionalNode a)
	{
		a = new ConditionalNode(LookAheadToken.TextRange);

		if (!ParseOrExpression(out Parser.Teradata.Ast.Expression t1))
			return false;
		a.Expression = t1;

		var tid = PeekTokenKind();

		if (tid == TokenId.Asc || tid == TokenId.Desc)
		{
			tid = PeekTokenKind();

			switch (tid)
			{
			case TokenId.Asc:
				Advance();
				break;

			case TokenId.Desc:
				Advance();
				// Descending order is stored as the node's negated flag rather than in a separate
				// direction field.
				a.SetIsNegated(true);
				break;

			default:
				return false;
			}
		}
		a.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the opening token, then parses a first operand, an optional type block with column
	/// definitions, an optional AS name and an optional WHEN [SOURCE] [TIME BETWEEN] bound. After
	/// that come further comma-separated items, each with its own AS and WHEN parts, then the
	/// closing parenthesis, and finally a second optional type block. The node stores Operand,
	/// Qualifier, Modifier, Items and Extras.
	/// </summary>
	private bool ParseTemporalClause(out TeradataParenthesizedExpression a)
	{
		a = new TeradataParenthesizedExpression(LookAheadToken.TextRange);
		IdentifierNode a1 = null;
		IdentifierNode a2 = null;
		IdentifierNode a3 = null;
		Parser.Teradata.Ast.Expression e1 = null;
		Parser.Teradata.Ast.Expression e2 = null;

		Advance();

		if (!ParseOrExpression(out Parser.Teradata.Ast.Expression t1))
			return false;
		a.Operand = t1;

		// IsParenthesizedTypeStart decides whether the next parenthesis opens a type block. If it
		// does, that parenthesis is consumed here and the block must end with its own RParen.
		if (IsParenthesizedTypeStart())
		{
			Advance();

			// A data type is parsed only when the block does not begin with SPOOLATTR,
			// SPOOLATTRLIST, COUNTOFLP1 or AS, so a block that starts with AS goes straight to the
			// alias.
			if (!(IsCurrentToken(TokenId.SpoolAttr) ||
				IsCurrentToken(TokenId.SpoolAttrlist) ||
				IsCurrentToken(TokenId.CountOfLp1) ||
				IsCurrentToken(TokenId.As)))
			{
				if (!ParseDataType(out DataTypeNode2 t2))
					return false;
				a.Qualifier = t2;
			}

			if (PeekTokenKind() == TokenId.As)
			{
				Advance();

				if (!ParseObjectName(out a1))
					return false;
			}

			// Reads column definitions while the lookahead can start one. That is the case when
			// the token's GetParseTable33 entry is nonzero, when a FROM, GROUP, UNION, WHERE or
			// EXCEPT keyword does not start a constraint, or when the lookahead is a temporal AS,
			// CASESPECIFIC, NOT CASESPECIFIC, NOT NULL, a character length or a FORMAT clause.
			while (GetParseTable33()[(int)LookAheadToken.Id] != 0 ||
				(!IsConstraintDefinitionStart() &&
					(IsCurrentToken(TokenId.From) ||
					IsCurrentToken(TokenId.Group) ||
					IsCurrentToken(TokenId.Union) ||
					IsCurrentToken(TokenId.Where) ||
					IsCurrentToken(TokenId.Except))) ||
				(IsCurrentToken(TokenId.As) && IsTemporalAsClause()) ||
				IsCurrentToken(TokenId.Casespecific) ||
				IsCurrentTokenPair(TokenId.Not, TokenId.Casespecific) ||
				IsCurrentTokenPair(TokenId.Not, TokenId.Null) ||
				IsCharacterLengthStart() ||
				IsFormatClauseStart())
			{
				// A comma before a definition is optional, so definitions may appear with or
				// without separators.
				if (PeekTokenKind() == TokenId.Comma)
					Advance();

				if (!ParseColumnOption(out ColumnDefinition3 t3))
					return false;
				a.Extras.Add(t3);
			}

			if (!ExpectToken(TokenId.CloseParen))
				return false;
		}

		if (IsCurrentToken(TokenId.As))
		{
			Advance();

			if (!ParseObjectName(out IdentifierNode t4))
				return false;
			a.Modifier = t4;
		}

		// WHEN may be followed by an optional SOURCE, and a TIME keyword after it requires BETWEEN
		// to follow.
		if (IsCurrentToken(TokenId.When))
		{
			Advance();

			if (PeekTokenKind() == TokenId.Source)
				Advance();

			if (PeekTokenKind() == TokenId.Time)
			{
				Advance();

				if (!ExpectToken(TokenId.Between))
					return false;
			}

			// A bound is read only if the lookahead passes the GetParseTable04 test or the other
			// start checks. LOCAL is taken as a bare keyword, and otherwise a full expression is
			// parsed. A token that passes this outer check but fails the GetParseTable05 check
			// makes the clause fail.
			if (GetParseTable04()[(int)LookAheadToken.Id] != 0 ||
				IsCurrentToken(TokenId.Current) ||
				IsCurrentToken(TokenId.Varchar) ||
				IsPlainColumnName() ||
				IsSelectItemStart() ||
				IsSubqueryStart())
			{
				if (PeekTokenKind() == TokenId.Local)
					Advance();
				else if (GetParseTable05()[(int)LookAheadToken.Id] != 0 ||
					IsCurrentToken(TokenId.Current) ||
					IsCurrentToken(TokenId.Varchar) ||
					IsPlainColumnName() ||
					IsSelectItemStart() ||
					IsSubqueryStart())
				{
					if (!ParseOrExpression(out e1))
						return false;
				}
				else
					return false;
			}
		}

		// Each additional item is appended to Items in order and repeats the first operand's AS
		// and WHEN handling.
		while (PeekTokenKind() == TokenId.Comma)
		{
			Advance();

			if (!ParseOrExpression(out Parser.Teradata.Ast.Expression t5))
				return false;
			a.Items.Add(t5);

			if (IsCurrentToken(TokenId.As))
			{
				Advance();

				if (!ParseObjectName(out a2))
					return false;
			}

			if (IsCurrentToken(TokenId.When))
			{
				Advance();

				if (PeekTokenKind() == TokenId.Source)
					Advance();

				if (PeekTokenKind() == TokenId.Time)
				{
					Advance();

					if (!ExpectToken(TokenId.Between))
						return false;
				}

				if (GetParseTable04()[(int)LookAheadToken.Id] != 0 ||
					IsCurrentToken(TokenId.Current) ||
					IsCurrentToken(TokenId.Varchar) ||
					IsPlainColumnName() ||
					IsSelectItemStart() ||
					IsSubqueryStart())
				{
					if (PeekTokenKind() == TokenId.Local)
						Advance();
					else if (GetParseTable05()[(int)LookAheadToken.Id] != 0 ||
						IsCurrentToken(TokenId.Current) ||
						IsCurrentToken(TokenId.Varchar) ||
						IsPlainColumnName() ||
						IsSelectItemStart() ||
						IsSubqueryStart())
					{
						if (!ParseOrExpression(out e2))
							return false;
					}
					else
						return false;
				}
			}
		}

		// This closing parenthesis matches the token skipped at the start of the method.
		if (!ExpectToken(TokenId.CloseParen))
			return false;

		// A second type block after the closing parenthesis follows the same rules as the first.
		// If both blocks give a data type, this one overwrites Qualifier.
		if (IsParenthesizedTypeStart())
		{
			Advance();

			if (!(IsCurrentToken(TokenId.SpoolAttr) ||
				IsCurrentToken(TokenId.SpoolAttrlist) ||
				IsCurrentToken(TokenId.CountOfLp1) ||
				IsCurrentToken(TokenId.As)))
			{
				if (!ParseDataType(out DataTypeNode2 t6))
					return false;
				a.Qualifier = t6;
			}

			if (PeekTokenKind() == TokenId.As)
			{
				Advance();

				if (!ParseObjectName(out a3))
					return false;
			}

			while (GetParseTable33()[(int)LookAheadToken.Id] != 0 ||
				(!IsConstraintDefinitionStart() &&
					(IsCurrentToken(TokenId.From) ||
					IsCurrentToken(TokenId.Group) ||
					IsCurrentToken(TokenId.Union) ||
					IsCurrentToken(TokenId.Where) ||
					IsCurrentToken(TokenId.Except))) ||
				(IsCurrentToken(TokenId.As) && IsTemporalAsClause()) ||
				IsCurrentToken(TokenId.Casespecific) ||
				IsCurrentTokenPair(TokenId.Not, TokenId.Casespecific) ||
				IsCurrentTokenPair(TokenId.Not, TokenId.Null) ||
				IsCharacterLengthStart() ||
				IsFormatClauseStart())
			{
				if (PeekTokenKind() == TokenId.Comma)
					Advance();

				if (!ParseColumnOption(out ColumnDefinition3 t7))
					return false;
				a.Extras.Add(t7);
			}

			if (!ExpectToken(TokenId.CloseParen))
				return false;
		}
		a.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips a keyword and then requires a non-empty, comma-separated argument list in parentheses.
	/// The result is an ExtractFunctionExpression whose Name is a fixed identifier taken from
	/// StringResolver. ParseParenthesizedList and ParseRowList follow the same steps with their own
	/// resolved name, and also take IN, or FROM and FOR, between the arguments.
	/// </summary>
	private bool ParseBracketedList(out ExtractFunctionExpression a)
	{
		a = new ExtractFunctionExpression(LookAheadToken.TextRange);
		Advance();

		// The synthesized name takes the range of the keyword just consumed, so it maps back to
		// that keyword in the source.
		a.Name = new QualifiedNameExpression(null, null, null, new IdentifierNode(StringResolver.GetString(-322466479), Token.TextRange), Token.TextRange);

		if (!ExpectToken(TokenId.OpenParen))
			return false;

		if (!ParseOrExpression(out Parser.Teradata.Ast.Expression t1))
			return false;
		a.Arguments.Add(t1);

		while (PeekTokenKind() == TokenId.Comma)
		{
			Advance();

			if (!ParseOrExpression(out Parser.Teradata.Ast.Expression t2))
				return false;
			a.Arguments.Add(t2);
		}

		if (!ExpectToken(TokenId.CloseParen))
			return false;
		a.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Same shape as ParseBracketedList with its own resolved name; IN may separate the arguments,
	/// as in POSITION(x IN y).
	/// </summary>
	private bool ParseParenthesizedList(out ExtractFunctionExpression a)
	{
		a = new ExtractFunctionExpression(LookAheadToken.TextRange);
		Advance();

		a.Name = new QualifiedNameExpression(null, null, null, new IdentifierNode(StringResolver.GetString(-322626243), Token.TextRange), Token.TextRange);

		if (!ExpectToken(TokenId.OpenParen))
			return false;

		// The first argument stops before IN, which then separates it from the second.
		if (!ParseAdditiveExpression(out Parser.Teradata.Ast.Expression t1))
			return false;
		a.Arguments.Add(t1);

		while (PeekTokenKind() is TokenId.Comma or TokenId.In)
		{
			Advance();

			if (!ParseOrExpression(out Parser.Teradata.Ast.Expression t2))
				return false;
			a.Arguments.Add(t2);
		}

		if (!ExpectToken(TokenId.CloseParen))
			return false;
		a.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Expects the keyword, then FOR name ( lower , upper ). All three parts must be object names
	/// rather than expressions, so a numeric bound fails at ParseObjectName. Every part is
	/// required, and any missing token returns false.
	/// </summary>
	private bool ParseRangeClause(out RangeExpression a)
	{
		a = new RangeExpression(LookAheadToken.TextRange);
		Advance();

		if (!ExpectToken(TokenId.For))
			return false;

		if (!ParseObjectName(out IdentifierNode t1))
			return false;
		a.Value = t1;

		if (!ExpectToken(TokenId.OpenParen))
			return false;

		if (!ParseObjectName(out IdentifierNode t2))
			return false;
		a.Lower = t2;

		if (!ExpectToken(TokenId.Comma))
			return false;

		if (!ParseObjectName(out IdentifierNode t3))
			return false;
		a.Upper = t3;

		if (!ExpectToken(TokenId.CloseParen))
			return false;
		a.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Same shape as ParseBracketedList, with its own resolved name; FROM and FOR may separate the
	/// arguments, as in SUBSTRING(x FROM 1 FOR 2). The argument list must hold at least one
	/// expression.
	/// </summary>
	private bool ParseRowList(out ExtractFunctionExpression a)
	{
		a = new ExtractFunctionExpression(LookAheadToken.TextRange);
		Advance();

		a.Name = new QualifiedNameExpression(null, null, null, new IdentifierNode(StringResolver.GetString(-322466437), Token.TextRange), Token.TextRange);

		if (!ExpectToken(TokenId.OpenParen))
			return false;

		if (!ParseOrExpression(out Parser.Teradata.Ast.Expression t1))
			return false;
		a.Arguments.Add(t1);

		// FROM and FOR separate the arguments as a comma does.
		while (PeekTokenKind() is TokenId.Comma or TokenId.From or TokenId.For)
		{
			Advance();

			if (!ParseOrExpression(out Parser.Teradata.Ast.Expression t2))
				return false;
			a.Arguments.Add(t2);
		}

		if (!ExpectToken(TokenId.CloseParen))
			return false;
		a.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reached from ParseStatement on CALL. It skips the keyword, reads a target name, requires TO
	/// and parses one expression as the value. For KEYWORD x TO y + 1, Target is x and Value is the
	/// expression y + 1.
	/// </summary>
	private bool ParseAssignment(out TeradataAssignment a)
	{
		a = new TeradataAssignment(LookAheadToken.TextRange);
		Advance();

		if (!ParseObjectName(out IdentifierNode t1))
			return false;
		a.Target = t1;

		if (!ExpectToken(TokenId.To))
			return false;

		if (!ParseOrExpression(out Parser.Teradata.Ast.Expression t2))
			return false;
		a.Value = t2;
		a.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses an optional mode keyword, then a parameter name and a required data type. IN and OUT
	/// are consumed and set the matching ParameterDeclarationType. With no mode keyword the type
	/// setter is never called, so the node keeps its default type.
	/// </summary>
	private bool ParseParameterDeclaration(out ParameterDeclaration2 a)
	{
		a = new ParameterDeclaration2(LookAheadToken.TextRange);
		IdentifierNode id = null;

		if (IsCurrentToken(TokenId.In) ||
			IsCurrentToken(TokenId.Out) ||
			IsCurrentToken(TokenId.Inout))
		{
			if (IsCurrentToken(TokenId.In))
			{
				Advance();
				a.SetParameterType(ParameterDeclarationType.In);
			}
			else if (IsCurrentToken(TokenId.Out))
			{
				Advance();
				a.SetParameterType(ParameterDeclarationType.Out);
			}
			else if (IsCurrentToken(TokenId.Inout))
			{
				if (!ParseObjectName(out id))
					return false;
				a.SetParameterType(ParameterDeclarationType.InOut);
			}
			else
				return false;
		}

		if (!ParseObjectName(out IdentifierNode t1))
			return false;
		a.Identifier = t1;

		if (!ParseDataType(out DataTypeNode2 t2))
			return false;
		a.TypeReference = t2;
		a.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Picks a routine from the leading token and returns its node as a Statement. The order of the
	/// tests matters because several share a keyword: DECLARE followed by CONTINUE, EXIT or UNDO is
	/// tested before the cursor and declare-statement checks, and the plain DECLARE branch takes
	/// whatever those rejected. A token with no keyword branch goes to ParseStatement2 if its
	/// GetKeywordBitmaskA entry is nonzero; anything else returns false without consuming input.
	/// </summary>
	private bool ParseStatement(out Parser.Teradata.Ast.Statement a)
	{
		a = null;

		// BEGIN followed by TRANSACTION is excluded so that it is not read as a compound block.
		if (IsTokenOrAssignedToken(TokenId.Begin) &&
			!IsNextToken(TokenId.Transaction))
		{
			if (!ParseCompoundStatement(out TwoPartStatement t1))
				return false;
			a = t1;
		}
		else if (IsCurrentToken(TokenId.Declare) &&
			(IsNextToken(TokenId.Continue) ||
				IsNextToken(TokenId.Exit) ||
				IsNextToken(TokenId.Undo)))
		{
			if (!ParseHandlerDeclaration(out HandlerStatement t2))
				return false;
			a = t2;
		}
		else if (IsDeclareCursorStart())
		{
			if (!ParseCreateProcedure(out TeradataTripleStatement t3))
				return false;
			a = t3;
		}
		else if (IsDeclareStatementStart())
		{
			if (!ParseLocking(out AssignmentStatement4 t4))
				return false;
			a = t4;
		}
		else if (IsCurrentToken(TokenId.Declare))
		{
			if (!ParseGrant(out StatementBlockNode2 t5))
				return false;
			a = t5;
		}
		else if (IsCurrentToken(TokenId.Resume))
		{
			if (!ParseStatementBlock(out StatementBlock2 t6))
				return false;
			a = t6;
		}
		else if (IsTokenOrAssignedToken(TokenId.While))
		{
			if (!ParseWhileStatement(out ConditionalStatement6 t7))
				return false;
			a = t7;
		}
		else if (IsTokenOrAssignedToken(TokenId.For))
		{
			if (!ParseForStatement(out Parser.Db2.Ast.TeradataBlockStatement t8))
				return false;
			a = t8;
		}
		else if (IsTokenOrAssignedToken(TokenId.Loop))
		{
			if (!ParseLoopStatement(out TryCatchStatement t9))
				return false;
			a = t9;
		}
		else if (IsTokenOrAssignedToken(TokenId.Repeat))
		{
			if (!ParseRepeatStatement(out ConditionalStatement t10))
				return false;
			a = t10;
		}
		else if (IsCurrentToken(TokenId.Return))
		{
			if (!ParseUsingClause(out TeradataCallStatement t11))
				return false;
			a = t11;
		}
		else if (IsCurrentToken(TokenId.LeaveWs))
		{
			if (!ParseAssignmentList(out AssignmentListStatement t12))
				return false;
			a = t12;
		}
		else if (IsCurrentToken(TokenId.IterateWs))
		{
			if (!TryParseSingleName(out ResultWrapperStatement t13))
				return false;
			a = t13;
		}
		else if (IsCurrentToken(TokenId.Select))
		{
			if (!ParseObjectReference(out TeradataWrapperStatement t14))
				return false;
			a = t14;
		}
		else if (IsCurrentToken(TokenId.Set))
		{
			if (!ParseNamedReference(out RoutineBodyStatement t15))
				return false;
			a = t15;
		}
		else if (IsCurrentToken(TokenId.Call))
		{
			if (!ParseAssignment(out TeradataAssignment t16))
				return false;
			a = t16;
		}
		else if (IsCurrentToken(TokenId.Leave))
		{
			if (!ParseExecute(out CallStatement t17))
				return false;
			a = t17;
		}
		else if (IsCurrentToken(TokenId.Exec) || IsCurrentToken(TokenId.Execute))
		{
			if (!ParseLockingOption(out ConditionalStatement3 t18))
				return false;
			a = t18;
		}
		else if (GetKeywordBitmaskA()[(int)LookAheadToken.Id] != 0)
		{
			if (!ParseStatement2(out Parser.Teradata.Ast.Statement t19))
				return false;
			a = t19;
		}
		else
			return false;
		// a is non-null here because every branch that reaches this point assigned it.
		a.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Builds a SubqueryExpression in a fixed order. First comes an optional WITH [RECURSIVE] list
	/// of common table expressions, then one query specification, then set operations for as long
	/// as the lookahead is flagged in GetSetOperatorTable. After those come an optional ORDER BY,
	/// repeated WITH, SAMPLE (with an optional ORDER BY after it) or SAMPLEID clauses, and an
	/// optional FOR UPDATE [OF names]. For SELECT ... UNION SELECT ... ORDER BY x, the result is a
	/// QueryBlock, one JoinedQueries entry and OrderBy.
	/// </summary>
	private bool ParseSelectStatement(out SubqueryExpression a)
	{
		a = new SubqueryExpression(LookAheadToken.TextRange);
		Parser.Teradata.Ast.Expression e1 = null;
		Parser.Teradata.Ast.Expression e2 = null;
		QualifiedNameExpression be2 = null;

		if (PeekTokenKind() == TokenId.With)
		{
			Advance();

			// RECURSIVE after WITH sets the flag. A second RECURSIVE is consumed with no further
			// effect, and a RECURSIVE before a later CTE is consumed without touching the flag.
			if (PeekTokenKind() == TokenId.Recursive)
			{
				Advance();
				a.SetRecursive(true);
			}

			if (PeekTokenKind() == TokenId.Recursive)
				Advance();

			if (!ParseCommonTableExpression(out ItemListNode t1))
				return false;
			a.Ctes.Add(t1);

			while (PeekTokenKind() == TokenId.Comma)
			{
				Advance();

				if (PeekTokenKind() == TokenId.Recursive)
					Advance();

				if (!ParseCommonTableExpression(out ItemListNode t2))
					return false;
				a.Ctes.Add(t2);
			}
		}

		if (!ParseQuerySpecification(out QuerySpecification2 t3))
			return false;
		a.QueryBlock = t3;

		while (GetSetOperatorTable()[(int)LookAheadToken.Id] != 0)
		{
			if (!ParseSetOperation(out SetOperationNode t4))
				return false;
			a.JoinedQueries.Add(t4);
		}

		if (PeekTokenKind() == TokenId.Order)
		{
			if (!ParseOrderByClause(out OrderByListNode t5))
				return false;
			a.OrderBy = t5;
		}

		// WITH starts a trailing clause only when the next token is not DELETED, CHECK, TIME or
		// ISOLATED, so those WITH forms are left for the caller. Because && binds tighter than ||,
		// SAMPLE and SAMPLEID enter the loop whatever the WITH test gives.
		while (IsCurrentToken(TokenId.With) &&
			!IsNextToken(TokenId.Deleted) &&
			!IsNextToken(TokenId.Check) &&
			!IsNextToken(TokenId.Time) &&
			!IsNextToken(TokenId.Isolated) ||
			IsCurrentToken(TokenId.Sample) ||
			IsCurrentToken(TokenId.Sampleid))
		{
			if (IsCurrentToken(TokenId.With) &&
				!IsNextToken(TokenId.Deleted) &&
				!IsNextToken(TokenId.Check) &&
				!IsNextToken(TokenId.Time) &&
				!IsNextToken(TokenId.Isolated))
			{
				// The WITH clause reads one or more expressions and an optional BY list. Each
				// parsed expression replaces the previous one held in e1 or e2.
				Advance();

				if (!ParseOrExpression(out e1))
					return false;

				while (PeekTokenKind() == TokenId.Comma)
				{
					Advance();

					if (!ParseOrExpression(out e1))
						return false;
				}

				if (PeekTokenKind() == TokenId.By)
				{
					Advance();

					if (!ParseOrExpression(out e2))
						return false;

					while (PeekTokenKind() == TokenId.Comma)
					{
						Advance();

						if (!ParseOrExpression(out e2))
							return false;
					}
				}
			}
			else if (IsCurrentToken(TokenId.Sample))
			{
				// ParseSampleClause reads what follows SAMPLE; its node is the query's Limit. An
				// ORDER BY may follow SAMPLE.
				Advance();
				if (!ParseSampleClause(out SelectQueryNode t6))
					return false;
				t3.Limit = t6;

				if (PeekTokenKind() == TokenId.Order)
				{
					if (!ParseOrderByClause(out OrderByListNode t8))
						return false;
					a.OrderBy = t8;
				}
			}
			else if (IsCurrentToken(TokenId.Sampleid))
			{
				// SAMPLEID is handed to ParseOrderByClause, which skips the current token and then
				// requires BY. Its result replaces any OrderBy set earlier.
				if (!ParseOrderByClause(out OrderByListNode t7))
					return false;
				a.OrderBy = t7;
			}
			else
				return false;
		}

		// FOR counts as FOR UPDATE only when UPDATE follows, so other FOR forms stay unconsumed
		// for the caller.
		if (IsCurrentToken(TokenId.For) &&
			IsNextToken(TokenId.Update))
		{
			Advance();

			if (!ExpectToken(TokenId.Update))
				return false;

			if (PeekTokenKind() == TokenId.Of)
			{
				Advance();

				if (!ParseObjectName(out be2))
					return false;

				while (PeekTokenKind() == TokenId.Comma)
				{
					Advance();

					if (!ParseObjectName(out be2))
						return false;
				}
			}
		}
		a.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Maps one query-logging option keyword to a QueryLoggingOptionName and consumes it. An
	/// unknown keyword returns false before anything is consumed. DETAILED may add STATSUSAGE and
	/// VERBOSE may add XMLPLAN as a SubKeyword, and DETAILDIAG and STEPETTHRESHOLD may take =
	/// followed by a numeric literal stored in Value.
	/// </summary>
	private bool ParseQueryLogging(out QueryLoggingNode a)
	{
		a = new QueryLoggingNode(LookAheadToken.TextRange);

		switch (PeekTokenKind())
		{
		case TokenId.Sql:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.Sql);
			break;

		case TokenId.Objects:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.Objects);
			break;

		case TokenId.Stepinfo:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.Stepinfo);
			break;

		case TokenId.Statsusage:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.Statsusage);
			break;

		case TokenId.Detailed:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.Detailed);

			if (PeekTokenKind() == TokenId.Statsusage)
			{
				Advance();
				a.SetSubKeyword(SubKeyword.Statsusage);
			}
			break;

		case TokenId.Text:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.Text);
			break;

		case TokenId.Explain:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.Explain);
			break;

		case TokenId.Verbose:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.Verbose);

			if (PeekTokenKind() == TokenId.Xmlplan)
			{
				Advance();
				a.SetSubKeyword(SubKeyword.Xmlplan);
			}
			break;

		case TokenId.Xmlplan:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.Xmlplan);
			break;

		case TokenId.Usecount:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.Usecount);
			break;

		case TokenId.Rules:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.Rules);
			break;

		case TokenId.All:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.All);
			break;

		case TokenId.Alldbql:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.Alldbql);
			break;

		case TokenId.Alltdwm:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.Alltdwm);
			break;

		case TokenId.Detaildiag:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.Detaildiag);

			// The value must be an integer or real literal, and = followed by anything else fails
			// the whole option. Leaving out = leaves Value unset.
			if (PeekTokenKind() == TokenId.Equality)
			{
				Advance();

				if (!ParseLiteral(out NamedNodeBase t2))
					return false;
				a.Value = t2;
			}
			break;

		case TokenId.Stepetthreshold:
			Advance();
			a.SetOptionName(QueryLoggingOptionName.Stepetthreshold);

			if (PeekTokenKind() == TokenId.Equality)
			{
				Advance();

				if (!ParseLiteral(out NamedNodeBase t2))
					return false;
				a.Value = t2;
			}
			break;

		default:
			return false;
		}
		a.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses a required first expression, an optional AND second expression and an optional EACH
	/// step. For x AND y EACH z, First is x, Second is y and Third is z; a bare x leaves Second and
	/// Third unset.
	/// </summary>
	private bool ParsePartitionSpec(out PartitionSpec a)
	{
		a = new PartitionSpec(LookAheadToken.TextRange);

		if (!ParseOrExpression(out Parser.Teradata.Ast.Expression t1))
			return false;
		a.First = t1;

		if (PeekTokenKind() == TokenId.And)
		{
			Advance();

			if (!ParseOrExpression(out Parser.Teradata.Ast.Expression t2))
				return false;
			a.Second = t2;
		}

		if (PeekTokenKind() == TokenId.Each)
		{
			Advance();

			// EACH uses ParsePrimaryExpression rather than ParseOrExpression, so the step is read
			// as a narrower operand.
			if (!ParsePrimaryExpression(out Parser.Teradata.Ast.Expression t3))
				return false;
			a.Third = t3;
		}
		a.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the leading keyword and requires ( value BETWEEN item, then an optional AND item and an
	/// optional EACH primary. This first group fills Argument1, Argument4, Argument2 and Argument3.
	/// Further comma-separated groups take the same shape. The clause ends with an optional
	/// trailing option and a required RParen.
	/// </summary>
	private bool ParseDistributionClause(out ExpressionGroup a)
	{
		a = new ExpressionGroup(LookAheadToken.TextRange);
		Parser.Teradata.Ast.Expression e1 = null;
		Parser.Teradata.Ast.Expression e2 = null;
		Parser.Teradata.Ast.Expression e3 = null;

		Advance();

		if (!ExpectToken(TokenId.OpenParen))
			return false;

		if (!ParseAdditiveExpression(out Parser.Teradata.Ast.Expression t1))
			return false;
		a.Argument1 = t1;

		if (!ExpectToken(TokenId.Between))
			return false;

		if (!ParseAdditiveExpression(out Parser.Teradata.Ast.Expression t2))
			return false;
		a.Argument4 = t2;

		if (PeekTokenKind() == TokenId.And)
		{
			Advance();

			if (!ParseAdditiveExpression(out Parser.Teradata.Ast.Expression t3))
				return false;
			a.Argument2 = t3;
		}

		if (PeekTokenKind() == TokenId.Each)
		{
			Advance();

			if (!ParsePrimaryExpression(out Parser.Teradata.Ast.Expression t4))
				return false;
			a.Argument3 = t4;
		}

		// Looking one token past the comma is what tells another group apart from a trailing
		// option. Without that check, NO or UNKNOWN would be parsed as a select item.
		while (IsCurrentToken(TokenId.Comma) &&
			(!IsNextToken(TokenId.Unknown) &&
			!IsNextToken(TokenId.No)))
		{
			Advance();

			if (!ParseAdditiveExpression(out e1))
				return false;

			if (PeekTokenKind() == TokenId.And)
			{
				Advance();

				if (!ParseAdditiveExpression(out e2))
					return false;
			}

			if (PeekTokenKind() == TokenId.Each)
			{
				Advance();

				if (!ParsePrimaryExpression(out e3))
					return false;
			}
		}

		if (PeekTokenKind() == TokenId.Comma)
		{
			Advance();

			// After the last comma only NO INDEXES [, STATS | OR STATS] or UNKNOWN is accepted;
			// any other token fails the clause.
			switch (PeekTokenKind())
			{
			case TokenId.No:
				Advance();

				if (!ExpectToken(TokenId.Indexes))
					return false;

				if (PeekTokenKind() == TokenId.Comma ||
					PeekTokenKind() == TokenId.Or)
				{
					// The comma or OR is consumed only if it is also flagged in GetSeparatorTable;
					// otherwise the clause fails.
					if (GetSeparatorTable()[(int)LookAheadToken.Id] != 0)
						Advance();
					else
						return false;

					if (!ExpectToken(TokenId.Stats))
						return false;
				}
				break;

			case TokenId.Unknown:
				Advance();
				break;

			default:
				return false;
			}
		}

		if (!ExpectToken(TokenId.CloseParen))
			return false;
		a.EndOffset = Token.EndOffset;
		return true;
	}
}
