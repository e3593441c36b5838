/*
 * Parses T-SQL expressions by precedence climbing and reads single KEYWORD = value options for
 * external file formats, external libraries and external resource pools. ParseExpression takes a
 * minimum binding level, reads one operand, and then keeps absorbing operators whose level is at
 * least that minimum, recursing for each right operand at a tighter level. The
 * ParseExpressionPrecedence wrappers are fixed entry points into that recursion. The option
 * parsers each consume exactly one option and store its value in a node property chosen by the
 * keyword, and ParseFileOptionList loops ParseExternalFileOption over a comma-separated list.
 * Everything shares the token cursor (LookAheadToken, Token, Advance), and a false result leaves
 * tokens already advanced past unconsumed by nothing here.
 */
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
	/// <summary>
	/// Levels are 7 for a signed operand, 6 for * / %, 5 for + - &amp; | ^, 4 for comparisons, 3
	/// for BETWEEN/IN/LIKE with optional NOT, 2 for prefix NOT and 1 for AND; a higher level binds
	/// tighter. Trace of "a + b * c AND d" at level 1: a is read, + (5) recurses at 6 for b, * (6)
	/// recurses at 7 for c, AND (1) is below 6 so b * c returns, then AND builds ((a + (b * c)) AND
	/// d).
	/// </summary>
	bool ParseExpression(int bindingPower, out SqlExpression expression)
	{
		// Stays null on every false return, so callers must check the result before using the
		// tree.
		expression = null;

		// Every node built in this call starts here, including the operator nodes made in the
		// loop, so a binary node's range covers its left operand.
		int startOffset = LookAheadToken.StartOffset;

		SqlExpression leftExpression;

		// Prefix NOT is only admitted when the caller allows level 2 or lower. Its operand is
		// parsed at level 3, so it takes comparisons and BETWEEN/IN/LIKE but stops before AND: at
		// level 1, "NOT a = 1 AND b" becomes ((NOT (a = 1)) AND b).
		if (bindingPower <= 2
			&& GetLookAheadTokenKind() == TokenId.Not)
		{
			SqlExpression notExpression = null;
			if (GetLookAheadTokenKind() == TokenId.Not)
			{
				Advance();
				if (!ParseExpression(3, out notExpression))
					return false;

				// The negated operand is held in WrapperNode10.Inner5, spanning from the NOT
				// keyword.
				leftExpression =
					new WrapperNode10(RangeFrom(startOffset))
					{
						Inner5 = notExpression,
					};
			}
			else if (GetLookAheadTokenKind() == TokenId.Dot
				|| GetLookAheadTokenKind() == TokenId.HexIntegerLiteral
				|| GetLookAheadTokenKind() == TokenId.LocalVar
				|| GetLookAheadTokenKind() == TokenId.MoneyLiteral
				|| GetLookAheadTokenKind() == TokenId.OpenBrace
				|| GetLookAheadTokenKind() == TokenId.OpenParen
				|| GetLookAheadTokenKind() == TokenId.StringLiteral
				|| GetLookAheadTokenKind() == TokenId.TempVar
				|| GetLookAheadTokenKind() == TokenId.Addition
				|| GetLookAheadTokenKind() == TokenId.BitwiseNot
				|| GetLookAheadTokenKind() == TokenId.IntegerLiteral
				|| GetLookAheadTokenKind() == TokenId.Multiplication
				|| GetLookAheadTokenKind() == TokenId.RealLiteral
				|| GetLookAheadTokenKind() == TokenId.Subtraction
				|| GetLookAheadTokenKind() == TokenId.Case
				|| GetLookAheadTokenKind() == TokenId.Current_Timestamp
				|| GetLookAheadTokenKind() == TokenId.Current_User
				|| GetLookAheadTokenKind() == TokenId.Null
				|| GetLookAheadTokenKind() == TokenId.Session_User
				|| GetLookAheadTokenKind() == TokenId.System_User
				|| GetLookAheadTokenKind() == TokenId.User
				|| AheadIsIdentifier()
				|| AheadIsTableFunctionCall()
				|| AheadIsExpressionStart()
				|| AheadIsStatementKeyword()
				|| AheadIsRankingFunctionCall())
			{
				SqlExpression prefixExpression;
				if (!ParseExpression(3, out prefixExpression))
					return false;

				leftExpression = prefixExpression;
				leftExpression.EndOffset = Token.EndOffset;
			}
			else
			{
				return false;
			}
		}
		else if (bindingPower <= 7
			&& (GetLookAheadTokenKind() == TokenId.Addition
				|| GetLookAheadTokenKind() == TokenId.BitwiseNot
				|| GetLookAheadTokenKind() == TokenId.Subtraction))
		{
			// A leading +, - or ~ binds only to the signed operand or primary that follows, never
			// to a later binary operator. "-a * b" becomes ((-a) * b), because the operator loop
			// below runs at the caller's level, not at 7.
			SqlExpression leftInParenthesis = null;
			SqlExpression expressionInParenthesis = null;
			SqlExpression operand = null;

			if (GetLookAheadTokenKind() == TokenId.Addition
				|| GetLookAheadTokenKind() == TokenId.BitwiseNot
				|| GetLookAheadTokenKind() == TokenId.Subtraction)
			{
				// Invalid is only a starting value; the guard above admits just the three sign
				// tokens handled by the switch.
				UnaryOperatorType unaryOperatorType = UnaryOperatorType.Invalid;
				switch (GetLookAheadTokenKind())
				{
					case TokenId.Addition:
						Advance();
						unaryOperatorType = UnaryOperatorType.Positive;
						break;

					case TokenId.Subtraction:
						Advance();
						unaryOperatorType = UnaryOperatorType.Negative;
						break;

					case TokenId.BitwiseNot:
						Advance();
						unaryOperatorType = UnaryOperatorType.BitwiseNot;
						break;

					default:
						return false;
				}

				// A second sign in a row recurses at level 7. Every loop operator has level 6 or
				// less, so that call returns only the next signed operand, and "- -x" yields two
				// nested unary nodes with the outer one built here.
				if (GetLookAheadTokenKind() == TokenId.Addition
				|| GetLookAheadTokenKind() == TokenId.BitwiseNot
				|| GetLookAheadTokenKind() == TokenId.Subtraction)
				{
					if (!ParseExpression(7, out expressionInParenthesis))
						return false;

					UnaryExpression3 nestedUnaryExpression =
						new UnaryExpression3(RangeFrom(startOffset))
						{
							Operand = expressionInParenthesis
						};
					nestedUnaryExpression.SetOperatorType(unaryOperatorType);
					leftInParenthesis = nestedUnaryExpression;
				}
				else if (GetLookAheadTokenKind() == TokenId.Dot
					|| GetLookAheadTokenKind() == TokenId.HexIntegerLiteral
					|| GetLookAheadTokenKind() == TokenId.LocalVar
					|| GetLookAheadTokenKind() == TokenId.MoneyLiteral
					|| GetLookAheadTokenKind() == TokenId.OpenBrace
					|| GetLookAheadTokenKind() == TokenId.OpenParen
					|| GetLookAheadTokenKind() == TokenId.StringLiteral
					|| GetLookAheadTokenKind() == TokenId.TempVar
					|| GetLookAheadTokenKind() == TokenId.IntegerLiteral
					|| GetLookAheadTokenKind() == TokenId.Multiplication
					|| GetLookAheadTokenKind() == TokenId.RealLiteral
					|| GetLookAheadTokenKind() == TokenId.Case
					|| GetLookAheadTokenKind() == TokenId.Current_Timestamp
					|| GetLookAheadTokenKind() == TokenId.Current_User
					|| GetLookAheadTokenKind() == TokenId.Null
					|| GetLookAheadTokenKind() == TokenId.Session_User
					|| GetLookAheadTokenKind() == TokenId.System_User
					|| GetLookAheadTokenKind() == TokenId.User
					|| AheadIsIdentifier()
					|| AheadIsTableFunctionCall()
					|| AheadIsExpressionStart()
					|| AheadIsStatementKeyword()
					|| AheadIsRankingFunctionCall())
				{
					// With no further sign, the operand is a single primary, read by
					// TryParsePrimary.
					if (!TryParsePrimary(out operand))
						return false;

					UnaryExpression3 primaryUnaryExpression =
						new UnaryExpression3(RangeFrom(startOffset))
						{
							Operand = operand
						};
					primaryUnaryExpression.SetOperatorType(unaryOperatorType);
					leftInParenthesis = primaryUnaryExpression;
				}
				else
				{
					return false;
				}
			}
			else if (GetLookAheadTokenKind() == TokenId.Dot
				|| GetLookAheadTokenKind() == TokenId.HexIntegerLiteral
				|| GetLookAheadTokenKind() == TokenId.LocalVar
				|| GetLookAheadTokenKind() == TokenId.MoneyLiteral
				|| GetLookAheadTokenKind() == TokenId.OpenBrace
				|| GetLookAheadTokenKind() == TokenId.OpenParen
				|| GetLookAheadTokenKind() == TokenId.StringLiteral
				|| GetLookAheadTokenKind() == TokenId.TempVar
				|| GetLookAheadTokenKind() == TokenId.IntegerLiteral
				|| GetLookAheadTokenKind() == TokenId.Multiplication
				|| GetLookAheadTokenKind() == TokenId.RealLiteral
				|| GetLookAheadTokenKind() == TokenId.Case
				|| GetLookAheadTokenKind() == TokenId.Current_Timestamp
				|| GetLookAheadTokenKind() == TokenId.Current_User
				|| GetLookAheadTokenKind() == TokenId.Null
				|| GetLookAheadTokenKind() == TokenId.Session_User
				|| GetLookAheadTokenKind() == TokenId.System_User
				|| GetLookAheadTokenKind() == TokenId.User
				|| AheadIsIdentifier()
				|| AheadIsTableFunctionCall()
				|| AheadIsExpressionStart()
				|| AheadIsStatementKeyword()
				|| AheadIsRankingFunctionCall())
			{
				SqlExpression leftInPrimaryExpression;
				if (!TryParsePrimary(out leftInPrimaryExpression))
					return false;

				leftInParenthesis = leftInPrimaryExpression;
				leftInParenthesis.EndOffset = Token.EndOffset;
			}
			else
			{
				return false;
			}

			leftExpression = leftInParenthesis;
		}
		else if (!TryParsePrimary(out leftExpression))
		{
			// Without an admitted NOT or sign, the operand must be a primary, and failing to read
			// one fails the whole expression.
			return false;
		}

		// All three start paths meet here with the operand's end set to the last consumed token
		// before any operator is examined.
		leftExpression.EndOffset = Token.EndOffset;

		// Each pass absorbs one operator at or above bindingPower and makes the tree built so far
		// that operator's left operand, which gives left-to-right grouping within a level.
		while (true)
		{
			int newBindingPower;
			// Infix NOT gets level 3 because here it can only introduce NOT BETWEEN, NOT IN or NOT
			// LIKE. Level 2 is never produced, so it only gates prefix NOT. The tokens handled as
			// *= and =* are ranked with the comparisons.
			switch (GetLookAheadTokenKind())
			{
				case TokenId.Division:
				case TokenId.Multiplication:
				case TokenId.PercentageSign:
					newBindingPower = 6;
					break;
				case TokenId.Addition:
				case TokenId.BitwiseAnd:
				case TokenId.BitwiseOr:
				case TokenId.BitwiseXor:
				case TokenId.Subtraction:
					newBindingPower = 5;
					break;
				case TokenId.AssignmentMultiplication:
				case TokenId.Equality:
				case TokenId.GreaterThan:
				case TokenId.GreaterThanOrEqual:
				case TokenId.Inequality:
				case TokenId.LessThan:
				case TokenId.LessThanOrEqual:
				case TokenId.MultiplicationAssignment:
				case TokenId.NotGreaterThan:
				case TokenId.NotLessThan:
					newBindingPower = 4;
					break;
				case TokenId.Between:
				case TokenId.In:
				case TokenId.Is:
				case TokenId.Like:
				case TokenId.Not:
					newBindingPower = 3;
					break;
				case TokenId.And:
					newBindingPower = 1;
					break;
				default:
					newBindingPower = 0;
					break;
			}

			// Level 0 marks a token that is not an operator (a closing parenthesis, comma or
			// keyword) and ends the expression. A lower level is left unconsumed for an outer
			// call, which is what lets tighter operators group first.
			if (newBindingPower == 0
				|| newBindingPower < bindingPower)
				break;

			switch (newBindingPower)
			{
				case 6:
					{
						SqlExpression multOrDivOrRemRightExpression;
						SqlExpression multOrDivOrRemLeftExpression;

						// The right operand is parsed at level 7, so it is one primary or signed
						// operand. "a / b / c" therefore takes two loop passes and gives ((a / b)
						// / c).
						multOrDivOrRemLeftExpression = leftExpression;

						OperatorType multOrDivOrRemBinExpressionType;
						switch (GetLookAheadTokenKind())
						{
							case TokenId.Multiplication:
								Advance();
								multOrDivOrRemBinExpressionType = OperatorType.Multiplication;
								break;
							case TokenId.Division:
								Advance();
								multOrDivOrRemBinExpressionType = OperatorType.Division;
								break;
							case TokenId.PercentageSign:
								Advance();
								multOrDivOrRemBinExpressionType = OperatorType.Modulo;
								break;
							default:
								return false;
						}

						// The node is created before its right operand is read, and its end is
						// corrected once that operand has been consumed.
						BinaryExpression2 multOrDivOrRemBinExpression =
							new BinaryExpression2(RangeFrom(startOffset));
						multOrDivOrRemBinExpression.SetOperatorType(multOrDivOrRemBinExpressionType);
						multOrDivOrRemBinExpression.Left = multOrDivOrRemLeftExpression;

						if (!ParseExpression(7, out multOrDivOrRemRightExpression))
							return false;

						multOrDivOrRemBinExpression.Right = multOrDivOrRemRightExpression;

						multOrDivOrRemLeftExpression = multOrDivOrRemBinExpression;
						multOrDivOrRemLeftExpression.EndOffset = Token.EndOffset;

						leftExpression = multOrDivOrRemLeftExpression;

						break;
					}

				case 5:
					{
						SqlExpression plusOrMinOrBitAndOrBitOrOrBitXorRightExpression;
						SqlExpression plusOrMinOrBitAndOrBitOrOrBitXorLeftExpression;

						OperatorType plusOrMinOrBitAndOrBitOrOrBitXorBinExpressionType;

						// The right operand is parsed at level 6. It pulls in * / % but not
						// another level-5 operator, so "a + b * c" becomes (a + (b * c)) and "a -
						// b + c" becomes ((a - b) + c).
						plusOrMinOrBitAndOrBitOrOrBitXorLeftExpression = leftExpression;

						// Bitwise & | ^ share the level of + and -, so "a & b + c" groups as ((a &
						// b) + c).
						switch (GetLookAheadTokenKind())
						{
							case TokenId.Addition:
								Advance();
								plusOrMinOrBitAndOrBitOrOrBitXorBinExpressionType = OperatorType.Addition;
								break;
							case TokenId.Subtraction:
								Advance();
								plusOrMinOrBitAndOrBitOrOrBitXorBinExpressionType = OperatorType.Subtraction;
								break;
							case TokenId.BitwiseAnd:
								Advance();
								plusOrMinOrBitAndOrBitOrOrBitXorBinExpressionType = OperatorType.BitwiseAnd;
								break;
							case TokenId.BitwiseOr:
								Advance();
								plusOrMinOrBitAndOrBitOrOrBitXorBinExpressionType = OperatorType.BitwiseOr;
								break;
							case TokenId.BitwiseXor:
								Advance();
								plusOrMinOrBitAndOrBitOrOrBitXorBinExpressionType = OperatorType.BitwiseXor;
								break;
							default:
								return false;
						}

						BinaryExpression2 plusOrMinOrBitAndOrBitOrOrBitXorBinExpression =
							new BinaryExpression2(RangeFrom(startOffset));
						plusOrMinOrBitAndOrBitOrOrBitXorBinExpression.SetOperatorType(plusOrMinOrBitAndOrBitOrOrBitXorBinExpressionType);
						plusOrMinOrBitAndOrBitOrOrBitXorBinExpression.Left = plusOrMinOrBitAndOrBitOrOrBitXorLeftExpression;

						if (!ParseExpression(6, out plusOrMinOrBitAndOrBitOrOrBitXorRightExpression))
							return false;

						plusOrMinOrBitAndOrBitOrOrBitXorBinExpression.Right = plusOrMinOrBitAndOrBitOrOrBitXorRightExpression;

						plusOrMinOrBitAndOrBitOrOrBitXorLeftExpression = plusOrMinOrBitAndOrBitOrOrBitXorBinExpression;
						plusOrMinOrBitAndOrBitOrOrBitXorLeftExpression.EndOffset = Token.EndOffset;

						leftExpression = plusOrMinOrBitAndOrBitOrOrBitXorLeftExpression;

						break;
					}

				case 4:
					{
						SqlExpression comparisonRightExpression;

						OperatorType comparisonType;
						QuantifiedComparisonType quantifiedType;

						// Holds the left operand for each comparison built in the do-while; after
						// each pass it becomes the comparison just built.
						SqlExpression originalLeftExpression = leftExpression;

						bool readOperator;
						do
						{
							switch (GetLookAheadTokenKind())
							{
								case TokenId.Equality:
									Advance();
									comparisonType = OperatorType.Equality;
									break;

								case TokenId.GreaterThan:
									Advance();
									comparisonType = OperatorType.GreaterThan;
									break;

								case TokenId.LessThan:
									Advance();
									comparisonType = OperatorType.LessThan;
									break;

								case TokenId.GreaterThanOrEqual:
									Advance();
									comparisonType = OperatorType.GreaterThanOrEqual;
									break;

								case TokenId.LessThanOrEqual:
									Advance();
									comparisonType = OperatorType.LessThanOrEqual;
									break;

								case TokenId.Inequality:
									Advance();
									comparisonType = OperatorType.Inequality;
									break;

								case TokenId.NotGreaterThan:
									Advance();
									comparisonType = OperatorType.NotGreaterThan;
									break;

								case TokenId.NotLessThan:
									Advance();
									comparisonType = OperatorType.NotLessThan;
									break;

								// *= and =* are read as comparisons with the OldStyleLeftJoin and
								// OldStyleRightJoin operator types.
								case TokenId.MultiplicationAssignment:
									Advance();
									comparisonType = OperatorType.OldStyleLeftJoin;
									break;

								case TokenId.AssignmentMultiplication:
									Advance();
									comparisonType = OperatorType.OldStyleRightJoin;
									break;

								default:
									return false;
							}

							BinaryExpression2 comparisonExpression =
								new BinaryExpression2(RangeFrom(startOffset));
							comparisonExpression.SetOperatorType(comparisonType);
							comparisonExpression.Left = originalLeftExpression;

							// A right side that starts like an expression is parsed at level 4. It
							// takes arithmetic and any comparison right after it, and stops at
							// BETWEEN, IN, LIKE, NOT and AND.
							if (GetLookAheadTokenKind() == TokenId.Dot
								|| GetLookAheadTokenKind() == TokenId.HexIntegerLiteral
								|| GetLookAheadTokenKind() == TokenId.LocalVar
								|| GetLookAheadTokenKind() == TokenId.MoneyLiteral
								|| GetLookAheadTokenKind() == TokenId.OpenBrace
								|| GetLookAheadTokenKind() == TokenId.OpenParen
								|| GetLookAheadTokenKind() == TokenId.StringLiteral
								|| GetLookAheadTokenKind() == TokenId.TempVar
								|| GetLookAheadTokenKind() == TokenId.Addition
								|| GetLookAheadTokenKind() == TokenId.BitwiseNot
								|| GetLookAheadTokenKind() == TokenId.IntegerLiteral
								|| GetLookAheadTokenKind() == TokenId.Multiplication
								|| GetLookAheadTokenKind() == TokenId.RealLiteral
								|| GetLookAheadTokenKind() == TokenId.Subtraction
								|| GetLookAheadTokenKind() == TokenId.Case
								|| GetLookAheadTokenKind() == TokenId.Current_Timestamp
								|| GetLookAheadTokenKind() == TokenId.Current_User
								|| GetLookAheadTokenKind() == TokenId.Null
								|| GetLookAheadTokenKind() == TokenId.Session_User
								|| GetLookAheadTokenKind() == TokenId.System_User
								|| GetLookAheadTokenKind() == TokenId.User
								|| AheadIsIdentifier()
								|| AheadIsTableFunctionCall()
								|| AheadIsExpressionStart()
								|| AheadIsStatementKeyword()
								|| AheadIsRankingFunctionCall())
							{
								if (!ParseExpression(5, out comparisonRightExpression))
									return false;

								comparisonExpression.Right = comparisonRightExpression;

								originalLeftExpression = comparisonExpression;
								originalLeftExpression.EndOffset = Token.EndOffset;
							}
							else if (GetLookAheadTokenKind() == TokenId.All
								|| GetLookAheadTokenKind() == TokenId.Any
								|| GetLookAheadTokenKind() == TokenId.Some)
							{
								quantifiedType = QuantifiedComparisonType.Invalid;
								if (GetLookAheadTokenKind() == TokenId.All)
								{
									Advance();
									quantifiedType = QuantifiedComparisonType.All;
								}
								else if (GetLookAheadTokenKind() == TokenId.Any
									|| GetLookAheadTokenKind() == TokenId.Some)
								{
									switch (GetLookAheadTokenKind())
									{
										case TokenId.Any:
											Advance();
											break;
										case TokenId.Some:
											Advance();
											break;
										default:
											return false;
									}
									quantifiedType = QuantifiedComparisonType.Some;
								}
								else
								{
									return false;
								}

								QuantifiedComparison subqueryExpression =
									new QuantifiedComparison(RangeFrom(startOffset))
									{
										Operand = originalLeftExpression
									};
								subqueryExpression.SetComparisonType(quantifiedType);
								// The subquery must be in parentheses; ParseQuerySpecificationTail
								// reads the query between them.
								if (!TryConsumeToken(TokenId.OpenParen))
									return false;

								QueryExpressionNode subquery;
								if (!ParseQuerySpecificationTail(out subquery))
									return false;

								subqueryExpression.Subquery = subquery;
								if (!TryConsumeToken(TokenId.CloseParen))
									return false;

								comparisonExpression.Right = subqueryExpression;

								originalLeftExpression = comparisonExpression;
								originalLeftExpression.EndOffset = Token.EndOffset;
							}
							else
							{
								return false;
							}

							// Repeats while a comparison operator follows the right side, which
							// is read at level 5 and so leaves it here. Each new
							// comparison takes the previous one as its Left.
							switch (GetLookAheadTokenKind())
							{
								case TokenId.MultiplicationAssignment:
								case TokenId.AssignmentMultiplication:
								case TokenId.Equality:
								case TokenId.GreaterThan:
								case TokenId.GreaterThanOrEqual:
								case TokenId.Inequality:
								case TokenId.LessThan:
								case TokenId.LessThanOrEqual:
								case TokenId.NotGreaterThan:
								case TokenId.NotLessThan:
									readOperator = true;
									break;
								default:
									readOperator = false;
									break;
							}
						} while (readOperator);

						leftExpression = originalLeftExpression;
						break;
					}

				case 3:
					{
						SqlExpression lowerBound = null;
						SqlExpression secondOperand = null;
						QuotedStringLiteral escapeLiteral = null;

						// Starts as the tree so far; each of BETWEEN, LIKE and IN wraps it as the
						// tested value.
						SqlExpression booleanLeftExpression = leftExpression;

						// IS [NOT] NULL: the tested value in Operand and NOT as the negated flag of
						// a NotExpression2, as AstConverter and the printer read it.
						if (GetLookAheadTokenKind() == TokenId.Is)
						{
							Advance();
							NotExpression2 isNull = new NotExpression2(RangeFrom(startOffset))
							{
								Operand = booleanLeftExpression
							};
							isNull.SetNegated(TryConsumeToken(TokenId.Not));
							if (!TryConsumeToken(TokenId.Null))
								return false;
							booleanLeftExpression = isNull;
						}
						else if (GetLookAheadTokenKind() == TokenId.Between
							|| GetLookAheadTokenKind() == TokenId.In
							|| GetLookAheadTokenKind() == TokenId.Like
							|| GetLookAheadTokenKind() == TokenId.Not)
						{
							// A NOT here only negates the predicate that follows; NOT before
							// anything other than BETWEEN, LIKE or IN fails at the default case.
							bool hasNot = false;
							if (GetLookAheadTokenKind() == TokenId.Not)
							{
								Advance();
								hasNot = true;
							}

							switch (GetLookAheadTokenKind())
							{
								case TokenId.Between:
									Advance();
									// Both bounds are parsed at level 4, so the AND keyword (level
									// 1) ends the lower bound, and a later AND ends the upper
									// bound and is left to the loop: "x BETWEEN 1 AND 5 AND y"
									// becomes ((x BETWEEN 1 AND 5) AND y).
									if (!ParseExpression(4, out lowerBound))
										return false;

									if (!TryConsumeToken(TokenId.And))
										return false;

									if (!ParseExpression(4, out secondOperand))
										return false;

									// The tested value goes in Condition, the lower bound in
									// ThenBranch and the upper bound in ElseBranch.
									TernaryExpression betweenExpression =
										new TernaryExpression(RangeFrom(startOffset))
										{
											Condition = booleanLeftExpression,
											ThenBranch = lowerBound,
											ElseBranch = secondOperand
										};
									betweenExpression.SetNegated(hasNot);
									booleanLeftExpression = betweenExpression;

									break;

								case TokenId.Like:
									Advance();
									// The pattern is parsed at level 2. It stops at AND but
									// accepts arithmetic, comparisons, a nested BETWEEN/IN/LIKE
									// and a prefix NOT.
									if (!ParseExpression(2, out secondOperand))
										return false;

									// ESCAPE is optional and must be followed by a string literal.
									// Without it, Escape stays null.
									if (GetLookAheadTokenKind() == TokenId.Escape)
									{
										Advance();
										if (!ParseStringLiteralOperand(out escapeLiteral))
											return false;
									}

									BinaryPredicateNode likePredicate =
										new BinaryPredicateNode(RangeFrom(startOffset))
										{
											LeftOperand = booleanLeftExpression,
											RightOperand = secondOperand
										};
									likePredicate.SetIsNegated(hasNot);
									likePredicate.Escape = escapeLiteral;
									booleanLeftExpression = likePredicate;

									break;

								case TokenId.In:
									Advance();

									// IN must be followed directly by an opening parenthesis.
									if (!TryConsumeToken(TokenId.OpenParen))
										return false;

									NegatableConditionNode inPredicate =
										new NegatableConditionNode(RangeFrom(startOffset))
										{
											Left = booleanLeftExpression
										};
									inPredicate.SetNegated(hasNot);
									booleanLeftExpression = inPredicate;
									// This end covers only the "(" for now; it is widened to the
									// closing parenthesis by the update after the operator switch.
									booleanLeftExpression.EndOffset = Token.EndOffset;

									// A SELECT or AheadIsPairStart means a subquery, stored in
									// Operator, and Operands stays empty.
									if (AheadIsTokenSequence(TokenId.Select)
										|| AheadIsPairStart())
									{
										QueryExpressionNode subqueryValues;
										if (!ParseQuerySpecificationTail(out subqueryValues))
											return false;

										inPredicate.Operator = subqueryValues;
									}
									else if (GetLookAheadTokenKind() == TokenId.Dot
										|| GetLookAheadTokenKind() == TokenId.HexIntegerLiteral
										|| GetLookAheadTokenKind() == TokenId.LocalVar
										|| GetLookAheadTokenKind() == TokenId.MoneyLiteral
										|| GetLookAheadTokenKind() == TokenId.OpenBrace
										|| GetLookAheadTokenKind() == TokenId.OpenParen
										|| GetLookAheadTokenKind() == TokenId.StringLiteral
										|| GetLookAheadTokenKind() == TokenId.TempVar
										|| GetLookAheadTokenKind() == TokenId.Addition
										|| GetLookAheadTokenKind() == TokenId.BitwiseNot
										|| GetLookAheadTokenKind() == TokenId.IntegerLiteral
										|| GetLookAheadTokenKind() == TokenId.Multiplication
										|| GetLookAheadTokenKind() == TokenId.RealLiteral
										|| GetLookAheadTokenKind() == TokenId.Subtraction
										|| GetLookAheadTokenKind() == TokenId.Case
										|| GetLookAheadTokenKind() == TokenId.Current_Timestamp
										|| GetLookAheadTokenKind() == TokenId.Current_User
										|| GetLookAheadTokenKind() == TokenId.Null
										|| GetLookAheadTokenKind() == TokenId.Session_User
										|| GetLookAheadTokenKind() == TokenId.System_User
										|| GetLookAheadTokenKind() == TokenId.User
										|| AheadIsTokenSequence(TokenId.Select)
										|| AheadIsIdentifier()
										|| AheadIsTableFunctionCall()
										|| AheadIsExpressionStart()
										|| AheadIsStatementKeyword()
										|| AheadIsRankingFunctionCall())
									{
										// Otherwise at least one value is required, each read by
										// ParseScalarOperand and separated by commas. "IN ()"
										// fails because ")" is not an operand start, and a
										// trailing comma fails on the ")" that follows it.
										SqlExpression sqlExpression;
										if (!ParseScalarOperand(out sqlExpression))
											return false;

										inPredicate.Operands.Add(sqlExpression);
										while (GetLookAheadTokenKind() == TokenId.Comma)
										{
											Advance();
											SqlExpression nextValueExpression;
											if (!ParseScalarOperand(out nextValueExpression))
												return false;

											inPredicate.Operands.Add(nextValueExpression);
										}
									}
									else
									{
										return false;
									}

									// Both the subquery and the value-list forms must end with
									// ")".
									if (!TryConsumeToken(TokenId.CloseParen))
										return false;

									break;

								default:
									return false;
							}
						}

						leftExpression = booleanLeftExpression;
						break;
					}

				case 1:
					{
						// The node is built before AND is consumed, so its range starts at the
						// first operand.
						SqlExpression andLeftExpression = leftExpression;

						BinaryExpression2 andBinExpression =
							new BinaryExpression2(RangeFrom(startOffset));
						andBinExpression.SetOperatorType(OperatorType.And);
						andBinExpression.Left = andLeftExpression;

						if (!TryConsumeToken(TokenId.And))
							return false;

						SqlExpression andRightExpression;
						// The right side is parsed at level 2, so it may begin with NOT and stops
						// at the next AND: "a AND b AND c" becomes ((a AND b) AND c). An OR token
						// maps to level 0 and simply ends the expression.
						if (!ParseExpression(2, out andRightExpression))
							return false;

						andBinExpression.Right = andRightExpression;

						andLeftExpression = andBinExpression;
						andLeftExpression.EndOffset = Token.EndOffset;

						leftExpression = andLeftExpression;
						break;
					}
			}

			// After each absorbed operator, the end is widened to the last consumed token.
			leftExpression.EndOffset = Token.EndOffset;
		}

		// Reached only on success, so the returned tree is non-null.
		expression = leftExpression;
		expression.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Level 1 admits the whole grammar, including AND.
	/// </summary>
	bool ParseExpressionPrecedence1(out SqlExpression expression)
	{
		return ParseExpression(1, out expression);
	}

	/// <summary>
	/// Level 2 stops before a top-level AND but still allows a prefix NOT.
	/// </summary>
	bool ParseExpressionPrecedence2(out SqlExpression expression)
	{
		return ParseExpression(2, out expression);
	}

	/// <summary>
	/// Level 3 excludes prefix NOT and AND but still absorbs BETWEEN, IN, LIKE and comparisons.
	/// </summary>
	bool ParseExpressionPrecedence3(out SqlExpression expression)
	{
		return ParseExpression(3, out expression);
	}

	/// <summary>
	/// Level 4 takes comparisons and arithmetic, and stops before BETWEEN, IN, LIKE and NOT.
	/// </summary>
	bool ParseExpressionPrecedence4(out SqlExpression expression)
	{
		return ParseExpression(4, out expression);
	}

	/// <summary>
	/// Level 5 takes only arithmetic and bitwise operators, with no comparison.
	/// </summary>
	bool ParseExpressionPrecedence5(out SqlExpression expression)
	{
		return ParseExpression(5, out expression);
	}

	/// <summary>
	/// Level 6 takes only a chain of * / % over signed operands or primaries.
	/// </summary>
	bool ParseExpressionPrecedence6(out SqlExpression expression)
	{
		return ParseExpression(6, out expression);
	}

	/// <summary>
	/// Level 7 yields one primary or one signed operand.
	/// </summary>
	bool ParseExpressionPrecedence7(out SqlExpression expression)
	{
		return ParseExpression(7, out expression);
	}

	/// <summary>
	/// Reads exactly one KEYWORD = value option, so only one property of the node is set per call.
	/// The property depends on the keyword, not on the property's name: FIELD_TERMINATOR goes to
	/// Default, STRING_DELIMITER to Name, FIRST_ROW to DataType, DATE_FORMAT to Scale,
	/// USE_TYPE_DEFAULT to Collation, ENCODING to Length and PARSER_VERSION to Comment. An unknown
	/// keyword or a missing "=" returns false.
	/// </summary>
	bool ParseFileFormatOption(out ColumnDefinitionNode6 parameters)
	{
		parameters = new ColumnDefinitionNode6(LookAheadToken.TextRange);

		switch (GetLookAheadTokenKind())
		{
			case TokenId.Field_Terminator:
				Advance();
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				QuotedStringLiteral terminatorStringLit;
				if (!ParseStringLiteralOperand(out terminatorStringLit))
					return false;

				parameters.Default = terminatorStringLit;
				break;

			case TokenId.String_Delimiter:
				Advance();
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				QuotedStringLiteral delimiterStringLit;
				if (!ParseStringLiteralOperand(out delimiterStringLit))
					return false;

				parameters.Name = delimiterStringLit;
				break;

			case TokenId.First_Row:
				Advance();
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				NumericLiteral firstRowIntLit;
				// FIRST_ROW is read by ParseNameLiteral into a NumericLiteral, not a string.
				if (!ParseNameLiteral(out firstRowIntLit))
					return false;

				parameters.DataType = firstRowIntLit;
				break;

			case TokenId.Date_Format:
				Advance();
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				QuotedStringLiteral formatStringLit;
				if (!ParseStringLiteralOperand(out formatStringLit))
					return false;

				parameters.Scale = formatStringLit;
				break;

			case TokenId.Use_Type_Default:
				Advance();
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				GenericNode typeDefaultOpt;
				// USE_TYPE_DEFAULT takes a literal read by ParseBooleanLiteral.
				if (!ParseBooleanLiteral(out typeDefaultOpt))
					return false;

				parameters.Collation = typeDefaultOpt;
				break;

			case TokenId.Encoding:
				Advance();
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				QuotedStringLiteral encodingClause;
				if (!ParseStringLiteralOperand(out encodingClause))
					return false;

				parameters.Length = encodingClause;
				break;

			case TokenId.Parser_Version:
				Advance();
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				QuotedStringLiteral parserVersion;
				if (!ParseStringLiteralOperand(out parserVersion))
					return false;

				parameters.Comment = parserVersion;
				break;

			default:
				return false;
		}

		// The node starts at the keyword and ends at the value just read.
		parameters.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// The first token is skipped without a check, so the caller must already have confirmed the
	/// token that opens the list. At least one option is required, options are comma-separated, a
	/// trailing comma fails on ")", and repeated keywords are each added as separate items.
	/// </summary>
	bool ParseFileOptionList(out ItemListNode8 formatOptionsClause)
	{
		formatOptionsClause = new ItemListNode8(LookAheadToken.TextRange);

		Advance();

		ExternalFileOption fileOption;
		if (!ParseExternalFileOption(out fileOption))
			return false;

		formatOptionsClause.Items.Add(fileOption);
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			ExternalFileOption nextFileOption;
			if (!ParseExternalFileOption(out nextFileOption))
				return false;

			formatOptionsClause.Items.Add(nextFileOption);
		}

		if (!TryConsumeToken(TokenId.CloseParen))
			return false;

		formatOptionsClause.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads one option. CONTENT is stored in Value, FILE_NAME in Condition, PLATFORM in Target,
	/// PARAMETERS in Fallback and ENVIRONMENT_VARIABLES in Alias. Any other keyword or a missing
	/// "=" returns false.
	/// </summary>
	bool ParseExternalFileOption(out ExternalFileOption option)
	{
		option = new ExternalFileOption(LookAheadToken.TextRange);

		switch (GetLookAheadTokenKind())
		{
			case TokenId.Content:
				Advance();
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				QuotedStringLiteral contentStringLit;
				if (!ParseStringLiteralOperand(out contentStringLit))
					return false;

				option.Value = contentStringLit;
				break;

			case TokenId.File_Name:
				Advance();
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				QuotedStringLiteral fileNameStringLit;
				if (!ParseStringLiteralOperand(out fileNameStringLit))
					return false;

				option.Condition = fileNameStringLit;
				break;

			case TokenId.Platform:
				Advance();
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				SimpleName platformName;
				// PLATFORM is the only option here whose value is an identifier rather than a
				// quoted string.
				if (!ParseIdentifier(out platformName))
					return false;

				option.Target = platformName;
				break;

			case TokenId.Parameters:
				Advance();
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				QuotedStringLiteral paramsStringLit;
				if (!ParseStringLiteralOperand(out paramsStringLit))
					return false;

				option.Fallback = paramsStringLit;
				break;

			case TokenId.Environment_Variables:
				Advance();
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				QuotedStringLiteral envVarsStringLit;
				if (!ParseStringLiteralOperand(out envVarsStringLit))
					return false;

				option.Alias = envVarsStringLit;
				break;

			default:
				return false;
		}

		option.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads one resource-pool setting. MAX_CPU_PERCENT is stored in First, MAX_MEMORY_PERCENT in
	/// Second and MAX_PROCESSES in Third, each value read by ParseOrExpression with no range check
	/// here. The item type is recorded before "=" is checked, so a node returned with false still
	/// carries it.
	/// </summary>
	bool ParseResourcePoolParameter(out ResourcePoolItemNode2 parameters)
	{
		parameters = new ResourcePoolItemNode2(LookAheadToken.TextRange);

		switch (GetLookAheadTokenKind())
		{
			case TokenId.Max_Cpu_Percent:
				Advance();
				parameters.SetItemType(ExternalResourcePoolItemType.MaxCpuPercent);
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				SqlExpression maxCpuExpression;
				if (!ParseOrExpression(out maxCpuExpression))
					return false;

				parameters.First = maxCpuExpression;
				break;

			case TokenId.Max_Memory_Percent:
				Advance();
				parameters.SetItemType(ExternalResourcePoolItemType.MaxMemoryPercent);
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				SqlExpression maxMemoryExpression;
				if (!ParseOrExpression(out maxMemoryExpression))
					return false;

				parameters.Second = maxMemoryExpression;
				break;

			case TokenId.Max_Processes:
				Advance();
				parameters.SetItemType(ExternalResourcePoolItemType.MaxProcesses);
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				SqlExpression maxProcsExp;
				if (!ParseOrExpression(out maxProcsExp))
					return false;

				parameters.Third = maxProcsExp;
				break;

			default:
				return false;
		}

		// The node ends at the last token of the value expression.
		parameters.EndOffset = Token.EndOffset;
		return true;
	}
}
