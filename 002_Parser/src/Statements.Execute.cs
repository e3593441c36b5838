/*
 * Parses EXECUTE statements in their three shapes, EXECUTE AS clauses, EXECUTE options,
 * parenthesized queries and OR-joined expressions. Each method is a recursive-descent step: it
 * builds a node spanning from the lookahead token, consumes tokens through Advance or
 * TryConsumeToken, and returns false at the first mismatch, leaving the out node partly filled. On
 * success it sets EndOffset from Token, the last consumed token, so the node covers its full
 * source text. ParseExecuteStatement uses ParseExecuteOption for WITH clauses, and
 * ParseExpressionList and ParseDefaultOrExpression build on ParseOrExpression.
 */
using System.Collections.Generic;
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead {
	bool ParseExecuteStatement(out ExecuteAsStatement executeAsStatement) {
		// The node starts at the EXEC/EXECUTE keyword, so its range includes it even though the
		// keyword is not stored.
		executeAsStatement = new ExecuteAsStatement(LookAheadToken.TextRange);
		if (ExecuteKeywordTokens[(int)LookAheadToken.Id] != 0) {
			Advance();
		} else {
			return false;
		}
		// After the keyword, one of three forms is chosen: AS principal, a procedure call with a
		// name, or a parenthesized string batch.
		if (GetLookAheadTokenKind() == TokenId.As) {
			Advance();
			switch (GetLookAheadTokenKind()) {
				case TokenId.User:
				case TokenId.Login:
					// The outer case already limited this to USER or LOGIN, so the default branch
					// here never returns in practice.
					switch (GetLookAheadTokenKind()) {
						case TokenId.User:
							Advance();
							executeAsStatement.SetExecuteAsWhat(ExecuteAsWhat.User);
							break;
						case TokenId.Login:
							Advance();
							executeAsStatement.SetExecuteAsWhat(ExecuteAsWhat.Login);
							break;
						default:
							return false;
					}
					if (!TryConsumeToken(TokenId.Equality)) { return false; }
					if (!ParseStringLiteral(out QuotedStringLiteral identifierOrString2)) { return false; }
					executeAsStatement.Alias = identifierOrString2;
					break;
				// Without USER or LOGIN, a bare string literal is treated as a user name and
				// CALLER as the caller; anything else fails.
				default: {
					switch (GetLookAheadTokenKind()) {
						case TokenId.StringLiteral:
							if (!ParseStringLiteral(out QuotedStringLiteral identifierOrString3)) { return false; }
							executeAsStatement.Alias = identifierOrString3;
							executeAsStatement.SetExecuteAsWhat(ExecuteAsWhat.User);
							break;
						case TokenId.Caller:
							Advance();
							executeAsStatement.SetExecuteAsWhat(ExecuteAsWhat.Caller);
							break;
						default:
							return false;
					}

					break;
				}
			}
		} else if (
			IdentifierTokens[(int)LookAheadToken.Id] != 0 ||
			AheadIsLocalVariableAssign() ||
			AheadIsIdentifier()
		) {
			// For a return-value capture such as "@rc = dbo.proc", the variable goes to Principal
			// and the Eq is required before the procedure name.
			if (AheadIsLocalVariableAssign()) {
				if (!ParseTextKeyword(out var identifier)) { return false; }
				executeAsStatement.Principal = identifier;
				if (!TryConsumeToken(TokenId.Equality)) { return false; }
			}

			// The called module's multi-part name is stored in Options.
			if (!ParseMultiPartIdentifier(out var identifierOrString)) { return false; }
			executeAsStatement.Options = identifierOrString;

			// Arguments are optional: if the lookahead cannot start one, the list stays empty and
			// parsing moves on to WITH.
			if (
				ExpressionStartTokens[(int)LookAheadToken.Id] != 0 ||
				AheadIsIdentifier() ||
				AheadIsTableFunctionCall() ||
				AheadIsExpressionStart() ||
				AheadIsLocalVariableAssign() ||
				AheadIsStatementKeyword() ||
				AheadIsRankingFunctionCall()
			) {
				if (!ParseExecuteArgument(out var execOptStatementIDEPOrExpr)) { return false; }
				executeAsStatement.Arguments.Add(execOptStatementIDEPOrExpr);
				while (GetLookAheadTokenKind() == TokenId.Comma) {
					Advance();
					if (!ParseExecuteArgument(out var execOptStatementIDEPOrExpr2)) { return false; }
					executeAsStatement.Arguments.Add(execOptStatementIDEPOrExpr2);
				}
			}

			// WITH takes one or more comma-separated options, each parsed by ParseExecuteOption
			// into Clauses.
			if (GetLookAheadTokenKind() == TokenId.With) {
				Advance();
				if (!ParseExecuteOption(out var execOpt)) { return false; }
				executeAsStatement.Clauses.Add(execOpt);
				while (GetLookAheadTokenKind() == TokenId.Comma) {
					Advance();
					if (!ParseExecuteOption(out var execOpt2)) { return false; }
					executeAsStatement.Clauses.Add(execOpt2);
				}
			}
		} else if (GetLookAheadTokenKind() == TokenId.OpenParen) {
			Advance();
			// The parenthesized form takes a comma-separated list of batch pieces, which may be
			// empty, and then requires the close paren.
			executeAsStatement.SetExecuteAsWhat(ExecuteAsWhat.Expression);
			if (
				ExpressionStartTokens[(int)LookAheadToken.Id] != 0 ||
				AheadIsIdentifier() ||
				AheadIsTableFunctionCall() ||
				AheadIsExpressionStart() ||
				AheadIsLocalVariableAssign() ||
				AheadIsStatementKeyword() ||
				AheadIsRankingFunctionCall()
			) {
				if (!ParseExecuteArgument(out var execOptStatementIDEPOrExpr)) { return false; }
				executeAsStatement.Arguments.Add(execOptStatementIDEPOrExpr);

				while (GetLookAheadTokenKind() == TokenId.Comma) {
					Advance();
					if (!ParseExecuteArgument(out var execOptStatementIDEPOrExpr2)) { return false; }
					executeAsStatement.Arguments.Add(execOptStatementIDEPOrExpr2);
				}
			}
			if (!TryConsumeToken(TokenId.CloseParen)) { return false; }
			// After the batch, AS LOGIN stores its string in Name, while AS USER stores it in
			// Alias.
			if (GetLookAheadTokenKind() == TokenId.As) {
				Advance();
				switch (GetLookAheadTokenKind()) {
					case TokenId.Login: {
						Advance();
						if (!TryConsumeToken(TokenId.Equality)) { return false; }
						if (!ParseStringLiteral(out QuotedStringLiteral identifierOrString1)) { return false; }
						executeAsStatement.Name = identifierOrString1;
						break;
					}
					case TokenId.User: {
						Advance();
						if (!TryConsumeToken(TokenId.Equality)) { return false; }
						if (!ParseStringLiteral(out QuotedStringLiteral identifierOrString2)) { return false; }
						executeAsStatement.Alias = identifierOrString2;
						break;
					}
					default:
						return false;
				}
			}
			var x = GetLookAheadTokenKind();
			// AT DATA_SOURCE name goes to Source, and AT linked-server name goes to Destination;
			// AT followed by anything else fails.
			if (x == TokenId.At) {
				Advance();
				if (GetLookAheadTokenKind() == TokenId.Data_Source) {
					Advance();
					if (!ParseIdentifier2(out var identifierOrString)) { return false; }
					executeAsStatement.Source = identifierOrString;
				} else if (AheadIsIdentifier()) {
					if (!ParseIdentifier2(out var identifierOrString)) { return false; }
					executeAsStatement.Destination = identifierOrString;
				} else {
					return false;
				}
			}
		} else {
			return false;
		}

		// Every successful form ends here, so EndOffset is the end of whichever token was consumed
		// last.
		executeAsStatement.EndOffset = Token.EndOffset;
		return true;
	}

	bool ParseExecuteAsClause(out ExecuteAsClause executeAs) {
		// Handles the EXECUTE AS clause of a module definition, where AS is mandatory and the
		// target is CALLER, SELF, OWNER or a quoted name.
		executeAs = new ExecuteAsClause(LookAheadToken.TextRange);
		if (ExecuteKeywordTokens[(int)LookAheadToken.Id] != 0) {
			Advance();
		} else {
			return false;
		}
		if (!TryConsumeToken(TokenId.As)) { return false; }
		switch (GetLookAheadTokenKind()) {
			case TokenId.Caller:
				Advance();
				executeAs.SetExecuteAsType(ExecuteAsType.Caller);
				break;
			case TokenId.Self:
				Advance();
				executeAs.SetExecuteAsType(ExecuteAsType.Self);
				break;
			case TokenId.Owner:
				Advance();
				executeAs.SetExecuteAsType(ExecuteAsType.Owner);
				break;
			case TokenId.StringLiteral: {
				if (!ParseStringLiteral(out QuotedStringLiteral strLitOrVar)) { return false; }
				executeAs.Principal = strLitOrVar;
				// A quoted principal is kept in Principal and is marked LiteralName, unlike the
				// keyword forms, which store no text.
				executeAs.SetExecuteAsType(ExecuteAsType.LiteralName);
				break;
			}
			default:
				return false;
		}

		executeAs.EndOffset = Token.EndOffset;
		return true;
	}

	bool ParseExecuteOption(out ExecuteOptionsNode executeOption) {
		// Parses one option after WITH: RECOMPILE, or RESULT SETS followed by UNDEFINED, NONE or a
		// parenthesized list.
		executeOption = new ExecuteOptionsNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind()) {
			case TokenId.Recompile:
				Advance();
				executeOption.SetOptionType(ExecuteOptionType.Recompile);
				break;
			case TokenId.Result:
				Advance();
				if (!TryConsumeToken(TokenId.Sets)) { return false; }
				switch (GetLookAheadTokenKind()) {
					case TokenId.Undefined: {
						Advance();
						executeOption.SetOptionType(ExecuteOptionType.ResultSetsUndefined);
						break;
					}
					case TokenId.None: {
						Advance();
						executeOption.SetOptionType(ExecuteOptionType.ResultSetsNone);
						break;
					}
					// "RESULT SETS ((a int), (b int))" yields two definitions in Options, and the
					// outer close paren must follow the last one.
					case TokenId.OpenParen: {
						Advance();
						executeOption.SetOptionType(ExecuteOptionType.ResultSets);
						if (!ParseResultSetsDefinition(out var resultSetDefinition)) { return false; }
						executeOption.Options.Add(resultSetDefinition);
						while (GetLookAheadTokenKind() == TokenId.Comma) {
							Advance();
							if (!ParseResultSetsDefinition(out var resultSetDefinition2)) { return false; }
							executeOption.Options.Add(resultSetDefinition2);
						}
						if (!TryConsumeToken(TokenId.CloseParen)) { return false; }
						break;
					}
					default:
						return false;
				}
				break;
			default:
				return false;
		}

		executeOption.EndOffset = Token.EndOffset;
		return true;
	}

	bool ParseParenthesizedClause(out WrappedNode2 wrapped) {
		// The first Advance skips the lead token without checking it, so the caller must have
		// confirmed it; after it, an open paren, a query and a close paren are required.
		wrapped = new WrappedNode2(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken(TokenId.OpenParen)) { return false; }
		if (!ParseQueryTail(out var query)) { return false; }
		wrapped.Inner2 = query;
		if (!TryConsumeToken(TokenId.CloseParen)) { return false; }
		wrapped.EndOffset = Token.EndOffset;
		return true;
	}

	bool ParseOrExpression(out SqlExpression expression) {
		expression = null;
		// The start offset is taken before the first operand so that every OR node covers the text
		// from the leftmost operand.
		var start = LookAheadToken.StartOffset;
		if (!ParseFullExpression(out var where)) { return false; }
		expression = where;
		// Chains fold to the left: "a OR b OR c" becomes ((a OR b) OR c), with each new node
		// taking the previous tree as Left.
		while (GetLookAheadTokenKind() == TokenId.Or) {
			var or = new BinaryExpression2(RangeFrom(start));
			or.SetOperatorType(OperatorType.Or);
			or.Left = expression;
			var orExpr = or;
			if (!TryConsumeToken(TokenId.Or)) { return false; }
			if (!ParseFullExpression(out var where2)) { return false; }
			orExpr.Right = where2;
			orExpr.EndOffset = Token.EndOffset;
			expression = orExpr;
		}
		// When there is no OR, this stretches the single parsed expression to the last consumed
		// token.
		expression.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Requires at least one expression; a comma that is not followed by a valid expression fails
	/// the whole list.
	/// </summary>
	bool ParseExpressionList(out List<SqlExpression> booleanExpressions) {
		booleanExpressions = new List<SqlExpression>();
		if (!ParseOrExpression(out var expression)) { return false; }
		booleanExpressions.Add(expression);
		while (GetLookAheadTokenKind() == TokenId.Comma) {
			Advance();
			if (!ParseOrExpression(out var expression2)) { return false; }
			booleanExpressions.Add(expression2);
		}
		return true;
	}

	bool ParseDefaultOrExpression(out SqlExpression expression) {
		expression = null;
		// DEFAULT becomes a SimpleNode that spans only the keyword token.
		if (GetLookAheadTokenKind() == TokenId.Default) {
			Advance();
			expression = new SimpleNode(Token.TextRange);
		} else if (
			ValueStartTokens[(int)LookAheadToken.Id] != 0 ||
			AheadIsIdentifier() ||
			AheadIsTableFunctionCall() ||
			AheadIsExpressionStart() ||
			AheadIsStatementKeyword() ||
			AheadIsRankingFunctionCall()
		) {
			// Other values are parsed only if the lookahead can start one; otherwise the method
			// fails without consuming anything.
			if (!ParseOrExpression(out var booleanExpr)) { return false; }
			expression = booleanExpr;
		} else {
			return false;
		}
		expression.EndOffset = Token.EndOffset;
		return true;
	}
}
