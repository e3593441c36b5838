/*
 * Turns Db2 token streams into syntax tree nodes for expressions, predicates, multi-part and
 * wildcard names, full-selects, FETCH and FROM clauses, function designators and external table
 * references. Each method reads the shared lookahead and advances past what it consumes. Every
 * method keeps one contract: it allocates its node from the lookahead token's range and fills it
 * while consuming tokens. It then sets EndOffset from the last consumed token and returns true, or
 * returns false at the first unexpected token, leaving the out value partly built or null.
 * ParseExpressionAtLevel is the core, and the fixed-level wrappers and predicate operands call
 * back into it at higher levels, so tighter operators nest deeper in the tree.
 */
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

internal sealed partial class Db2SemanticParser : BaseSemantic
{
	/// <summary>
	/// Parses an expression whose binary operators bind at least as strongly as the given level:
	/// 1 AND, 2 NOT, 3 comparisons and predicates (IS, BETWEEN, IN, LIKE), 4 +, -, MOD, EXP, 5 *, /, CONCAT, 6 unary + and -.
	/// </summary>
	/// <remarks>Parse expression recursively by operator precedence</remarks>
	private bool ParseExpressionAtLevel(int operatorPrecedence, out Expression expression)
	{
		// Stays null on every failure path because it is only assigned after the loop, so callers
		// must check the return value before using it.
		expression = null;
		
		// Captured before any token is consumed, so every node built in this call, including those
		// wrapping earlier left operands, spans from the start of the whole expression.
		int expressionStartOffset = LookAheadToken.StartOffset;
		
		Expression leftOperand;
		
		// Prefix NOT is only recognized when the caller accepts level 2 or lower, and its operand
		// is parsed at level 3. For NOT a = b AND c, the level-3 call builds a = b and stops at
		// AND (level 1), giving (NOT (a = b)) AND c.
		if (operatorPrecedence <= 2 /*NOT*/
		    && CurrentTokenId() == TokenId.Not)
		{
			// 2: operator NOT
			Advance();
			
			if (!ParseExpressionAtLevel(3, out Expression unaryArgument))
				return false;
			
			var notExpression = new NotExpression3(RangeFrom(expressionStartOffset));
			notExpression.Operand = unaryArgument;
			
			leftOperand = notExpression;
		}
		else if (operatorPrecedence <= 6 /*UNARY OPERATORS + and -*/
		         && (CurrentTokenId() == TokenId.Addition
		             || CurrentTokenId() == TokenId.Subtraction))
		{
			// 6: unary operator + or -
			UnaryOperatorType unaryOperator;
			switch (CurrentTokenId())
			{
				case TokenId.Addition:
					Advance();
					unaryOperator = UnaryOperatorType.Positive;
					break;
				case TokenId.Subtraction:
					Advance();
					unaryOperator = UnaryOperatorType.Negative;
					break;
				default:
					return false;
			}

			// The operand is a single primary, not a recursive level-6 parse, so - a * b becomes
			// (-a) * b once the loop below picks up the *.
			if (!ParsePrimaryExpression(out Expression unaryOperand)) 
				return false;
			
			var operandExpression = new DbUnaryExpression(RangeFrom(expressionStartOffset));
			operandExpression.Operand = unaryOperand;
			operandExpression.SetOperatorType(unaryOperator);
			
			leftOperand = operandExpression;
		}
		else if (!ParsePrimaryExpression(out leftOperand))
			return false;

		// Nodes are created before their right side is parsed, so their end is pushed out to the
		// last consumed token here and again after each loop step.
		leftOperand.EndOffset = Token.EndOffset;

		while (true)
		{
			int binaryOperatorPrecedence; 
			// Maps the lookahead to its binding level, where 0 means the token cannot continue an
			// expression and ends the loop. NOT maps to 3 because in this position it can only
			// introduce NOT BETWEEN, NOT IN or NOT LIKE.
			switch (CurrentTokenId())
			{
				case TokenId.Concatenation:
				case TokenId.Multiplication:
				case TokenId.Division:
					binaryOperatorPrecedence = 5; break;
				
				case TokenId.Addition:
				case TokenId.Subtraction:
				case TokenId.Modulo:
				case TokenId.Exponential:
					binaryOperatorPrecedence = 4; break;
					
				case TokenId.Equality:
				case TokenId.GreaterThan:
				case TokenId.LessThan:
				case TokenId.GreaterThanOrEqual:
				case TokenId.LessThanOrEqual:
				case TokenId.Inequality:
				case TokenId.Between:
				case TokenId.In:
				case TokenId.Is:
				case TokenId.Like:
				case TokenId.Not:
					binaryOperatorPrecedence = 3; break;
				
				// AND
				case TokenId.And:
					binaryOperatorPrecedence = 1; break;
				
				default:
					binaryOperatorPrecedence = 0; break;
			}

			if (binaryOperatorPrecedence == 0) 
				break;
			
			// Weaker operators are left to an outer call, which gives both precedence and left
			// associativity. For a - b - c at level 1, the first - parses its right side at level
			// 5, which stops at the second - (level 4), so the loop builds (a - b) and then ((a -
			// b) - c).
			if (binaryOperatorPrecedence < operatorPrecedence) 
				break;

			switch (binaryOperatorPrecedence)
			{
				// 5: operator *, /, CONCAT 
				case 5: {
					OperatorType operatorType;
					switch (CurrentTokenId())
					{
						case TokenId.Division:
							Advance();
							operatorType = OperatorType.Division;
							break;
						case TokenId.Concatenation:
							Advance();
							operatorType = OperatorType.Concatenation;
							break;
						case TokenId.Multiplication:
							Advance();
							operatorType = OperatorType.Multiplication;
							break;
						default:
							return false;
					}
					var expressionParsed = new Db2BinaryExpression(RangeFrom(expressionStartOffset));
					expressionParsed.SetOperator(operatorType);
					expressionParsed.LeftExpression = leftOperand;
					// A right side at level 6 admits only unary and primary operands, so a * b * c
					// is built left to right as (a * b) * c by this loop.
					if (!ParseExpressionAtLevel(6, out Expression rightOperand))
						return false;
					expressionParsed.RightExpression = rightOperand;
					    
					expressionParsed.EndOffset = Token.EndOffset;
					leftOperand = expressionParsed;
					break;
				}
				// 4: operator +, -, MOD, EXP
				case 4: {
					OperatorType operatorType;
					switch (CurrentTokenId())
					{
						case TokenId.Addition:
							Advance();
							operatorType = OperatorType.Addition;
							break;
						case TokenId.Subtraction:
							Advance();
							operatorType = OperatorType.Subtraction;
							break;
						case TokenId.Concatenation:
							Advance();
							operatorType = OperatorType.Concatenation;
							break;
						case TokenId.Modulo:
							Advance();
							operatorType = OperatorType.Modulo;
							break;
						case TokenId.Exponential:
							Advance();
							operatorType = OperatorType.Exponentiation;
							break;
						default:
							return false;
					}
					var expressionParsed = new Db2BinaryExpression(RangeFrom(expressionStartOffset));
					expressionParsed.SetOperator(operatorType);
					expressionParsed.LeftExpression = leftOperand;
					// Level 5 lets the right side absorb *, / and CONCAT, so a + b * c becomes a +
					// (b * c), while a following + or - stays with this loop.
					if (!ParseExpressionAtLevel(5, out Expression rightOperand))
						return false;
					expressionParsed.RightExpression = rightOperand;
					    
					expressionParsed.EndOffset = Token.EndOffset;
					leftOperand = expressionParsed;
					break;
				}
				// 3: comparison operators and predicates IS NULL, BETWEEN, IN, LIKE
				case 3: {
					Expression leftMostOperand = leftOperand;
					bool usesNot = false;
					// IS NULL nodes start at the expression start, like the other predicates.
					int predicateStartOffset = expressionStartOffset;

					if (CurrentTokenId() == TokenId.Is)
					{
						Advance();	
						
						if (CurrentTokenId() == TokenId.Not)
						{
							Advance();	
							usesNot = true;
						}
						
						// Only IS NULL and IS NOT NULL are accepted here; any other token after IS
						// fails the parse.
						if (!ConsumeToken(TokenId.Null))
							return false;
						
						var isExpression = new IsNullPredicate(RangeFrom(predicateStartOffset)) { Operand = leftMostOperand };
						isExpression.SetNegated(usesNot);

						leftMostOperand = isExpression;
					}
					else if (CurrentTokenId() is TokenId.Between or TokenId.In or TokenId.Like or TokenId.Not)
					{
						// A NOT in this position must be followed by BETWEEN, IN or LIKE, or the
						// default case below fails.
						if (CurrentTokenId() == TokenId.Not)
						{
							Advance();	
							usesNot = true;
						}

						switch (CurrentTokenId())
						{
							case TokenId.Between:
							{
								Advance();
								
								// Both bounds are parsed at level 4 so that the AND separating
								// them is not read as logical AND: AND is level 1, so the
								// lower-bound call stops right before it.
								if (!ParseExpressionAtLevel(4, out Expression lowerBound))
									return false;
								
								if (!ConsumeToken(TokenId.And))
									return false;
								
								if (!ParseExpressionAtLevel(4, out Expression upperBound))
									return false;
								
								var betweenExpression = new BetweenExpression2(RangeFrom(expressionStartOffset))
								{
									Expression4 = leftMostOperand,
									LeftExpression = lowerBound,
									RightExpression = upperBound
								};
								betweenExpression.SetIsNegated(usesNot);
								leftMostOperand = betweenExpression;
								break;
							}
							case TokenId.Like:
							{
								Advance();
								if (!ParseExpressionAtLevel(4, out Expression pattern))
									return false;
								
								StringLiteralNode escapeCharacter = null;
								if (CurrentTokenId() == TokenId.Escape) 
								{
									Advance();
									// The escape value is read by ParseHostVariable into a
									// StringLiteralNode, and a failure there fails the whole
									// predicate.
									if (!ParseHostVariable(out escapeCharacter))
										return false;
								}
								
								var likeExpressionParsed = new LikeExpression2(RangeFrom(expressionStartOffset));
								likeExpressionParsed.Expression2 = leftMostOperand;
								likeExpressionParsed.Pattern = pattern;
								likeExpressionParsed.SetNot(usesNot);
								likeExpressionParsed.Escape = escapeCharacter;
								leftMostOperand = likeExpressionParsed;
								break;
							}
							case TokenId.In:
							{
								Advance();
								if (!ConsumeToken(TokenId.OpenParen))
									return false;

								var inExpression = new InExpression2(RangeFrom(expressionStartOffset)) { Operand = leftMostOperand };
								inExpression.SetNegated(usesNot);
								leftMostOperand = inExpression;
								// Provisional end at the open parenthesis; the enclosing loop
								// extends it past the close parenthesis after the case finishes.
								leftMostOperand.EndOffset = Token.EndOffset;

								// The first token inside the parentheses decides the form. SELECT
								// starts a subquery wrapped in a FullSelectNode that takes the
								// query block's range, and a token that can start an expression
								// begins a value list. Anything else, including an immediate close
								// parenthesis, fails.
								if (CurrentTokenId() == TokenId.Select)
								{
									if (!ParseQuerySpecification(out SelectBlockNode inPredicateQuery))
										return false;

									inExpression.Subquery = new FullSelectNode(inPredicateQuery.TextRange) { QueryBlock = inPredicateQuery };
									inExpression.SetPatternType(InPatternType.Query);
								}
								else if ((CurrentTokenId() is TokenId.HexIntegerLiteral or TokenId.OpenParen or TokenId.StringLiteral
								          or TokenId.Addition or TokenId.IntegerLiteral or TokenId.RealLiteral
								          or TokenId.Subtraction or TokenId.Case or TokenId.Null)
								         || LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen })
								         || IsNonReservedWord()
								         || IsTypeStart())
								{
									// Each value is parsed at level 4, so items may hold
									// arithmetic but no bare comparisons; the list needs at least
									// one item.
									if (!ParseExpressionAtLevel(4, out Expression inPredicateExpression))
										return false;
									inExpression.Values.Add(inPredicateExpression);

									inExpression.SetPatternType(InPatternType.ExpressionList);
									while (CurrentTokenId() == TokenId.Comma)
									{
										Advance();
										if (!ParseExpressionAtLevel(4, out Expression expressionAdded))
											return false;

										inExpression.Values.Add(expressionAdded);
									}
								}
								else
									return false;

								if (!ConsumeToken(TokenId.CloseParen))
									return false;
								break;
							}
							default:
								return false;
						}
					}

					// Comparisons may follow a predicate or stand alone. Each right side is parsed
					// at level 3, so a = b = c nests as a = (b = c), because the inner call
					// consumes the second = itself.
					while (CurrentTokenId() is TokenId.Equality or TokenId.GreaterThan or TokenId.GreaterThanOrEqual
					       or TokenId.Inequality or TokenId.LessThan or TokenId.LessThanOrEqual)
					{
						OperatorType comparisonOperator;
						switch (CurrentTokenId())
						{
							case TokenId.Equality:
								Advance();
								comparisonOperator = OperatorType.Equality;
								break;
							case TokenId.GreaterThan:
								Advance();
								comparisonOperator = OperatorType.GreaterThan;
								break;
							case TokenId.LessThan:
								Advance();
								comparisonOperator = OperatorType.LessThan;
								break;
							case TokenId.GreaterThanOrEqual:
								Advance();
								comparisonOperator = OperatorType.GreaterThanOrEqual;
								break;
							case TokenId.LessThanOrEqual:
								Advance();
								comparisonOperator = OperatorType.LessThanOrEqual;
								break;
							case TokenId.Inequality:
								Advance();
								comparisonOperator = OperatorType.Inequality;
								break;
							default:
								return false;
						}

						var comparisonExpression = new Db2BinaryExpression(RangeFrom(expressionStartOffset));
						comparisonExpression.SetOperator(comparisonOperator);
						comparisonExpression.LeftExpression = leftMostOperand;

						if (!ParseExpressionAtLevel(3, out Expression comparisonRightOperand))
							return false;

						comparisonExpression.RightExpression = comparisonRightOperand;
						leftMostOperand = comparisonExpression;
						leftMostOperand.EndOffset = Token.EndOffset;
					}
					
					leftOperand = leftMostOperand;
					break;
				}
				// 1: operator AND
				case 1:
				{
					// Built before the keyword is consumed so that its range begins at the
					// expression start.
					var and = new Db2BinaryExpression(RangeFrom(expressionStartOffset));
					and.SetOperator(OperatorType.And);
					and.LeftExpression = leftOperand;

					if (!ConsumeToken(TokenId.And))
						return false;	
					
					// Level 2 lets the right side take a prefix NOT and comparisons but stops at
					// the next AND, so a AND b AND c becomes (a AND b) AND c.
					if (!ParseExpressionAtLevel(2, out Expression expression1))
						return false;
					
					and.RightExpression = expression1;
					and.EndOffset = Token.EndOffset;
					leftOperand = and;
					
					break;
				}
			}

