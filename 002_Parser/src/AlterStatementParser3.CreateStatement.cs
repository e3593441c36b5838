/*
 * Recursive-descent routines that turn the token stream into AST nodes for literals,
 * multiplicative and primary expressions, CONTAINS- and FREETEXT-style predicates, a typed
 * three-part call and every CREATE statement form. Each routine inspects the lookahead token
 * through GetLookAheadTokenKind, the first-set tables indexed by token id, or the AheadIs*
 * predicates, then consumes tokens with Advance or TryConsumeToken. At the first mismatch it
 * returns false, leaving its out value null or partly built. On success it sets its node's
 * EndOffset to Token.EndOffset, the end of the last consumed token, so ranges grow as nested calls
 * return. ParsePrimaryExpression feeds ParseMultiplicativeExpression, ParseCreateStatement hands
 * each object kind to its own sub-parser, and the encryption key and contract routines each read a
 * parenthesized, comma-separated list.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
	/// <summary>
	/// Accepts one integer, real, hex or string literal token and returns it as a SqlExpression.
	/// The switch tests the token kind before any sub-parser runs, so any other lookahead returns
	/// false without consuming anything.
	/// </summary>
	private bool ParseLiteral(out SqlExpression scalarLiteral)
	{
		scalarLiteral = null;

		switch (GetLookAheadTokenKind())
		{
			case Parser.TSQL.Base.TokenId.IntegerLiteral:
				if (!ParseTokenValue(out NumericLiteral integerLiteral)) return false;
				scalarLiteral = integerLiteral;
				break;

			case Parser.TSQL.Base.TokenId.RealLiteral:
				if (!ParseTextToken(out RealLiteral2 realLiteral)) return false;
				scalarLiteral = realLiteral;
				break;

			case Parser.TSQL.Base.TokenId.HexIntegerLiteral:
				if (!ParseTextLiteral(out NamedNode3 hexLiteral)) return false;
				scalarLiteral = hexLiteral;
				break;

			case Parser.TSQL.Base.TokenId.StringLiteral:
				if (!ParseStringLiteral(out QuotedStringLiteral stringLiteral)) return false;
				scalarLiteral = stringLiteral;
				break;

			default:
				return false;
		}

		// Token is the last consumed token at this point, so the node ends exactly where its
		// literal ended, whatever range the sub-parser recorded.
		scalarLiteral.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses a primary expression followed by any run of *, / or % operators. Each right operand
	/// is a single primary expression, so the chain nests to the left. For example, 2 * 3 % 4
	/// yields Modulo(Multiplication(2, 3), 4). The loop ends once the lookahead is no longer in
	/// MultiplicativeOperatorSet.
	/// </summary>
	private bool ParseMultiplicativeExpression(out SqlExpression expression)
	{
		expression = null;
		OperatorType operatorType;
		Token token;
		TokenId leftTokenId;
		SqlExpression rowValue = null;
		token = LookAheadToken;
		// Offset where the first operand starts. Every BinaryExpression2 built in this call spans
		// from here to the last consumed token, so each nested left operand also starts here.
		int startOffset = token.StartOffset;
		SqlExpression unaryExpression1;

		if (!ParsePrimaryExpression(out unaryExpression1))
			return false;

		expression = unaryExpression1;

		// MultiplicativeOperatorSet is a lookup table indexed by token id. A nonzero entry means
		// the token may continue the chain.
		while (MultiplicativeOperatorSet[(int)LookAheadToken.Id] != 0)
		{
			operatorType = OperatorType.Invalid;
			leftTokenId = GetLookAheadTokenKind();

			switch (leftTokenId)
			{
				case Parser.TSQL.Base.TokenId.Multiplication:
					Advance();
					operatorType = OperatorType.Multiplication;
					break;

				case Parser.TSQL.Base.TokenId.Division:
					Advance();
					operatorType = OperatorType.Division;
					break;

				case Parser.TSQL.Base.TokenId.PercentageSign:
					Advance();
					operatorType = OperatorType.Modulo;
					break;

				// Reached only for a token the set admits but this switch does not handle; the
				// whole expression then fails.
				default:
					return false;
			}

			// rowValue receives just the next primary operand.
			if (!ParsePrimaryExpression(out rowValue)) return false;

			var nary = new BinaryExpression2(new TextRange(startOffset, Token.EndOffset));
			nary.SetOperatorType(operatorType);
			nary.Left = expression;
			nary.Right = rowValue;
			expression = nary;
		}

		// Also runs when no operator followed, so a lone primary expression gets its end refreshed
		// too.
		expression.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Uses the same dispatch as ParseLiteral but has no string case, so quoted text returns false
	/// here without being consumed.
	/// </summary>
	private bool ParseNumericLiteral(out NamedNode scalarLiteral)
	{
		scalarLiteral = null;

		switch (GetLookAheadTokenKind())
		{
			case Parser.TSQL.Base.TokenId.IntegerLiteral:
				if (!ParseTokenValue(out NumericLiteral integerLiteral)) return false;
				scalarLiteral = integerLiteral;
				break;

			case Parser.TSQL.Base.TokenId.RealLiteral:
				if (!ParseTextToken(out RealLiteral2 realLiteral)) return false;
				scalarLiteral = realLiteral;
				break;

			case Parser.TSQL.Base.TokenId.HexIntegerLiteral:
				if (!ParseTextLiteral(out NamedNode3 hexLiteral)) return false;
				scalarLiteral = hexLiteral;
				break;

			default:
				return false;
		}

		scalarLiteral.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses a constant-like value: NULL, a numeric literal, TRUE or FALSE, a string, or a
	/// parenthesized arithmetic expression. The checks run in that order and the first match wins.
	/// Any other token returns false without being consumed.
	/// </summary>
	private bool ParseValueExpression(out SqlExpression constant)
	{
		constant = null;
		TokenId type;
		Token token = LookAheadToken;
		int startOffset = token.StartOffset;

		// NULL is tested before the numeric first-set, so its token never reaches
		// ParseNumericLiteral. The resulting node takes the text range of the consumed NULL token.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Null)
		{
			Advance();
			token = Token;
			constant = new EmptyTypedNode(token.TextRange);
		}
		else if (NumericLiteralFirstSet[(int)LookAheadToken.Id] != 0)
		{
			if (!ParseNumericLiteral(out NamedNode mscGlobVar)) return false;
			constant = mscGlobVar;
		}
		else
		{
			type = GetLookAheadTokenKind();
			bool check = (type == Parser.TSQL.Base.TokenId.False || type == Parser.TSQL.Base.TokenId.True);
			if (check)
			{
				if (!ParseBooleanLiteral(out GenericNode booleanLiteral)) return false;
				constant = booleanLiteral;
			}
			else
			{
				type = GetLookAheadTokenKind();

				switch (type)
				{
					// The parenthesized form wraps the inner expression in a DelegatingExpression.
					// Its range runs from the opening parenthesis (startOffset) to the closing
					// one, so (1 + 2) stays distinguishable from 1 + 2 in the tree.
					case Parser.TSQL.Base.TokenId.OpenParen:
						Advance();
						SqlExpression expression;

						if (!ParseArithmeticExpression(out expression)) return false;

						constant = expression;

						// A missing closing parenthesis fails the whole value even though the
						// inner expression parsed.
						if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen)) return false;

						var enclosedExp = new DelegatingExpression(new TextRange(startOffset, Token.EndOffset));
						enclosedExp.Inner6 = constant;
						constant = enclosedExp;

						break;

					case Parser.TSQL.Base.TokenId.StringLiteral:
						if (!ParseStringLiteral(out QuotedStringLiteral stringLiteral)) return false;
						constant = stringLiteral;
						break;

					default:
						return false;
				}
			}
		}

		// Shared exit for every branch, so a wrapper node also ends at the last consumed token.
		constant.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses one operand for ParseMultiplicativeExpression. Branches are tried in a fixed order:
	/// NULL, UnaryOperandFirstSet, local variable, string, boolean, ODBC brace, DEFAULT, a series
	/// of lookahead predicates, and finally a parenthesized arithmetic expression. The first match
	/// owns the token, so moving a check changes which sub-parser sees a token that several of them
	/// could accept.
	/// </summary>
	private bool ParsePrimaryExpression(out SqlExpression constant)
	{
		constant = null;
		Token token = LookAheadToken;
		TokenId type;
		bool check;
		int startOffset = token.StartOffset;

		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Null)
		{
			Advance();
			token = Token;
			constant = new EmptyTypedNode(token.TextRange);
		}
		else if (UnaryOperandFirstSet[(int)LookAheadToken.Id] != 0)
		{
			if (!ParseUnaryOperand2(out SqlExpression glovalFunction)) return false;
			constant = glovalFunction;
		}
		else
		{
			type = GetLookAheadTokenKind();

			switch (type)
			{
				case Parser.TSQL.Base.TokenId.LocalVar:
					// The local variable is read as raw token text into a SimpleName.
					if (!ParseRawTokenText(out SimpleName localVariableReference)) return false;
					constant = localVariableReference;
					break;

				case Parser.TSQL.Base.TokenId.StringLiteral:
					if (!ParseStringLiteral(out QuotedStringLiteral stringLiteral)) return false;
					constant = stringLiteral;

					// A string literal may carry a COLLATE clause. The collation name is stored in
					// the literal's Inner property rather than in a wrapper node. A COLLATE
					// keyword not followed by an identifier fails the expression.
					if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Collate)
					{
						Advance();
						if (!ParseIdentifier2(out SimpleName collationIdentifier)) return false;
						constant.Inner = collationIdentifier;
					}

					break;

				default:
					type = GetLookAheadTokenKind();
					check = (type == Parser.TSQL.Base.TokenId.False || type == Parser.TSQL.Base.TokenId.True);
					if (check)
					{
						if (!ParseBooleanLiteral(out GenericNode booleanLiteral)) return false;
						constant = booleanLiteral;
					}
					else
					{
						type = GetLookAheadTokenKind();

						switch (type)
						{
							case Parser.TSQL.Base.TokenId.OpenBrace:
								if (!ParseOdbcLiteral(out OdbcExpressionNode odbcLiteral)) return false;
								constant = odbcLiteral;
								break;

							case Parser.TSQL.Base.TokenId.Default:
								if (!ParseNullStatement(out SimpleNode defaultLiteral)) return false;
								constant = defaultLiteral;
								break;

							default:

								// The remaining cases rely on lookahead predicates in this order:
								// a ranking function call, then a system-function token or
								// statement keyword, then a general expression start. Each branch
								// breaks out after its sub-parser, so the parenthesized fallback
								// is reached only when none of them matched.
								if (AheadIsRankingFunctionCall()
									|| BuiltInCallTokens[(int)LookAheadToken.Id] != 0 && AheadTwoIs(Parser.TSQL.Base.TokenId.OpenParen))
								{
									if (!ParseFunctionCallExpression(out TypedNodeBase typedStringLiteral))
										return false;

									constant = typedStringLiteral;
									break;
								}

								if (SystemFunctionFirstSet[(int)LookAheadToken.Id] != 0 || AheadIsStatementKeyword())
								{
									if (!ParseSystemFunctionValue(out WrappedExpressionNode mscGlobVar)) return false;
									constant = mscGlobVar;
									break;
								}

								// A column reference (a name not followed by an opening parenthesis) or a
								// call: ParseNameOperand reads the name and, when "(" follows, the
								// arguments.
								// CASE: the searched form (CASE WHEN ...) or the simple one (CASE input
								// WHEN ...).
								if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Case)
								{
									if (AheadTwoIs(Parser.TSQL.Base.TokenId.When))
									{
										if (!ParseCaseExpression(out ClauseListNode4 searchedCase)) return false;
										constant = searchedCase;
									}
									else
									{
										if (!ParseSimpleCaseExpression(out CaseExpression2 simpleCase)) return false;
										constant = simpleCase;
									}
									break;
								}

								if (AheadIsIdentifier() || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Multiplication
									|| GetLookAheadTokenKind() is Parser.TSQL.Base.TokenId.Coalesce or Parser.TSQL.Base.TokenId.Nullif && AheadTwoIs(Parser.TSQL.Base.TokenId.OpenParen))
								{
									if (!ParseNameOperand(out SqlExpression nameOperand)) return false;
									constant = nameOperand;
									break;
								}

								if (AheadIsExpressionStart())
								{
									if (!ParseQueryOptions(out QueryOptionsNode numericScalarFunction))
										return false;

									constant = numericScalarFunction;
									break;
								}

								// The parenthesized fallback builds the same DelegatingExpression
								// wrapper as ParseValueExpression, spanning both parentheses; inside
								// them a subquery or a whole condition (as the sibling parsers read it).
								if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
								{
									Advance();

									if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Select)
									{
										if (!ParseQueryExpressionClauses(out QueryExpressionNode subquery)) return false;
										constant = subquery;
									}
									else
									{
										if (!ParseBooleanExpression(out SqlExpression expression)) return false;
										constant = expression;
									}

									if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen)) return false;

									var enclosedExp = new DelegatingExpression(new TextRange(startOffset, Token.EndOffset));
									enclosedExp.Inner6 = constant;
									constant = enclosedExp;
									break;
								}

								// No branch matched, and nothing beyond the lookahead has been
								// consumed.
								return false;
						}
					}
					break;
			}
		}

		// Every successful branch ends here, so the returned node, including a wrapper, ends at
		// the last consumed token.
		constant.EndOffset = Token.EndOffset;

		return true;
	}

	/// <summary>
	/// Parses a CONTAINS-style predicate in this order: the keyword at the lookahead (consumed by
	/// Advance), an opening parenthesis, and a column specification chosen by lookahead. Then come
	/// the comma, the search condition, an optional comma with TransferedTerm and a
	/// second condition, and the closing parenthesis. SetFunctionParameterType records which column
	/// form was read: ColumnList, Property, SingleColumn or Star.
	/// </summary>
	private bool ParseContainsClause(out ContainsPredicate query)
	{
		query = new ContainsPredicate(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen)) return false;
		SqlExpression condition;

		// Column-list form reads one or more multipart names, comma separated, inside their own
		// parentheses. An empty list fails because the first name is required.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
		{
			Advance();
			query.SetFunctionParameterType(Parser.TSQL.Base.ContainsFunctionParameterType.ColumnList);

			if (!ParseMultipartName(out FullyQualifiedNameNode columnName)) return false;
			query.Arguments.Add(columnName);

			while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				if (!ParseMultipartName(out columnName)) return false;
				query.Arguments.Add(columnName);
			}

			if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen)) return false;
		}
		else if (AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Tablesample) && AheadTwoIs(Parser.TSQL.Base.TokenId.OpenParen))
		{
			Advance();
			query.SetFunctionParameterType(Parser.TSQL.Base.ContainsFunctionParameterType.Property);
			if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen)) return false;
			if (!ParseIdentifier2(out SimpleName propertyName)) return false;
			query.SearchColumns = propertyName;
			if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Comma)) return false;
			if (!ParseStringLiteral(out QuotedStringLiteral path)) return false;
			query.SearchTerm = path;
			if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen)) return false;
		}
		else if (IdentifierFirstSet[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
		{
			if (!ParseMultipartName(out FullyQualifiedNameNode column)) return false;

			query.Arguments.Add(column);
			query.SetFunctionParameterType(Parser.TSQL.Base.ContainsFunctionParameterType.SingleColumn);
		}
		else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Multiplication)
		{
			if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Multiplication)) return false;
			query.SetFunctionParameterType(Parser.TSQL.Base.ContainsFunctionParameterType.Star);
		}
		else
		{
			return false;
		}

		// All four column forms converge here, and the first search condition is stored in
		// FirstOperand.
		if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Comma)) return false;
		if (!ParseBooleanExpression(out condition)) return false;

		query.FirstOperand = condition;

		// The optional second condition must follow a comma and then LANGUAGE. A
		// comma without that token fails the predicate.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Language)) return false;
			if (!ParseBooleanExpression(out condition)) return false;
			query.SecondOperand = condition;
		}

		if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen)) return false;
		query.EndOffset = Token.EndOffset;

		return true;
	}

	/// <summary>
	/// Parses a FREETEXT-style call into an IndexDefinition2, after consuming the keyword at the
	/// lookahead. Parts are stored by position: the leading multipart name in Owner, the column
	/// expressions in IndexColumns and the search condition in Filegroup. An optional LANGUAGE
	/// argument goes to PartitionScheme and an optional trailing expression to Compression.
	/// </summary>
	private bool ParseContainsTableFunction(out IndexDefinition2 rank)
	{
		rank = new IndexDefinition2(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen)) return false;
		if (!ParseMultipartName(out FullyQualifiedNameNode column)) return false;
		rank.Owner = column;
		if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Comma)) return false;
		SqlExpression cont, searchCondition;

		// Columns are either a parenthesized, comma-separated list of select-column expressions,
		// or a single such expression admitted by any of the listed lookahead tests. Otherwise the
		// call fails before the comma is read.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
		{
			Advance();
			if (!ParseSelectColumnExpression(out AssignmentNode2 featuredCont)) return false;
			rank.IndexColumns.Add(featuredCont);

			while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				if (!ParseSelectColumnExpression(out featuredCont)) return false;
				rank.IndexColumns.Add(featuredCont);
			}

			if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen)) return false;
		}
		else if (ExpressionFirstSet[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() ||
			AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsNamedArgument() ||
			AheadIsCompoundAssignment() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
		{
			if (!ParseSelectColumnExpression(out AssignmentNode2 cont0)) return false;
			rank.IndexColumns.Add(cont0);
		}
		else
		{
			return false;
		}

		if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Comma)) return false;
		if (!ParseBooleanExpression(out searchCondition)) return false;
		rank.Filegroup = searchCondition;

		// After the search condition, a comma introduces either LANGUAGE plus a value with an
		// optional further comma and value, or the trailing value directly. For example, ",
		// LANGUAGE @l, @n" sets PartitionScheme to @l and Compression to @n, while ", @n" sets
		// only Compression.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();

			if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Language)
			{
				Advance();
				if (!ParseBooleanExpression(out SqlExpression language)) return false;
				rank.PartitionScheme = language;

				if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
				{
					Advance();
					if (!ParseBooleanExpression(out SqlExpression topN)) return false;
					rank.Compression = topN;
				}
			}
			else if (ExpressionFirstSet[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() ||
				AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
			{
				if (!ParseBooleanExpression(out SqlExpression topN)) return false;
				rank.Compression = topN;
			}
			else
			{
				return false;
			}
		}

		// The closing parenthesis is required on every path. Compression and PartitionScheme stay
		// unset when their arguments are absent.
		if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen)) return false;
		rank.EndOffset = Token.EndOffset;

		return true;
	}

	/// <summary>
	/// Wraps the single lookahead token in a PlainStatement and consumes it. It never fails, so
	/// callers must have checked the token kind first.
	/// </summary>
	private bool ParseContinueStatement(out PlainStatement allUserFunction)
	{
		allUserFunction = new PlainStatement(LookAheadToken.TextRange);
		Advance();
		allUserFunction.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses a typed three-part call. After the consumed keyword and an opening parenthesis, it
	/// reads a data type into Selector, the comma, and a value expression into WhenValue.
	/// After an optional comma, a third expression goes into ElseValue. A closing parenthesis and
	/// an optional COLLATE clause stored in Inner follow, so the node's range covers the collation
	/// name when one is present.
	/// </summary>
	private bool ParseConvertFunction(out PredicateExpression schemaName)
	{
		schemaName = new PredicateExpression(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen)) return false;
		// The data type must come first: if TryParseDataType fails, the method returns false
		// before any expression is read.
		if (!TryParseDataType(out DataTypeSpec identifier)) return false;
		schemaName.Selector = identifier;
		if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Comma)) return false;
		if (!ParseBooleanExpression(out SqlExpression constant)) return false;
		schemaName.WhenValue = constant;

		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			if (!ParseBooleanExpression(out SqlExpression target)) return false;
			schemaName.ElseValue = target;
		}

		if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen)) return false;

		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Collate)
		{
			Advance();

			if (!ParseIdentifier2(out SimpleName collationIdentifier)) return false;
			schemaName.Inner = collationIdentifier;
		}
		schemaName.EndOffset = Token.EndOffset;

		return true;
	}

	/// <summary>
	/// Routes a CREATE statement to the sub-parser for its object kind. CREATE is consumed here,
	/// and the result's StartOffset is then reset to that keyword, so the statement range always
	/// covers CREATE and any OR ALTER. Returns false on an unknown object keyword or a sub-parser
	/// failure, leaving statement null or partly built.
	/// </summary>
	private bool ParseCreateStatement(out Statement statement)
	{
		statement = null;
		Token token;
		bool orAlterStatus;
		int startOffset;

		token = LookAheadToken;
		startOffset = token.StartOffset;

		Advance();

		orAlterStatus = false;

		// Only the kinds in CreateOrAlterFirstSet may take OR ALTER. For them, an Or token must be
		// followed by Alter, or the statement fails.
		if (CreateOrAlterFirstSet[(int)LookAheadToken.Id] != 0)
		{
			if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Or)
			{
				Advance();
				if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Alter)) return false;

				orAlterStatus = true;
			}

			// Procedure, function, trigger and view share the OR ALTER path, and a token that
			// passed the first-set but is none of these fails. Each of these sub-parsers must
			// return a node deriving from AlterableStatement, because the result is cast to that
			// type to record the OR ALTER flag.
			switch (GetLookAheadTokenKind())
			{
				case Parser.TSQL.Base.TokenId.Proc:
				case Parser.TSQL.Base.TokenId.Procedure:
					if (!ParseCreateProcedure(out CreateProcedureStatement procedure)) return false;
					statement = procedure;
					break;

				case Parser.TSQL.Base.TokenId.Function:
					if (!ParseCreateFunction(out CreateFunctionStatement function)) return false;
					statement = function;
					break;

				case Parser.TSQL.Base.TokenId.Trigger:
					if (!ParseCreateTriggerDefinition(out CreateTriggerStatement trigger)) return false;
					statement = trigger;
					break;

				case Parser.TSQL.Base.TokenId.View:
					if (!ParseCreateView(out CreateViewStatement3 view)) return false;
					statement = view;
					break;

				default:
					return false;
			}

			((AlterableStatement)statement).SetOrAlter(orAlterStatus);
			// Ranges are fixed here and the method returns, so the general dispatch below never
			// sees these four kinds.
			statement.StartOffset = startOffset;
			statement.EndOffset = Token.EndOffset;
			return true;
		}

		// Without OR ALTER, the object keyword is matched here. Single-word kinds leave their
		// keyword for the sub-parser to consume. Multi-word kinds (COLUMN, DATABASE, EVENT,
		// EXTERNAL, FULLTEXT and, further down, PARTITION and SERVER) Advance past the first word
		// and switch on the second.
		switch (GetLookAheadTokenKind())
		{
			case Parser.TSQL.Base.TokenId.Table:
				if (!ParseCreateTable(out CreateTableStatement4 table)) return false;
				statement = table;
				break;

			case Parser.TSQL.Base.TokenId.Aggregate:
				if (!ParseCreateAggregate(out CaseStatement2 aggregate)) return false;
				statement = aggregate;
				break;

			case Parser.TSQL.Base.TokenId.Application:
				if (!ParseCreateApplicationRole(out CreateApplicationRoleStatement application)) return false;
				statement = application;
				break;

			case Parser.TSQL.Base.TokenId.Assembly:
				if (!ParseCreateAssemblyStatement(out CreateAssemblyStatement assembly)) return false;
				statement = assembly;
				break;

			case Parser.TSQL.Base.TokenId.Asymmetric:
				if (!ParseCreateAsymmetricKey(out MergeStatement asymmetricKey)) return false;
				statement = asymmetricKey;
				break;

			case Parser.TSQL.Base.TokenId.Availability:
				if (!ParseCreateAvailabilityGroup(out CompoundStatement4 availabilityGroup)) return false;
				statement = availabilityGroup;
				break;

			case Parser.TSQL.Base.TokenId.Broker:
				if (!ParseCreateBrokerPriority(out ClauseStatement2 broker)) return false;
				statement = broker;
				break;

			case Parser.TSQL.Base.TokenId.Certificate:
				if (!ParseCreateCertificate(out CreateIndexStatement3 certificate)) return false;
				statement = certificate;
				break;

			case Parser.TSQL.Base.TokenId.Column:
				// COLUMN is consumed so that the sub-parser starts at ENCRYPTION or MASTER.
				Advance();

				switch (GetLookAheadTokenKind())
				{
					case Parser.TSQL.Base.TokenId.Encryption:
						if (!ParseCreateColumnEncryptionKey(out WhenStatement cekStatement)) return false;
						statement = cekStatement;
						break;

					case Parser.TSQL.Base.TokenId.Master:
						if (!ParseCreateColumnMasterKey(out NameListStatement columnMasterKeyStatement)) return false;
						statement = columnMasterKeyStatement;
						break;

					default:
						return false;
				}
				break;

			case Parser.TSQL.Base.TokenId.Contract:
				if (!ParseCreateContractStatement(out TwoChildStatement contract)) return false;
				statement = contract;
				break;

			case Parser.TSQL.Base.TokenId.Credential:
				if (!ParseCreateCredential(out BinaryStatement credentialStatement)) return false;
				statement = credentialStatement;
				break;

			case Parser.TSQL.Base.TokenId.Cryptographic:
				if (!ParseCreateCryptographicProvider(out PairStatement3 cryptoProvider)) return false;
				statement = cryptoProvider;
				break;

			case Parser.TSQL.Base.TokenId.Database:
				Advance();

				switch (GetLookAheadTokenKind())
				{
					case Parser.TSQL.Base.TokenId.Audit:
						if (!ParseCreateDatabaseAuditSpecification(out CreateQueueStatementNode databaseAuditSpec)) return false;
						statement = databaseAuditSpec;
						break;

					case Parser.TSQL.Base.TokenId.Encryption:
						if (!ParseCreateDatabaseEncryptionKey(out PairStatement4 databaseEncryptionKeyStmnt)) return false;
						statement = databaseEncryptionKeyStmnt;
						break;

					case Parser.TSQL.Base.TokenId.Scoped:
						// SCOPED is consumed here too, so ParseCreateDatabaseScopedCredential
						// starts one token later than the other DATABASE sub-parsers.
						Advance();
						if (!ParseCreateDatabaseScopedCredential(out TripleBodyStatement scopedStatement)) return false;
						statement = scopedStatement;
						break;

					default:
						// Any other identifier after DATABASE is taken as the database name for a
						// plain CREATE DATABASE.
						if (IdentifierFirstSet[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
						{
							if (!ParseCreateDatabase(out ProcedureDefinition2 databaseStatement)) return false;
							statement = databaseStatement;
						}
						else
						{
							return false;
						}
						break;
				}
				break;

			case Parser.TSQL.Base.TokenId.Default:
				if (!ParseCreateDefault(out IdentifierExpressionPair defaultStatement)) return false;
				statement = defaultStatement;
				break;

			case Parser.TSQL.Base.TokenId.Endpoint:
				if (!ParseCreateEndpoint(out TableSourceClause endpoint)) return false;
				statement = endpoint;
				break;

			case Parser.TSQL.Base.TokenId.Event:
				Advance();

				switch (GetLookAheadTokenKind())
				{
					case Parser.TSQL.Base.TokenId.Notification:
						if (!ParseCreateEventNotification(out MultiBlockStatement notification)) return false;
						statement = notification;
						break;

					case Parser.TSQL.Base.TokenId.Session:
						if (!ParseCreateEventSession(out MultiPartStatement session)) return false;
						statement = session;
						break;

					default:
						return false;
				}
				break;

			case Parser.TSQL.Base.TokenId.External:
				Advance();

				switch (GetLookAheadTokenKind())
				{
					case Parser.TSQL.Base.TokenId.Data:
						if (!ParseCreateExternalDataSource(out AlterStatement data)) return false;
						statement = data;
						break;

					case Parser.TSQL.Base.TokenId.File:
						if (!ParseCreateExternalFileFormat(out GroupedItemsStatement file)) return false;
						statement = file;
						break;

					case Parser.TSQL.Base.TokenId.Language:
						if (!ParseCreateExternalLanguage(out CreateExternalLanguageStatement language)) return false;
						statement = language;
						break;

					case Parser.TSQL.Base.TokenId.Library:
						if (!ParseCreateExternalLibrary(out MergeStatementNode library)) return false;
						statement = library;
						break;

					case Parser.TSQL.Base.TokenId.Resource:
						if (!ParseCreateExternalResourcePool(out ListStatementNode2 resourcePool)) return false;
						statement = resourcePool;
						break;

					case Parser.TSQL.Base.TokenId.Table:
						if (!ParseCreateExternalTable(out CreateExternalTableStatement externalTable)) return false;
						statement = externalTable;
						break;

					default:
						return false;
				}
				break;

			case Parser.TSQL.Base.TokenId.Fulltext:
				Advance();

				switch (GetLookAheadTokenKind())
				{
					case Parser.TSQL.Base.TokenId.Catalog:
						if (!ParseCreateFullTextCatalog(out RowSourceStatement fulltextCatalog)) return false;
						statement = fulltextCatalog;
						break;

					case Parser.TSQL.Base.TokenId.Index:
						if (!ParseCreateFullTextIndex(out ExecuteStatement2 fulltextIndex)) return false;
						statement = fulltextIndex;
						break;

					case Parser.TSQL.Base.TokenId.Stoplist:
						if (!ParseCreateFullTextStoplist(out ConditionalStatement5 fulltextStop)) return false;
						statement = fulltextStop;
						break;

					default:
						return false;
				}
				break;

			default:
				// IndexStartSet is tested before the remaining keywords. A token it contains is
				// therefore always parsed as an index definition, even if a case below names it.
				if (IndexStartSet[(int)LookAheadToken.Id] != 0)
				{
					if (!ParseCreateIndex(out IndexDefinition3 function)) return false;
					statement = function;
					break;
				}

				switch (GetLookAheadTokenKind())
				{
					case Parser.TSQL.Base.TokenId.Login:
						if (!ParseCreateLogin(out CreateStatementNode login)) return false;
						statement = login;
						break;

					case Parser.TSQL.Base.TokenId.Master:
						if (!ParseCreateMasterKey(out ExpressionStatement2 masterKeyStatement)) return false;
						statement = masterKeyStatement;
						break;

					case Parser.TSQL.Base.TokenId.Message:
						if (!ParseCreateMessageType(out ThreeOperandStatement messageTypeStatement)) return false;
						statement = messageTypeStatement;
						break;

					case Parser.TSQL.Base.TokenId.Partition:
						Advance();

						switch (GetLookAheadTokenKind())
						{
							case Parser.TSQL.Base.TokenId.Function:
								if (!ParseCreatePartitionFunction(out CompoundStatement3 tableF)) return false;
								statement = tableF;
								break;

							case Parser.TSQL.Base.TokenId.Scheme:
								if (!ParseCreatePartitionScheme(out NameListNode partitionScheme)) return false;
								statement = partitionScheme;
								break;

							default:
								return false;
						}
						break;

					case Parser.TSQL.Base.TokenId.Queue:
						if (!ParseCreateQueue(out CreateTableStatement8 queueStatement)) return false;
						statement = queueStatement;
						break;

					case Parser.TSQL.Base.TokenId.Remote:
						if (!ParseCreateRemoteServiceBinding(out DeclarationStatement remoteService)) return false;
						statement = remoteService;
						break;

					case Parser.TSQL.Base.TokenId.Resource:
						if (!ParseCreateResourcePool(out AlterResourcePoolAffinityStatement resource)) return false;
						statement = resource;
						break;

					case Parser.TSQL.Base.TokenId.Role:
						if (!ParseCreateRole(out TwoBranchStatement role)) return false;
						statement = role;
						break;

					case Parser.TSQL.Base.TokenId.Route:
						if (!ParseCreateRouteDefinition(out MergeStatement3 route)) return false;
						statement = route;
						break;

					case Parser.TSQL.Base.TokenId.Rule:
						if (!ParseCreateRule(out AssignmentNode7 rule)) return false;
						statement = rule;
						break;

					case Parser.TSQL.Base.TokenId.Schema:
						if (!ParseCreateSchema(out TableHintList schemaStatement)) return false;
						statement = schemaStatement;
						break;

					case Parser.TSQL.Base.TokenId.Search:
						if (!ParseCreateSearchPropertyList(out AssignmentStatement2 search)) return false;
						statement = search;
						break;

					case Parser.TSQL.Base.TokenId.Security:
						if (!ParseCreateSecurityPolicy(out CompoundStatement security)) return false;
						statement = security;
						break;

					case Parser.TSQL.Base.TokenId.Selective:
						if (!ParseCreateSelectiveXmlIndex(out CreateSelectiveXmlIndexStatement selectiveXmlIndex)) return false;
						statement = selectiveXmlIndex;
						break;

					case Parser.TSQL.Base.TokenId.Sequence:
						if (!ParseCreateSequence(out CreateSequenceStatement2 sequence)) return false;
						statement = sequence;
						break;

					case Parser.TSQL.Base.TokenId.Server:
						Advance();

						switch (GetLookAheadTokenKind())
						{
							case Parser.TSQL.Base.TokenId.Audit:
								// After SERVER AUDIT, SPECIFICATION selects
								// the audit specification parser and a plain identifier selects
								// the audit parser. Both sub-parsers start after AUDIT, which is
								// consumed here.
								Advance();
								if (AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Specification))
								{
									if (!ParseCreateServerAuditSpecification(out MergeStatement6 auditSpecStatement)) return false;
									statement = auditSpecStatement;
								}
								else if (AheadIsIdentifier())
								{
									if (!ParseCreateServerAudit(out CreateServerAuditStatement auditStatement)) return false;
									statement = auditStatement;
								}
								else
								{
									return false;
								}
								break;

							case Parser.TSQL.Base.TokenId.Role:
								if (!ParseCreateServerRole(out PairedExpressionNode roleStatement)) return false;
								statement = roleStatement;
								break;

							default:
								return false;
						}
						break;

					case Parser.TSQL.Base.TokenId.Service:
						if (!ParseCreateService(out TsqlListStatement service)) return false;
						statement = service;
						break;

					// A second Create token right after CREATE is handed to
					// ParseCreateGenericStatement.
					case Parser.TSQL.Base.TokenId.Create:
						if (!ParseCreateGenericStatement(out CreateGenericStatement aggregateIndexStatement)) return false;
						statement = aggregateIndexStatement;
						break;

					case Parser.TSQL.Base.TokenId.Statistics:
						if (!ParseCreateStatistics(out TableDefinitionStatement2 statisticsStatement)) return false;
						statement = statisticsStatement;
						break;

					case Parser.TSQL.Base.TokenId.Symmetric:
						if (!ParseCreateSymmetricKey(out CaseStatement symmetricKey)) return false;
						statement = symmetricKey;
						break;

					case Parser.TSQL.Base.TokenId.Synonym:
						if (!ParseCreateSynonym(out CreateSynonymStatement synonym)) return false;
						statement = synonym;
						break;

					case Parser.TSQL.Base.TokenId.Type:
						if (!ParseCreateType(out AlterColumnStatement udttStatement)) return false;
						statement = udttStatement;
						break;

					case Parser.TSQL.Base.TokenId.User:
						if (!ParseCreateUser(out CreateUserTypeStatement userStatement)) return false;
						statement = userStatement;
						break;

					case Parser.TSQL.Base.TokenId.Workload:
						if (!ParseCreateWorkloadGroup(out MultiPartStatement3 workloadGroup)) return false;
						statement = workloadGroup;
						break;

					default:
						// The XML schema collection form needs two tokens of lookahead
						// (XmlKeyword, then SchemaKeyword). It is checked before the Primary or
						// Xml test that routes to ParseCreateXmlIndex.
						if (AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Xml, Parser.TSQL.Base.TokenId.Schema))
						{
							if (!ParseCreateXmlSchemaCollection(out ControlStatement xmlSchemeString)) return false;
							statement = xmlSchemeString;
						}
						else
						{
							TokenId type = GetLookAheadTokenKind();
							bool primxml = (type == Parser.TSQL.Base.TokenId.Primary || type == Parser.TSQL.Base.TokenId.Xml);
							if (primxml)
							{
								if (!ParseCreateXmlIndex(out LoopStatement indexStatement)) return false;
								statement = indexStatement;
							}
							else
							{
								return false;
							}
						}
						break;
				}
				break;
		}

		// All branches without OR ALTER end here. The sub-parser's own start is replaced by the
		// CREATE keyword's offset.
		statement.StartOffset = startOffset;
		statement.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads a column name as raw token text into Operand, then a required data type into Pattern.
	/// No keyword is consumed first, so the node begins at the name token.
	/// </summary>
	private bool ParseCreateFullTextColumnStatement(out LikePredicate synonym)
	{
		synonym = new LikePredicate(LookAheadToken.TextRange);
		if (!ParseRawTokenText(out SimpleName schemaLv)) return false;
		synonym.Operand = schemaLv;
		if (!TryParseDataType(out DataTypeSpec identifier)) return false;
		synonym.Pattern = identifier;
		synonym.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses a value list for a column encryption key. Advance consumes the token that opens the
	/// list, then one or more comma-separated values are added to Statements in source order, and a
	/// closing parenthesis ends the list. An empty list fails because the first value is required.
	/// </summary>
	private bool ParseColumnEncryptionKeyValues(out StatementBlock4 asymmetricKeyOptions)
	{
		asymmetricKeyOptions = new StatementBlock4(LookAheadToken.TextRange);
		Advance();
		if (!ParseColumnEncryptionKeyValue(out ColumnEncryptionKeySubItem akOption)) return false;
		asymmetricKeyOptions.Statements.Add(akOption);

		while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			if (!ParseColumnEncryptionKeyValue(out akOption)) return false;
			asymmetricKeyOptions.Statements.Add(akOption);
		}

		if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen)) return false;
		asymmetricKeyOptions.EndOffset = Token.EndOffset;

		return true;
	}

	/// <summary>
	/// Reads one keyword-value entry, where the keyword picks both the sub-item type and the part
	/// that is filled. COLUMN_MASTER_KEY puts an identifier in PrimaryPart, ALGORITHM puts a quoted
	/// string in SecondaryPart, and ENCRYPTED_VALUE puts a text literal in TertiaryPart. Each entry
	/// fills exactly one part, and the equals sign must sit between the keyword and its
	/// value.
	/// </summary>
	private bool ParseColumnEncryptionKeyValue(out ColumnEncryptionKeySubItem asymmetricKeyOption)
	{
		asymmetricKeyOption = new ColumnEncryptionKeySubItem(LookAheadToken.TextRange);

		// Any other keyword fails without being consumed, which also makes
		// ParseColumnEncryptionKeyValues return false.
		switch (GetLookAheadTokenKind())
		{
			case Parser.TSQL.Base.TokenId.Column_Master_Key:
				Advance();
				asymmetricKeyOption.SetSubItemType(CreateColumnEncryptionKeySubItemType.ColumnMasterKey);
				if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;
				if (!ParseIdentifier2(out SimpleName cmk)) return false;
				asymmetricKeyOption.PrimaryPart = cmk;
				break;

			case Parser.TSQL.Base.TokenId.Algorithm:
				Advance();
				asymmetricKeyOption.SetSubItemType(CreateColumnEncryptionKeySubItemType.ColumnMasterKeAlgorithm);
				if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;
				if (!ParseStringLiteral(out QuotedStringLiteral algorithm)) return false;
				asymmetricKeyOption.SecondaryPart = algorithm;
				break;

			case Parser.TSQL.Base.TokenId.Encrypted_Value:
				Advance();
				asymmetricKeyOption.SetSubItemType(CreateColumnEncryptionKeySubItemType.EncryptedValue);
				if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality)) return false;
				if (!ParseTextLiteral(out NamedNode3 binLiteral)) return false;
				asymmetricKeyOption.TertiaryPart = binLiteral;
				break;

			default:
				return false;
		}

		asymmetricKeyOption.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses a contract definition after Advance consumes its keyword. The contract name goes to
	/// LeftOperand and an optional AUTHORIZATION owner to RightOperand. Then comes a parenthesized,
	/// comma-separated list of at least one message entry, each read by ParseContractMessage and
	/// added to ListItems in source order.
	/// </summary>
	private bool ParseCreateContractStatement(out TwoChildStatement contract)
	{
		contract = new TwoChildStatement(LookAheadToken.TextRange);
		Advance();
		if (!ParseIdentifier2(out SimpleName contractName)) return false;
		contract.LeftOperand = contractName;

		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Authorization)
		{
			Advance();
			if (!ParseIdentifier2(out SimpleName authorizedServicBroker)) return false;
			contract.RightOperand = authorizedServicBroker;
		}

		// The message list is mandatory, so a missing opening parenthesis or an empty list fails
		// the whole statement.
		if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen)) return false;
		if (!ParseContractMessage(out UnaryNode onIdent)) return false;
		contract.ListItems.Add(onIdent);
		while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			if (!ParseContractMessage(out onIdent)) return false;
			contract.ListItems.Add(onIdent);
		}

		if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen)) return false;
		contract.EndOffset = Token.EndOffset;
		return true;
	}
}
