/*
 * Recursive-descent routines for part of the expression grammar. They cover a clause with optional
 * alias, BY anchor or result expression, AT TIME name and FOR expression, plus a wrapped
 * statement, left-associative OR chains and primary expressions. Every method returns false as
 * soon as a sub-parse or ExpectToken fails. End offsets are read from Token, the last consumed
 * token, so each one is set only after the node's final token is read. Branches are chosen by
 * LookAheadToken tests and byte tables indexed by token id, and nested operands, arguments and
 * subscripts recurse into ParseOrExpression.
 */
using System;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
	/// <summary>
	/// Builds the node from the leading token's range and requires ON right after it. The optional
	/// PERIOD, AS and BY ANCHOR PERIOD markers are recorded through the setters called at each
	/// step. On a false return the out node is already allocated but only partly filled.
	/// </summary>
	private bool ParseSourceClause (out CaseExpression3 a)
	{
		a = new CaseExpression3 (LookAheadToken.TextRange);


		// Consumes the keyword that led the caller here; its kind is not checked.
		Advance ();


		if (!ExpectToken (TokenId.On))
			return false;

		if (PeekTokenKind () == TokenId.Period)
		{
			Advance ();
			a.SetIsSearched (true);
		}

		Expression operand;
		if (!ParseOrExpression (out operand))
			return false;


		a.Operand = operand;

		// The name part is optional and starts at AS or at a bare or quoted identifier; AS is
		// consumed first, so AS must still be followed by a name or the parse fails.
		if (IsCurrentToken (TokenId.As) || IsCurrentToken (TokenId.Identifier) || IsCurrentToken (TokenId.QuotedIdentifier))
		{
			if (PeekTokenKind () == TokenId.As)
			{
				Advance ();
				a.SetIsSimple (true);
			}

			IdentifierNode subject;
			if (!ParseObjectName (out subject))
				return false;

			a.Subject = subject;
		}

		if (PeekTokenKind () == TokenId.By)
		{
			Advance ();

			if (PeekTokenKind () == TokenId.Anchor)
			{
				Advance ();
				a.SetIsNegated (true);

				if (PeekTokenKind () == TokenId.Period)
				{
					Advance ();
					a.SetHasElse (true);
				}

				IdentifierNode condition;
				if (!ParseObjectName (out condition))
					return false;

				a.Condition = condition;
			}

			else
			{
				// Without ANCHOR, BY needs an expression. The token id indexes a byte table where
				// a nonzero entry marks an expression start, and the other tests add further
				// starts. If none match, the whole clause fails rather than leaving Result empty.
				ReadOnlySpan<byte> expression_start = GetParseTable05 ();

				if (expression_start[(int)LookAheadToken.Id] != 0 || IsCurrentToken (TokenId.Cast) || IsCurrentToken (TokenId.Colon) || IsPlainColumnName () || IsSelectItemStart () || IsSubqueryStart ())
				{
					Expression result;
					if (!ParseOrExpression (out result))
						return false;

					a.Result = result;
				}

				else
					return false;
			}
		}

		if (PeekTokenKind () == TokenId.At)
		{
			Advance ();

			// After AT, TIME is mandatory, and the following token is read with ParseNameToken.
			if (!ExpectToken (TokenId.Time))
				return false;

			StringLiteral2 result_type;
			if (!ParseNameToken (out result_type))
				return false;

			a.ResultType = result_type;
		}

		if (PeekTokenKind () == TokenId.For)
		{
			Advance ();

			Expression else_result;
			if (!ParseOrExpression (out else_result))
				return false;

			a.ElseResult = else_result;
		}

		// Token is now the clause's last consumed token, whichever optional parts were present.
		a.EndOffset = Token.EndOffset;
		return true;
	}




	private bool ParseEmbeddedStatement (out StatementWrapper a)
	{
		a = new StatementWrapper (LookAheadToken.TextRange);


		// Consumes the leading token without checking it, then hands the rest to ParseStatement2.
		Advance ();

		Statement statement;
		if (!ParseStatement2 (out statement))
			return false;

		a.Inner = statement;

		a.EndOffset = Token.EndOffset;
		return true;
	}




	private bool ParseOrExpression (out Expression a)
	{
		a = null;


		// Captured before the first operand, so every OR node built below spans from the start of
		// the leftmost operand.
		var operation_start_offset = LookAheadToken.StartOffset;
		Expression left;
		if (!ParseAndExpression(out left))
			return false;

		a = left;




		// Builds a left-leaning tree: for a OR b OR c the first pass makes (a OR b) and the second
		// wraps it as ((a OR b) OR c), with both nodes starting at a's offset.
		while (PeekTokenKind () == TokenId.Or)
		{
			var op = new Parser.TSQL.Base.TeradataBinaryExpression(RangeFrom(operation_start_offset));
			op.SetOperatorKind(OperatorType.Or);

			op.Left = a;


			// The loop guard only peeked at OR; this step consumes it.
			if (!ExpectToken (TokenId.Or))
				return false;

			Expression right;
			if (!ParseAndExpression(out right))
				return false;

			op.Right = right;

			a = op;
		}


		// Runs even when no OR was seen, so a lone operand's end offset is also reset to the last
		// consumed token's end.
		a.EndOffset = Token.EndOffset;
		return true;
	}




	/// <summary>
	/// Branch order matters. CASE followed by WHEN goes to ParseDecodeExpression before the general
	/// CASE test. DATE, TIME or TIMESTAMP followed by a string literal are tried before the name
	/// branch, while their bare forms are tried only after it. If no branch matches, it returns
	/// false with the out value null.
	/// </summary>
	private bool ParsePrimaryExpression (out Expression a)
	{
		a = null;


		// string
		if (PeekTokenKind () == TokenId.StringLiteral)
		{
			StringLiteral2 literal_string;
			if (!ParseNameToken (out literal_string))
				return false;

			a = literal_string;
		}

		// number
		else
			if (PeekTokenKind () == TokenId.IntegerLiteral || PeekTokenKind () == TokenId.RealLiteral)
		{
			NamedNodeBase numeric_value;
			if (!ParseLiteral (out numeric_value))
				return false;

			a = numeric_value;
		}

		// CASE
		else
			if (IsCurrentToken(TokenId.Case) && IsNextToken(TokenId.When))
		{
			ArgumentsNode case_searched;
			if (!ParseDecodeExpression (out case_searched))
				return false;

			a = case_searched;
		}

		// CASE (normal)
		else
			if (IsCurrentToken (TokenId.Case))
		{
			ExpressionListPairNode2 case_expression;
			if (!ParseCaseExpression (out case_expression))
				return false;

			a = case_expression;
		}

		// CAST
		else
			if (IsCurrentToken (TokenId.Cast))
		{
			ExpressionWithList cast_expression;
			if (!TryParseLoadClause (out cast_expression))
				return false;

			a = cast_expression;

			// Consumes a chain of .identifier after the cast form; only a Dot followed by a plain
			// or quoted identifier continues the loop.
			while (IsCurrentToken (TokenId.Dot) && (IsNextToken(TokenId.Identifier) || IsNextToken(TokenId.QuotedIdentifier)))
			{
				Advance ();

				IdentifierNode attribute;
				if (!ParseObjectName (out attribute))
					return false;
			}
		}

		else
			if (IsSelectItemStart ())
		{
			TeradataExpressionBase from_item;
			if (!ParseFromItem (out from_item))
				return false;

			a = from_item;
		}

		// trim expression
		else
			if (IsCurrentToken (TokenId.Trim))
		{
			WrappedExpression trim_expr;
			if (!ParseOptionClause (out trim_expr))
				return false;

			a = trim_expr;
		}

		// expression ( extract )
		else
			if (IsCurrentTokenPair (TokenId.Extract, TokenId.OpenParen))
		{
			ExtractFunctionExpression extract_expression;
			if (!ParseExtractFunction (out extract_expression))
				return false;

			a = extract_expression;
		}

		// expression ( substring )
		else
			if (IsCurrentTokenPair (TokenId.Substring, TokenId.OpenParen))
		{
			ExtractFunctionExpression substring_expression;
			if (!ParseRowList (out substring_expression))
				return false;

			a = substring_expression;
		}

		else
			if (IsCurrentTokenPair (TokenId.Position, TokenId.OpenParen))
		{
			ExtractFunctionExpression position_expression;
			if (!ParseParenthesizedList (out position_expression))
				return false;

			a = position_expression;
		}

		else
			if (IsCurrentTokenPair (TokenId.Exists, TokenId.OpenParen))
		{
			var exists_expression = new ExistsExpression (LookAheadToken.TextRange);
			Advance ();

			WrappedExpression3 exists_query;
			if (!ParseParenthesizedObject (out exists_query))
				return false;

			exists_expression.Query = exists_query.Operand;
			a = exists_expression;
		}

		else
			if (IsCurrentToken (TokenId.Values))
		{
			ExtractFunctionExpression values_expression;
			if (!ParseValuesClause (out values_expression))
				return false;

			a = values_expression;
		}

		else
			if (IsCurrentTokenPair (TokenId.Translate, TokenId.OpenParen))
		{
			ExtractFunctionExpression translate_expression;
			if (!ParseTranslateExpression (out translate_expression))
				return false;

			a = translate_expression;
		}

		else
			if (IsCurrentTokenPair (TokenId.Session, TokenId.OpenParen))
		{
			SelectWrapperStatement session_expression;
			if (!ParseSetSession (out session_expression))
				return false;

			a = session_expression;
		}

		else
			if (IsSubqueryStart ())
		{
			WrappedExpression3 subquery;
			if (!ParseParenthesizedObject (out subquery))
				return false;

			a = subquery;
		}

		else
			if (IsCurrentTokenPair (TokenId.Date, TokenId.StringLiteral))
		{
			DateTimeLiteralExpression date_literal;
			if (!ParseDrop (out date_literal))
				return false;

			a = date_literal;
		}

		else
			if (IsCurrentTokenPair (TokenId.Time, TokenId.StringLiteral))
		{
			UnsupportedExpression2 time_literal;
			if (!ParseRenameClause (out time_literal))
				return false;

			a = time_literal;
		}

		else
			if (IsCurrentTokenPair (TokenId.Timestamp, TokenId.StringLiteral))
		{
			AfterTargetNode timestamp_literal;
			if (!ParseAfterClause (out timestamp_literal))
				return false;

			a = timestamp_literal;
		}

		else
			if (IsCurrentToken (TokenId.Interval))
		{
			IntervalExpression2 interval_literal;
			if (!ParseIntervalLiteral (out interval_literal))
				return false;

			a = interval_literal;
		}

		else
			if (GetNameStartTable () [(int)LookAheadToken.Id] != 0 || IsCurrentToken (TokenId.Colon) || IsPlainColumnName ())
		{
			QualifiedNameExpression object_name;
			if (!ParseObjectName (out object_name))
				return false;

			a = object_name;


			// Postfix loop after the name: .*, a .( member call ) form, or a bracket subscript,
			// repeated in any order; x.*[1] takes two passes.
			while (IsCurrentTokenPair (TokenId.Dot, TokenId.Star) || IsCurrentTokenPair (TokenId.Dot, TokenId.OpenParen) || IsCurrentToken (TokenId.OpenBracket))
			{
				if (IsCurrentTokenPair (TokenId.Dot, TokenId.Star))
				{
					Advance ();

					if (!ExpectToken (TokenId.Star))
						return false;
				}

				else
					if (IsCurrentTokenPair (TokenId.Dot, TokenId.OpenParen))
				{
					Advance ();

					if (!ExpectToken (TokenId.OpenParen))
						return false;

					IdentifierNode method_name;
					if (!ParseObjectName (out method_name))
						return false;

					// The argument list is optional and may be empty: when no expression-start
					// test matches, parsing goes straight to the closing parenthesis.
					if (IsCurrentToken (TokenId.OpenParen))
					{
						Advance ();

						ReadOnlySpan<byte> expression_start = GetParseTable05 ();

						if (expression_start[(int)LookAheadToken.Id] != 0 || IsCurrentToken (TokenId.Cast) || IsCurrentToken (TokenId.Colon) || IsPlainColumnName () || IsSelectItemStart () || IsSubqueryStart ())
						{
							Expression argument;
							if (!ParseOrExpression (out argument))
								return false;

							while (PeekTokenKind () == TokenId.Comma)
							{
								Advance ();
								if (!ParseOrExpression (out argument))
									return false;
							}
						}

						if (!ExpectToken (TokenId.CloseParen))
							return false;
					}

					if (PeekTokenKind () == TokenId.Returns)
					{
						Advance ();

						if (PeekTokenKind () == TokenId.Style)
						{
							Advance ();

							QualifiedNameExpression style_name;
							if (!ParseObjectName (out style_name))
								return false;
						}

						else
						{
							ReadOnlySpan<byte> data_type_start = GetParseTable28 ();

							// && binds tighter than ||, so a nonzero table entry alone is enough.
							// Otherwise the token must be identifier-like and be neither a column
							// attribute nor USING.
							if (data_type_start[(int)LookAheadToken.Id] != 0 || (IsCurrentToken (TokenId.Identifier) || IsCurrentToken (TokenId.QuotedIdentifier) || IsPlainColumnName ()) && (!IsColumnAttribute () && !IsCurrentToken (TokenId.Using)))
							{
								DataTypeNode2 return_type;
								if (!ParseDataType (out return_type))
									return false;
							}

							else
								return false;
						}
					}

					// Closes the parenthesis that was opened right after the dot.
					if (!ExpectToken (TokenId.CloseParen))
						return false;
				}

				else
				{
					Advance ();

					ReadOnlySpan<byte> expression_start = GetParseTable05 ();

					// A subscript may be empty, as in x[], or hold comma-separated expressions.
					if (expression_start[(int)LookAheadToken.Id] != 0 || IsCurrentToken (TokenId.Cast) || IsCurrentToken (TokenId.Colon) || IsPlainColumnName () || IsSelectItemStart () || IsSubqueryStart ())
					{
						Expression subscript;
						if (!ParseOrExpression (out subscript))
							return false;

						while (IsCurrentToken (TokenId.Comma))
						{
							Advance ();
							if (!ParseOrExpression (out subscript))
								return false;
						}
					}

					if (!ExpectToken (TokenId.CloseBracket))
						return false;
				}
			}
		}


		else
			if (PeekTokenKind () == TokenId.Null)
		{
			Advance ();
			// Consumes NULL and gives the node that token's own range.
			a = new UnsupportedExpression(Token.TextRange);
		}


		else
			if (PeekTokenKind () == TokenId.Date)
		{
			DateTimeLiteralExpression current_date;
			if (!ParseDrop (out current_date))
				return false;

			a = current_date;
		}


		else
			if (PeekTokenKind () == TokenId.Time)
		{
			UnsupportedExpression2 current_time;
			if (!ParseRenameClause (out current_time))
				return false;

			a = current_time;
		}


		else
			if (PeekTokenKind () == TokenId.Timestamp)
		{
			AfterTargetNode current_timestamp;
			if (!ParseAfterClause (out current_timestamp))
				return false;

			a = current_timestamp;
		}





		// parenthesized expression
		else
			if (PeekTokenKind () == TokenId.OpenParen)
		{
			TeradataParenthesizedExpression parenthesized_expression;
			if (!ParseTemporalClause (out parenthesized_expression))
				return false;

			a = parenthesized_expression;
		}

		else
			return false;



		// Each branch leaves Token at the primary's last token, so the end offset also covers any
		// postfix chain read above.
		a.EndOffset = Token.EndOffset;
		return true;
	}
}