			leftOperand.EndOffset = Token.EndOffset;
		}
		
		expression = leftOperand;

		expression.EndOffset = Token.EndOffset;
		
		return true;
	}

	/// <summary>
	/// Fixed-level entry points that return exactly what ParseExpressionAtLevel builds at that
	/// level. For example, ParseAdditiveExpression stops at the first comparison, NOT or AND, since
	/// those bind below level 4.
	/// </summary>
	private bool ParseLogicalExpression(out Expression expression) =>
		ParseExpressionAtLevel(1, out expression);

	private bool ParseNotExpression(out Expression expression) =>
		ParseExpressionAtLevel(2, out expression);

	private bool ParseComparisonExpression(out Expression expression) =>
		ParseExpressionAtLevel(3, out expression);

	private bool ParseAdditiveExpression(out Expression expression) =>
		ParseExpressionAtLevel(4, out expression);

	private bool ParseMultiplicativeExpression(out Expression expression) =>
		ParseExpressionAtLevel(5, out expression);

	private bool ParseUnaryExpression(out Expression expression) =>
		ParseExpressionAtLevel(6, out expression);

	/// <summary>
	/// Consumes the introducing token unchecked, so the caller must already have matched it. It
	/// then reads the table name with ParseHostVariable and an optional AS name stored as
	/// DataSource. Exactly one of two forms must follow: a parenthesized column list, or LIKE with
	/// a qualified name stored in Alias.
	/// </summary>
	private bool ParseExternalTableReference(out ExternalTableReference reference)
	{
		reference = new ExternalTableReference(LookAheadToken.TextRange);
		Advance();
		
		if (!ParseHostVariable(out StringLiteralNode tableName))
			return false;
		reference.TableName = tableName;
		
		if (CurrentTokenId() == TokenId.As)
		{
			Advance();
			if (!ParseName(out IdentifierExpression name))
				return false;
			reference.DataSource = name;
		}
		
		switch (CurrentTokenId())
		{
			case TokenId.OpenParen:
			{
				Advance();
				reference.SetReferenceType(ExternalTableReferenceType.Columns);
				
				// The column list needs at least one ParseNicknameDefinition entry, so empty
				// parentheses fail.
				if (!ParseNicknameDefinition(out ColumnDefinitionNode8 column))
					return false;
				reference.Columns.Add(column);
				
				while (CurrentTokenId() == TokenId.Comma)
				{
					Advance();
					if (!ParseNicknameDefinition(out ColumnDefinitionNode8 nextColumn))
						return false;
					reference.Columns.Add(nextColumn);
				}
				
				if (!ConsumeToken(TokenId.CloseParen))
					return false;
				break;
			}
			case TokenId.Like:
			{
				Advance();
				reference.SetReferenceType(ExternalTableReferenceType.Like);
				
				if (!ParseQualifiedName2(out QualifiedName2 likeName))
					return false;
				reference.Alias = likeName;
				break;
			}
			default:
				return false;
		}
		
		reference.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Consumes the leading token unchecked, then requires a token from FetchFirstTokenBits, an
	/// optional row count, a token from FetchRowsTokenBits, and ONLY or WITH TIES. A missing row
	/// count leaves Expression null.
	/// </summary>
	private bool ParseFetchClause(out ExpressionWrapper3 fetchClause)
	{
		fetchClause = new ExpressionWrapper3(LookAheadToken.TextRange);
		Advance();
		
		if (FetchFirstTokenBits[(int)LookAheadToken.Id] != 0)
			Advance();
		else
			return false;
		
		// The count is parsed only when the lookahead can start an expression: a token in
		// FirstTokenBitsC, EXISTS followed by an open parenthesis, a non-reserved word or a type
		// start. Otherwise control goes straight to the row token check.
		if (FirstTokenBitsC[(int)LookAheadToken.Id] != 0
		    || LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen })
		    || IsNonReservedWord()
		    || IsTypeStart())
		{
			if (!ParseOrExpression(out Expression rowCount))
				return false;
			fetchClause.Expression = rowCount;
		}
		
		if (FetchRowsTokenBits[(int)LookAheadToken.Id] != 0)
			Advance();
		else
			return false;
		
		// The clause must end in ONLY or in WITH followed by TIES; anything else fails.
		switch (CurrentTokenId())
		{
			case TokenId.Only:
				Advance();
				break;
			case TokenId.With:
				Advance();
				if (!ConsumeToken(TokenId.Ties))
					return false;
				break;
			default:
				return false;
		}
		
		fetchClause.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Consumes the leading token unchecked, then an optional FROM and a cursor name. An optional
	/// INTO list of one or more comma-separated names follows, added in source order to
	/// IntoVariables.
	/// </summary>
	private bool ParseIntoClause(out FetchCursorStatement fetchStatement)
	{
		fetchStatement = new FetchCursorStatement(LookAheadToken.TextRange);
		Advance();
		
		if (CurrentTokenId() == TokenId.From)
			Advance();
		
		if (!ParseQualifiedName(out QualifiedName2 cursor))
			return false;
		fetchStatement.Cursor = cursor;
		
		if (CurrentTokenId() == TokenId.Into)
		{
			Advance();
			if (!ParseQualifiedName(out QualifiedName2 variable))
				return false;
			fetchStatement.IntoVariables.Add(variable);
			
			while (CurrentTokenId() == TokenId.Comma)
			{
				Advance();
				if (!ParseQualifiedName(out QualifiedName2 nextVariable))
					return false;
				fetchStatement.IntoVariables.Add(nextVariable);
			}
		}
		
		fetchStatement.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Requires FROM followed by one or more comma-separated joined tables, kept in source order in
	/// TableReferences.
	/// </summary>
	internal bool ParseGroupByClause(out FromClause2 fromClause)
	{
		fromClause = new FromClause2(LookAheadToken.TextRange);
		
		if (!ConsumeToken(TokenId.From))
			return false;
		
		if (!ParseJoinedTable(out TableReferenceNode3 tableReference))
			return false;
		fromClause.TableReferences.Add(tableReference);
		
		while (CurrentTokenId() == TokenId.Comma)
		{
			Advance();
			if (!ParseJoinedTable(out TableReferenceNode3 nextTableReference))
				return false;
			fromClause.TableReferences.Add(nextTableReference);
		}
		
		fromClause.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads up to four name parts, each an identifier or *, beginning with either an identifier or
	/// a lone *. The parts are then assigned from the right, so the last part read is always the
	/// object.
	/// </summary>
	private bool ParseQualifiedName2(out QualifiedName2 qualifiedName)
	{
		qualifiedName = new QualifiedName2(LookAheadToken.TextRange);
		
		IdentifierExpression firstPart = null;
		IdentifierExpression secondPart = null;
		IdentifierExpression thirdPart = null;
		IdentifierExpression fourthPart = null;
		
		if (IdentifierTokenBits[(int)LookAheadToken.Id] != 0)
		{
			if (!ParseName(out firstPart))
				return false;
			
			if (CurrentTokenId() == TokenId.Dot)
			{
				Advance();
				
				if (NamePartTokenBits[(int)LookAheadToken.Id] != 0)
				{
					if (IdentifierTokenBits[(int)LookAheadToken.Id] != 0)
					{
						if (!ParseName(out secondPart))
							return false;
					}
					else if (CurrentTokenId() == TokenId.Multiplication)
					{
						if (!ConsumeToken(TokenId.Multiplication))
							return false;
						// ConsumeToken has just taken the *, so TokenText and Token describe it
						// and the part keeps * as its name.
						secondPart = new IdentifierExpression(TokenText, Token.TextRange);
					}
					else
						return false;
				}
			}
			
			// A third part is attempted only when IsLiteralToken holds, the second part is not a
			// named keyword, and the expression and input have not ended. The token that passed
			// the test is consumed before the part is read.
			if (IsLiteralToken()
			    && (secondPart == null || !secondPart.IsNamedKeyword())
			    && !IsExpressionEnd()
			    && !IsAtEnd)
			{
				Advance();
				
				if (NamePartTokenBits[(int)LookAheadToken.Id] != 0)
				{
					if (IdentifierTokenBits[(int)LookAheadToken.Id] != 0)
					{
						if (!ParseName(out thirdPart))
							return false;
					}
					else if (CurrentTokenId() == TokenId.Multiplication)
					{
						if (!ConsumeToken(TokenId.Multiplication))
							return false;
						thirdPart = new IdentifierExpression(TokenText, Token.TextRange);
					}
					else
						return false;
				}
			}
			
			if (IsLiteralToken()
			    && (secondPart == null || !secondPart.IsNamedKeyword())
			    && (thirdPart == null || !thirdPart.IsNamedKeyword())
			    && !IsExpressionEnd()
			    && !IsAtEnd)
			{
				Advance();
				
				if (IdentifierTokenBits[(int)LookAheadToken.Id] != 0)
				{
					if (!ParseName(out fourthPart))
						return false;
				}
				else if (CurrentTokenId() == TokenId.Multiplication)
				{
					if (!ConsumeToken(TokenId.Multiplication))
						return false;
					fourthPart = new IdentifierExpression(TokenText, Token.TextRange);
				}
				else
					return false;
			}
		}
		else if (CurrentTokenId() == TokenId.Multiplication)
		{
			if (!ConsumeToken(TokenId.Multiplication))
				return false;
			// A bare * becomes a one-part name whose object is *.
			firstPart = new IdentifierExpression(TokenText, Token.TextRange);
		}
		else
			return false;
		
		IdentifierExpression server = null;
		IdentifierExpression database = null;
		IdentifierExpression schema = null;
		IdentifierExpression objectName;
		
		// Mapping by part count: a is the object; a.b is schema a and object b; a.b.c is database,
		// schema and object; a.b.c.d adds a leading server.
		if (secondPart == null && thirdPart == null && fourthPart == null)
		{
			objectName = firstPart;
		}
		else if (thirdPart == null && fourthPart == null)
		{
			schema = firstPart;
			objectName = secondPart;
		}
		else if (thirdPart != null && fourthPart != null)
		{
			server = firstPart;
			database = secondPart;
			schema = thirdPart;
			objectName = fourthPart;
		}
		else
		{
			database = firstPart;
			schema = secondPart;
			objectName = thirdPart;
		}
		
		// Server and database parts fail the parse when they are named keywords or start with the
		// prefix that StringResolver returns; schema and object parts are not checked.
		if (server != null && (server.IsNamedKeyword() || server.Name.StartsWith(StringResolver.GetString(-322521094)))
		    || database != null && (database.IsNamedKeyword() || database.Name.StartsWith(StringResolver.GetString(-322521094))))
			return false;
		
		qualifiedName.Server = server;
		qualifiedName.Database = database;
		qualifiedName.Schema = schema;
		qualifiedName.Object = objectName;
		
		qualifiedName.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Works like ParseQualifiedName2 but reads each part with IdentifierExpression.ParseNext and
	/// fails when a dot is followed by an expression end. A leading * is accepted even where
	/// IsExpressionEnd holds.
	/// </summary>
	private bool ParseWildcardName(out QualifiedName2 qualifiedName)
	{
		qualifiedName = new QualifiedName2(LookAheadToken.TextRange);
		
		IdentifierExpression firstPart;
		IdentifierExpression secondPart = null;
		IdentifierExpression thirdPart = null;
		IdentifierExpression fourthPart = null;
		
		if (!LookAheadIs2(TokenId.Multiplication) && IsExpressionEnd())
			return false;
		
		firstPart = IdentifierExpression.ParseNext(this);
		
		if (LookAheadIs2(TokenId.Dot))
		{
			if (!ConsumeToken(TokenId.Dot))
				return false;
			if (IsExpressionEnd())
				return false;
			secondPart = IdentifierExpression.ParseNext(this);
			
			if (LookAheadIs2(TokenId.Dot))
			{
				if (!ConsumeToken(TokenId.Dot))
					return false;
				if (IsExpressionEnd())
					return false;
				thirdPart = IdentifierExpression.ParseNext(this);
			}
			
			// Only reachable after a second part. If no third dot was found, the lookahead is
			// still not a dot, so a fourth part always follows a third.
			if (LookAheadIs2(TokenId.Dot))
			{
				if (!ConsumeToken(TokenId.Dot))
					return false;
				if (IsExpressionEnd())
					return false;
				fourthPart = IdentifierExpression.ParseNext(this);
			}
		}
		
		IdentifierExpression server = null;
		IdentifierExpression database = null;
		IdentifierExpression schema = null;
		IdentifierExpression objectName;
		
		if (secondPart == null && thirdPart == null && fourthPart == null)
		{
			objectName = firstPart;
		}
		else if (thirdPart == null && fourthPart == null)
		{
			schema = firstPart;
			objectName = secondPart;
		}
		else if (thirdPart != null && fourthPart != null)
		{
			server = firstPart;
			database = secondPart;
			schema = thirdPart;
			objectName = fourthPart;
		}
		else
		{
			database = firstPart;
			schema = secondPart;
			objectName = thirdPart;
		}
		
		// Parts starting with * or # may appear as schema or object but not as server or database,
		// so a.b.* passes while *.b.c fails.
		if (server != null && (server.Name.StartsWith('*') || server.Name.StartsWith('#'))
		    || database != null && (database.Name.StartsWith('*') || database.Name.StartsWith('#')))
			return false;
		
		qualifiedName.Server = server;
		qualifiedName.Database = database;
		qualifiedName.Schema = schema;
		qualifiedName.Object = objectName;
		
		qualifiedName.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses a subselect, a parenthesized full-select (recursively) or a VALUES list. Any number
	/// of set operations may follow, then ORDER BY, OFFSET, FETCH and isolation clauses, each
	/// optional and accepted only in that order.
	/// </summary>
	private bool ParseFullSelect(out FullSelectNode fullSelect)
	{
		fullSelect = new FullSelectNode(LookAheadToken.TextRange);
		
		switch (CurrentTokenId())
		{
			case TokenId.Select:
			{
				if (!ParseQuerySpecification(out SelectBlockNode queryBlock))
					return false;
				fullSelect.QueryBlock = queryBlock;
				fullSelect.SetQueryType(FullSelectType.Subselect);
				break;
			}
			case TokenId.OpenParen:
			{
				Advance();
				fullSelect.SetQueryType(FullSelectType.ParenthesizedFullselect);
				
				if (!ParseFullSelect(out FullSelectNode innerFullSelect))
					return false;
				fullSelect.ParenthesizedFullSelect = innerFullSelect;
				
				if (!ConsumeToken(TokenId.CloseParen))
					return false;
				break;
			}
			case TokenId.Values:
			{
				if (!ParseValuesList(out ValuesClauseNode values))
					return false;
				fullSelect.TrailingClause = values;
				fullSelect.SetQueryType(FullSelectType.Values);
				break;
			}
			default:
				return false;
		}
		
		// Set operations are appended in order until the lookahead falls outside
		// SetOperatorTokenBits.
		while (SetOperatorTokenBits[(int)LookAheadToken.Id] != 0)
		{
			if (!ParseSetOperator(out SetOperationNode2 setOperation))
				return false;
			fullSelect.JoinedQueries.Add(setOperation);
		}
		
		if (CurrentTokenId() == TokenId.Order)
		{
			if (!ParseOrderByClause(out OrderByNode orderBy))
				return false;
			fullSelect.OrderByClause = orderBy;
		}
		
		if (CurrentTokenId() == TokenId.Offset)
		{
			if (!ParseFetchOption(out Db2ExpressionWrapper offset))
				return false;
			fullSelect.OffsetClause = offset;
		}
		
		if (CurrentTokenId() == TokenId.Fetch)
		{
			if (!ParseFetchClause(out ExpressionWrapper3 fetch))
				return false;
			fullSelect.FetchClause = fetch;
		}
		
		// WITH is taken as an isolation clause only when the next token is Rr, Rs, Cs or Ur; any
		// other WITH is left for the caller.
		if (LookAheadIs2(TokenId.With)
		    && NextTokenIn(new[] { TokenId.Rr, TokenId.Rs, TokenId.Cs, TokenId.Ur }))
		{
			if (!ParseIsolationClause(out TransactionIsolationNode isolation))
				return false;
			fullSelect.Options = isolation;
		}
		
		fullSelect.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// FUNCTION plus a name, with an optional parenthesized list of data types, stores the name in
	/// First and the types in Arguments. SPECIFIC FUNCTION plus a name stores it in Second with no
	/// arguments. Parentheses, when present, must hold at least one data type.
	/// </summary>
	private bool ParseFunctionDesignator(out FunctionCallNode designator)
	{
		designator = new FunctionCallNode(LookAheadToken.TextRange);
		
		switch (CurrentTokenId())
		{
			case TokenId.Function:
			{
				Advance();
				designator.SetDesignatorType(FunctionDesignatorType.StandardFunction);
				
				if (!ParseQualifiedName(out QualifiedName2 functionName))
					return false;
				designator.First = functionName;
				
				if (CurrentTokenId() == TokenId.OpenParen)
				{
					Advance();
					
					if (!ParseDataType(out DataTypeNode parameterType))
						return false;
					designator.Arguments.Add(parameterType);
					
					while (CurrentTokenId() == TokenId.Comma)
					{
						Advance();
						if (!ParseDataType(out DataTypeNode nextParameterType))
							return false;
						designator.Arguments.Add(nextParameterType);
					}
					
					if (!ConsumeToken(TokenId.CloseParen))
						return false;
				}
				break;
			}
			case TokenId.Specific:
			{
				Advance();
				if (!ConsumeToken(TokenId.Function))
					return false;
				
				designator.SetDesignatorType(FunctionDesignatorType.SpecificFunction);
				
				if (!ParseQualifiedName(out QualifiedName2 specificName))
					return false;
				designator.Second = specificName;
				break;
			}
			default:
				return false;
		}
		
		designator.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses a function call. The name comes through ParseQualifiedName2 when the lookahead is a
	/// name part, or else from one of the listed keyword tokens turned into a one-part name. A
	/// parenthesized argument list follows and may be empty.
	/// </summary>
	private bool ParseJoinUsingClause(out Db2StandardFunctionExpression functionExpression)
	{
		functionExpression = new Db2StandardFunctionExpression(LookAheadToken.TextRange);
		
		if (NamePartTokenBits[(int)LookAheadToken.Id] != 0)
		{
			if (!ParseQualifiedName2(out QualifiedName2 functionName))
				return false;
			functionExpression.FunctionName = functionName;
		}
		else
		{
			switch (CurrentTokenId())
			{
				case TokenId.Authorization:
				case TokenId.Binary:
				case TokenId.Cross:
				case TokenId.Current_Schema:
				case TokenId.Full:
				case TokenId.Inner:
				case TokenId.Is:
				case TokenId.Isnull:
				case TokenId.Join:
				case TokenId.Left:
				case TokenId.Like:
				case TokenId.Natural:
				case TokenId.Notnull:
				case TokenId.Outer:
				case TokenId.Overlaps:
				case TokenId.Right:
				case TokenId.Similar:
				case TokenId.Tablesample:
					Advance();
					functionExpression.FunctionName = QualifiedName2.CreateFromCurrentToken(this);
					break;
				default:
					return false;
			}
		}
		
		if (!ConsumeToken(TokenId.OpenParen))
			return false;
		
		// Arguments are parsed only when the lookahead can start an expression, so f() yields an
		// empty Parameters list; any other non-starting token fails at the ConsumeToken below.
		if (FirstTokenBitsC[(int)LookAheadToken.Id] != 0
		    || LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen })
		    || IsNonReservedWord()
		    || IsTypeStart())
		{
			if (!ParseOrExpression(out Expression parameter))
				return false;
			functionExpression.Parameters.Add(parameter);
			
			while (CurrentTokenId() == TokenId.Comma)
			{
				Advance();
				if (!ParseOrExpression(out Expression nextParameter))
					return false;
				functionExpression.Parameters.Add(nextParameter);
			}
		}
		
		if (!ConsumeToken(TokenId.CloseParen))
			return false;
		
		functionExpression.EndOffset = Token.EndOffset;
		return true;
	}
}
