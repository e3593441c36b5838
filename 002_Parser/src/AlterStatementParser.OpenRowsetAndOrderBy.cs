/*
 * Parses pieces of T-SQL statements (OPENROWSET bulk options and sources, ORDER BY and OVER
 * clauses, INTO lists, query and procedure options, parameter definitions, query-store thresholds
 * and nested query expressions), each into its own AST node. Every method follows the same
 * pattern: it creates its node starting at the lookahead token's range, consumes tokens through
 * Advance and TryConsumeToken, and calls the other methods here for nested parts. It then stamps
 * EndOffset from the last consumed token. On any mismatch a method returns false at once, leaving
 * a partly filled node in its out parameter and the tokens it already consumed consumed, so
 * callers must treat false as a hard failure. Membership tests such as
 * MultiPartIdentifierStartTokens and SetOperatorTokens are lookup tables indexed by token id,
 * where nonzero means the token belongs to the set.
 */
using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
	/// <summary>
	/// Parses one OPENROWSET(BULK ...) option of the form KEYWORD = value, or ORDER (col
	/// [ASC|DESC], ...) [UNIQUE]. It records the option kind with SetBulkOption and stores the
	/// value in the node property each case assigns. An unrecognised keyword returns false without
	/// consuming anything, so a caller can use that to stop an option loop.
	/// </summary>
	private bool ParseOpenRowsetBulkOption(out OpenRowsetBulkNode option)
	{
		option = new OpenRowsetBulkNode(base.LookAheadToken.TextRange);
		TokenId id = this.GetLookAheadTokenKind();
		switch (id)
		{
			// Each case consumes the keyword, then requires '='; a missing '=' fails after the
			// keyword is already consumed.
			case TokenId.Datasource:
				{
					this.Advance();
					option.SetBulkOption(OpenRowsetBulkOptionType.Datasource);
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseStringLiteral(out QuotedStringLiteral dataSource))
					{
						return false;
					}
					option.Provider = dataSource;
				}
				break;
			case TokenId.Errorfile:
				{
					this.Advance();
					option.SetBulkOption(OpenRowsetBulkOptionType.Errorfile);
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseStringLiteral(out QuotedStringLiteral errorFile))
					{
						return false;
					}
					option.Format = errorFile;
				}
				break;
			case TokenId.Errorfile_Data_Source:
				{
					this.Advance();
					option.SetBulkOption(OpenRowsetBulkOptionType.ErrorfileDataSource);
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseStringLiteral(out QuotedStringLiteral errorFileDataSource))
					{
						return false;
					}
					option.Query = errorFileDataSource;
				}
				break;
			// MAXERRORS, FIRSTROW, LASTROW and ROWS_PER_BATCH accept any expression through
			// ParseOrExpression, while the other keyword options accept only a quoted string
			// literal.
			case TokenId.Maxerrors:
				{
					this.Advance();
					option.SetBulkOption(OpenRowsetBulkOptionType.Maxerrors);
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseOrExpression(out SqlExpression maxErrors))
					{
						return false;
					}
					option.FieldTerminator = maxErrors;
				}
				break;
			case TokenId.Firstrow:
				{
					this.Advance();
					option.SetBulkOption(OpenRowsetBulkOptionType.Firstrow);
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseOrExpression(out SqlExpression firstRow))
					{
						return false;
					}
					option.Delimiter = firstRow;
				}
				break;
			case TokenId.Lastrow:
				{
					this.Advance();
					option.SetBulkOption(OpenRowsetBulkOptionType.Lastrow);
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseOrExpression(out SqlExpression lastRow))
					{
						return false;
					}
					option.RowTerminator = lastRow;
				}
				break;
			case TokenId.Rows_Per_Batch:
				{
					this.Advance();
					option.SetBulkOption(OpenRowsetBulkOptionType.RowsPerBatch);
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseOrExpression(out SqlExpression rowsPerBatch))
					{
						return false;
					}
					option.EscapeCharacter = rowsPerBatch;
				}
				break;
			// ORDER needs at least one sort key inside the parentheses, for example ORDER (id
			// DESC, name) adds two entries to Columns in source order.
			case TokenId.Order:
				{
					this.Advance();
					option.SetBulkOption(OpenRowsetBulkOptionType.Order);
					if (!this.TryConsumeToken(TokenId.OpenParen))
					{
						return false;
					}
					if (!this.ParseSortKey(out ConstraintEntry column))
					{
						return false;
					}
					option.Columns.Add(column);
					while (this.GetLookAheadTokenKind() == TokenId.Comma)
					{
						this.Advance();
						if (!this.ParseSortKey(out ConstraintEntry nextColumn))
						{
							return false;
						}
						option.Columns.Add(nextColumn);
					}
					if (!this.TryConsumeToken(TokenId.CloseParen))
					{
						return false;
					}
					// A trailing UNIQUE after the closing parenthesis is optional and only sets
					// the header flag; without it the flag is left at its default.
					if (this.GetLookAheadTokenKind() == TokenId.Unique)
					{
						this.Advance();
						option.SetHasHeader(true);
					}
				}
				break;
			case TokenId.Codepage:
				{
					this.Advance();
					option.SetBulkOption(OpenRowsetBulkOptionType.Codepage);
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseStringLiteral(out QuotedStringLiteral codepage))
					{
						return false;
					}
					option.DataSource = codepage;
				}
				break;
			case TokenId.Format:
				{
					this.Advance();
					option.SetBulkOption(OpenRowsetBulkOptionType.Format);
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseStringLiteral(out QuotedStringLiteral format))
					{
						return false;
					}
					option.FirstRow = format;
				}
				break;
			case TokenId.Fieldquote:
				{
					this.Advance();
					option.SetBulkOption(OpenRowsetBulkOptionType.FieldQuote);
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseStringLiteral(out QuotedStringLiteral fieldQuote))
					{
						return false;
					}
					option.LastRow = fieldQuote;
				}
				break;
			case TokenId.Formatfile:
				{
					this.Advance();
					option.SetBulkOption(OpenRowsetBulkOptionType.FormatFile);
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseStringLiteral(out QuotedStringLiteral formatFile))
					{
						return false;
					}
					option.Codepage = formatFile;
				}
				break;
			case TokenId.Formatfile_Data_Source:
				{
					this.Advance();
					option.SetBulkOption(OpenRowsetBulkOptionType.FormatFileDataSource);
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseStringLiteral(out QuotedStringLiteral formatFileDataSource))
					{
						return false;
					}
					option.Provider = formatFileDataSource;
				}
				break;
			default:
				{
					return false;
				}
		}
		// base.Token is the last token consumed, so the node spans from the option keyword through
		// its value or closing parenthesis.
		option.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses OPENROWSET(a, b [, c]) [WITH name | WITH (column definitions)] [[AS] alias], starting
	/// with the lookahead on the leading keyword, which is skipped unchecked. Two arguments are
	/// required and a third is optional, for example (p, 'conn', 'query') fills FirstPart,
	/// SecondPart and ThirdPart.
	/// </summary>
	private bool ParseOpenRowsetSource(out MultiPartNode source)
	{
		source = new MultiPartNode(base.LookAheadToken.TextRange);
		this.Advance();
		if (!this.TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		if (!this.ParseOrExpression(out SqlExpression firstPart))
		{
			return false;
		}
		source.FirstPart = firstPart;
		if (!this.TryConsumeToken(TokenId.Comma))
		{
			return false;
		}
		if (!this.ParseOrExpression(out SqlExpression secondPart))
		{
			return false;
		}
		source.SecondPart = secondPart;
		if (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			this.Advance();
			if (!this.ParseOrExpression(out SqlExpression thirdPart))
			{
				return false;
			}
			source.ThirdPart = thirdPart;
		}
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		// After WITH, a name is tried before a parenthesised list; anything else after WITH fails
		// rather than leaving WITH unused.
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			this.Advance();
			if (MultiPartIdentifierStartTokens[(int)base.LookAheadToken.Id] != 0 || this.AheadIsIdentifier())
			{
				if (!this.ParseMultiPartIdentifier(out FullyQualifiedNameNode tail))
				{
					return false;
				}
				source.Tail = tail;
			}
			else if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
			{
				this.Advance();
				// At least one column definition is required, and each goes into Clauses in order.
				if (!this.ParseColumnDefinition(out ExpressionQuadNode column))
				{
					return false;
				}
				source.Clauses.Add(column);
				while (this.GetLookAheadTokenKind() == TokenId.Comma)
				{
					this.Advance();
					if (!this.ParseColumnDefinition(out ExpressionQuadNode nextColumn))
					{
						return false;
					}
					source.Clauses.Add(nextColumn);
				}
				if (!this.TryConsumeToken(TokenId.CloseParen))
				{
					return false;
				}
			}
			else
			{
				return false;
			}
		}
		// The alias is optional, but once AheadIsAliasName accepts the lookahead an optional AS is
		// skipped and either an identifier or a TempVar token must follow, otherwise the source
		// fails.
		if (this.AheadIsAliasName())
		{
			if (this.GetLookAheadTokenKind() == TokenId.As)
			{
				this.Advance();
			}
			if (this.AheadIsIdentifier())
			{
				if (!this.ParseIdentifier2(out SimpleName alias))
				{
					return false;
				}
				source.Options = alias;
			}
			else if (this.GetLookAheadTokenKind() == TokenId.TempVar)
			{
				if (!this.ParseIdentifier3(out SimpleName tempAlias))
				{
					return false;
				}
				source.Options = tempAlias;
			}
			else
			{
				return false;
			}
		}
		source.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses name = expression, or a name followed by a token of kind Unknown, which is consumed
	/// and leaves Right unset. Any other token after the name fails.
	/// </summary>
	private bool ParseAssignment(out AssignmentNode6 assignment)
	{
		assignment = new AssignmentNode6(base.LookAheadToken.TextRange);
		if (!this.ParseTextKeyword(out SimpleName left))
		{
			return false;
		}
		assignment.Left = left;
		switch (this.GetLookAheadTokenKind())
		{
			case TokenId.Equality:
				{
					this.Advance();
					if (!this.ParseOrExpression(out SqlExpression right))
					{
						return false;
					}
					assignment.Right = right;
				}
				break;
			case TokenId.Unknown:
				{
					this.Advance();
				}
				break;
			default:
				{
					return false;
				}
		}
		assignment.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses KEYWORD ( option [, option ...] ), skipping the leading keyword unchecked; at least
	/// one query option is required and each is appended in order.
	/// </summary>
	private bool ParseOptionClause(out OptionClause clause)
	{
		clause = new OptionClause(base.LookAheadToken.TextRange);
		this.Advance();
		if (!this.TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		if (!this.QueryOption(out QueryOptionNode queryOption))
		{
			return false;
		}
		clause.Options.Add(queryOption);
		while (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			this.Advance();
			if (!this.QueryOption(out QueryOptionNode nextOption))
			{
				return false;
			}
			clause.Options.Add(nextOption);
		}
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		clause.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses ORDER BY item [, item ...] with an optional trailing OFFSET ... FETCH clause; the
	/// leading ORDER token is skipped unchecked, but BY is required. The OVER clause reuses this
	/// method for its ordering part.
	/// </summary>
	private bool ParseOrderByClause(out SetClauseNode2 clause)
	{
		clause = new SetClauseNode2(base.LookAheadToken.TextRange);
		this.Advance();
		if (!this.TryConsumeToken(TokenId.By))
		{
			return false;
		}
		if (!this.ParseOrderByItem(out OptionalClause2 item))
		{
			return false;
		}
		clause.Assignments.Add(item);
		while (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			this.Advance();
			if (!this.ParseOrderByItem(out OptionalClause2 nextItem))
			{
				return false;
			}
			clause.Assignments.Add(nextItem);
		}
		if (this.GetLookAheadTokenKind() == TokenId.Offset)
		{
			if (!this.ParseOffsetFetchClause(out OperandPairNode22 offsetFetch))
			{
				return false;
			}
			clause.From = offsetFetch;
		}
		clause.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses one ORDER BY item: an expression, then optionally ASC, DESC or USING name. ASC is
	/// consumed and recorded the same as no direction, DESC sets the enabled flag and USING stores
	/// the following identifier in Name. If SortDirectionTokens marks any other token, the item
	/// fails.
	/// </summary>
	private bool ParseOrderByItem(out OptionalClause2 item)
	{
		item = new OptionalClause2(base.LookAheadToken.TextRange);
		if (!this.ParseOrExpression(out SqlExpression expression))
		{
			return false;
		}
		item.Clause = expression;
		if (SortDirectionTokens[(int)base.LookAheadToken.Id] != 0)
		{
			switch (this.GetLookAheadTokenKind())
			{
				case TokenId.Asc:
					{
						this.Advance();
					}
					break;
				case TokenId.Desc:
					{
						this.Advance();
						item.SetEnabled(true);
					}
					break;
				case TokenId.Using:
					{
						this.Advance();
						if (!this.ParseIdentifier2(out SimpleName name))
						{
							return false;
						}
						item.Name = name;
					}
					break;
				default:
					{
						return false;
					}
			}
		}
		item.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses a sort key for the bulk ORDER option: a multi-part column name followed by optional
	/// ASC or DESC. Only DESC sets the flag, so ASC and no direction leave identical nodes.
	/// </summary>
	private bool ParseSortKey(out ConstraintEntry entry)
	{
		entry = new ConstraintEntry(base.LookAheadToken.TextRange);
		if (!this.ParseMultiPartIdentifier(out FullyQualifiedNameNode column))
		{
			return false;
		}
		entry.Constraint = column;
		TokenId id = this.GetLookAheadTokenKind();
		bool flag;
		if (id == TokenId.Asc || id == TokenId.Desc)
		{
			flag = true;
		}
		else
		{
			flag = false;
		}
		if (flag)
		{
			switch (this.GetLookAheadTokenKind())
			{
				case TokenId.Asc:
					{
						this.Advance();
					}
					break;
				case TokenId.Desc:
					{
						this.Advance();
						entry.SetFlagged(true);
					}
					break;
				default:
					{
						return false;
					}
			}
		}
		entry.EndOffset = base.Token.EndOffset;
		return true;
	}

	private bool ParseIntoClause(out MultiListNode clause)
	{
		clause = new MultiListNode(base.LookAheadToken.TextRange);
		this.Advance();
		if (!this.ParseSelectElement(out AssignmentNode2 element))
		{
			return false;
		}
		clause.FirstItems.Add(element);
		while (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			this.Advance();
			if (!this.ParseSelectElement(out AssignmentNode2 nextElement))
			{
				return false;
			}
			clause.FirstItems.Add(nextElement);
		}
		if (this.GetLookAheadTokenKind() == TokenId.Into)
		{
			this.Advance();
			// A LocalVar target is checked first and goes to Lead, while a multi-part name goes to
			// Tail; so exactly one of the two is set once INTO is parsed.
			if (this.GetLookAheadTokenKind() == TokenId.LocalVar)
			{
				if (!this.ParseTextKeyword(out SimpleName variable))
				{
					return false;
				}
				clause.Lead = variable;
			}
			else if (MultiPartIdentifierStartTokens[(int)base.LookAheadToken.Id] != 0 || this.AheadIsIdentifier())
			{
				if (!this.ParseMultiPartIdentifier(out FullyQualifiedNameNode target))
				{
					return false;
				}
				clause.Tail = target;
			}
			else
			{
				return false;
			}
			if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
			{
				this.Advance();
				if (!this.ParseVariable(out SimpleName column))
				{
					return false;
				}
				clause.SecondItems.Add(column);
				while (this.GetLookAheadTokenKind() == TokenId.Comma)
				{
					this.Advance();
					if (!this.ParseVariable(out SimpleName nextColumn))
					{
						return false;
					}
					clause.SecondItems.Add(nextColumn);
				}
				if (!this.TryConsumeToken(TokenId.CloseParen))
				{
					return false;
				}
			}
		}
		clause.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses OVER name or OVER ( [PARTITION BY ...] [ORDER BY ...] [ROWS|RANGE frame] ). Inside
	/// the parentheses the three parts are optional but checked only in that fixed order. A part
	/// written out of order is left as the lookahead and the closing-parenthesis check then fails.
	/// Empty parentheses are accepted with all three parts unset.
	/// </summary>
	private bool ParseOverClause(out FourPartNode clause)
	{
		clause = new FourPartNode(base.LookAheadToken.TextRange);
		this.Advance();
		if (this.AheadIsIdentifier())
		{
			if (!this.ParseIdentifier2(out SimpleName windowName))
			{
				return false;
			}
			clause.Target = windowName;
		}
		else if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
		{
			this.Advance();
			if (this.GetLookAheadTokenKind() == TokenId.Partition)
			{
				if (!this.ParsePartitionClause(out ExpressionList2 partition))
				{
					return false;
				}
				clause.Source = partition;
			}
			if (this.GetLookAheadTokenKind() == TokenId.Order)
			{
				if (!this.ParseOrderByClause(out SetClauseNode2 orderBy))
				{
					return false;
				}
				clause.Condition = orderBy;
			}
			TokenId id = this.GetLookAheadTokenKind();
			bool flag;
			if (id == TokenId.Range || id == TokenId.Rows)
			{
				flag = true;
			}
			else
			{
				flag = false;
			}
			if (flag)
			{
				if (!this.ParseWindowFrame(out RowRangeClause frame))
				{
					return false;
				}
				clause.Alias = frame;
			}
			if (!this.TryConsumeToken(TokenId.CloseParen))
			{
				return false;
			}
		}
		else
		{
			return false;
		}
		clause.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses expression ) [COLLATE name] after skipping the current token unchecked. The closing
	/// parenthesis is required, and the collation name is stored only when COLLATE follows.
	/// </summary>
	private bool ParseColumnCollation(out DelegatingExpression expression)
	{
		expression = new DelegatingExpression(base.LookAheadToken.TextRange);
		this.Advance();
		if (!this.ParseOrExpression(out SqlExpression inner))
		{
			return false;
		}
		expression.Inner6 = inner;
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		if (this.GetLookAheadTokenKind() == TokenId.Collate)
		{
			this.Advance();
			if (!this.ParseIdentifier2(out SimpleName collation))
			{
				return false;
			}
			expression.Inner = collation;
		}
		expression.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses a full statement after skipping the current token, then requires a closing
	/// parenthesis, so the nested statement must end exactly at ')'.
	/// </summary>
	private bool ParseParenthesizedStatement(out WrapperStatement3 statement)
	{
		statement = new WrapperStatement3(base.LookAheadToken.TextRange);
		this.Advance();
		if (!this.ParseStatement(out Statement body))
		{
			return false;
		}
		statement.Body = body;
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		statement.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses KEYWORD ( expression AS data type [USING 'string'] ), filling Head, Middle and Tail;
	/// AS and both parentheses are required, and Tail stays unset without USING.
	/// </summary>
	private bool ParseParseFunction(out HeadMiddleTailNode node)
	{
		node = new HeadMiddleTailNode(base.LookAheadToken.TextRange);
		this.Advance();
		if (!this.TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		if (!this.ParseOrExpression(out SqlExpression head))
		{
			return false;
		}
		node.Head = head;
		if (!this.TryConsumeToken(TokenId.As))
		{
			return false;
		}
		if (!this.ParseDataType(out DataTypeSpecifier dataType))
		{
			return false;
		}
		node.Middle = dataType;
		if (this.GetLookAheadTokenKind() == TokenId.Using)
		{
			this.Advance();
			if (!this.ParseStringLiteral(out QuotedStringLiteral culture))
			{
				return false;
			}
			node.Tail = culture;
		}
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		node.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses PARTITION BY followed by a list of expressions from the list-returning
	/// ParseExpressionList, copying them into Items in order.
	/// </summary>
	private bool ParsePartitionClause(out ExpressionList2 list)
	{
		list = new ExpressionList2(base.LookAheadToken.TextRange);
		this.Advance();
		if (!this.TryConsumeToken(TokenId.By))
		{
			return false;
		}
		if (!this.ParseExpressionList(out List<SqlExpression> expressions))
		{
			return false;
		}
		list.Items.AddRange(expressions);
		list.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the current token, requires a '.', then parses query options into Subquery; a missing
	/// dot fails before any option is read.
	/// </summary>
	private bool ParsePartitionFunctionCall(out SubqueryStatement statement)
	{
		statement = new SubqueryStatement(base.LookAheadToken.TextRange);
		this.Advance();
		if (!this.TryConsumeToken(TokenId.Dot))
		{
			return false;
		}
		if (!this.ParseQueryOptions(out QueryOptionsNode subquery))
		{
			return false;
		}
		statement.Subquery = subquery;
		statement.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses a number optionally followed by TO and a second number, for example 1 TO 5 sets Left
	/// and Right, while a lone 3 sets only Left.
	/// </summary>
	private bool ParseRangeClause(out PairNode5 range)
	{
		range = new PairNode5(base.LookAheadToken.TextRange);
		if (!this.ParseKeyword(out NumericLiteral left))
		{
			return false;
		}
		range.Left = left;
		// TryConsumeToken cannot fail here, since AheadIsTokenSequence has just confirmed that TO
		// is next.
		if (this.AheadIsTokenSequence(TokenId.To))
		{
			if (!this.TryConsumeToken(TokenId.To))
			{
				return false;
			}
			if (!this.ParseKeyword(out NumericLiteral right))
			{
				return false;
			}
			range.Right = right;
		}
		range.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses expression TO expression; unlike the range form, TO and the second expression are
	/// both required.
	/// </summary>
	private bool ParseKeyValuePair(out TwoOperandNode2 pair)
	{
		pair = new TwoOperandNode2(base.LookAheadToken.TextRange);
		if (!this.ParseOrExpression(out SqlExpression first))
		{
			return false;
		}
		pair.First = first;
		if (!this.TryConsumeToken(TokenId.To))
		{
			return false;
		}
		if (!this.ParseOrExpression(out SqlExpression second))
		{
			return false;
		}
		pair.Second = second;
		pair.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts either an identifier, stored as InnerExpression, or the PRIMARY keyword, which is
	/// consumed and leaves InnerExpression unset. Any other token fails without consuming anything.
	/// </summary>
	private bool ParseConstraintTarget(out ExpressionWrapper2 target)
	{
		target = new ExpressionWrapper2(base.LookAheadToken.TextRange);
		if (this.AheadIsIdentifier())
		{
			if (!this.ParseIdentifier2(out SimpleName name))
			{
				return false;
			}
			target.InnerExpression = name;
		}
		else if (this.GetLookAheadTokenKind() == TokenId.Primary)
		{
			if (!this.TryConsumeToken(TokenId.Primary))
			{
				return false;
			}
		}
		else
		{
			return false;
		}
		target.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Maps MUST_CHANGE or UNLOCK to a password option type; any other token fails without being
	/// consumed.
	/// </summary>
	private bool ParsePasswordOption(out PasswordOptionNode option)
	{
		option = new PasswordOptionNode(base.LookAheadToken.TextRange);
		switch (this.GetLookAheadTokenKind())
		{
			case TokenId.Must_Change:
				{
					this.Advance();
					option.SetOptionType(PasswordOptionType.MustChange);
				}
				break;
			case TokenId.Unlock:
				{
					this.Advance();
					option.SetOptionType(PasswordOptionType.Unlock);
				}
				break;
			default:
				{
					return false;
				}
		}
		option.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the current token, parses a WITH clause as Target, then an optional AS and a required
	/// identifier as Condition.
	/// </summary>
	private bool ParseAliasedPrincipal(out ThreePartNode2 node)
	{
		node = new ThreePartNode2(base.LookAheadToken.TextRange);
		this.Advance();
		if (!this.ParseWithClause(out WithClauseNode target))
		{
			return false;
		}
		node.Target = target;
		if (this.GetLookAheadTokenKind() == TokenId.As)
		{
			this.Advance();
		}
		if (!this.ParseIdentifier2(out SimpleName alias))
		{
			return false;
		}
		node.Condition = alias;
		node.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Maps LINUX or WINDOWS to the platform type; any other token fails without being consumed.
	/// </summary>
	private bool ParsePlatformOption(out PlatformTypeNode platform)
	{
		platform = new PlatformTypeNode(base.LookAheadToken.TextRange);
		switch (this.GetLookAheadTokenKind())
		{
			case TokenId.Linux:
				{
					this.Advance();
					platform.SetPlatformType(PlatformType.Linux);
				}
				break;
			case TokenId.Windows:
				{
					this.Advance();
					platform.SetPlatformType(PlatformType.Windows);
				}
				break;
			default:
				{
					return false;
				}
		}
		platform.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the current token, then collects one or more comma-separated expressions into
	/// Statements in source order.
	/// </summary>
	private bool ParsePrintStatement(out StatementList list)
	{
		list = new StatementList(base.LookAheadToken.TextRange);
		this.Advance();
		if (!this.ParseOrExpression(out SqlExpression expression))
		{
			return false;
		}
		list.Statements.Add(expression);
		while (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			this.Advance();
			if (!this.ParseOrExpression(out SqlExpression nextExpression))
			{
				return false;
			}
			list.Statements.Add(nextExpression);
		}
		list.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses one procedure option. EXEC or EXECUTE is left unconsumed here and handed to
	/// ParseExecuteAsClause, which parses the whole EXECUTE AS clause. ENCRYPTION, RECOMPILE,
	/// SCHEMABINDING and NATIVE_COMPILATION are single keywords.
	/// </summary>
	private bool ParseProcedureOption(out ProcedureOptionNode option)
	{
		option = new ProcedureOptionNode(base.LookAheadToken.TextRange);
		TokenId id = this.GetLookAheadTokenKind();
		bool flag;
		if (id == TokenId.Exec || id == TokenId.Execute)
		{
			flag = true;
		}
		else
		{
			flag = false;
		}
		if (flag)
		{
			if (!this.ParseExecuteAsClause(out ExecuteAsClause executeAs))
			{
				return false;
			}
			option.Options = executeAs;
			option.SetProcedureOption(ProcedureOptionType.ExecuteAs);
		}
		else
		{
			switch (this.GetLookAheadTokenKind())
			{
				case TokenId.Encryption:
					{
						this.Advance();
						option.SetProcedureOption(ProcedureOptionType.Encryption);
					}
					break;
				case TokenId.Recompile:
					{
						this.Advance();
						option.SetProcedureOption(ProcedureOptionType.Recompile);
					}
					break;
				case TokenId.Schemabinding:
					{
						this.Advance();
						option.SetProcedureOption(ProcedureOptionType.SchemaBinding);
					}
					break;
				case TokenId.Native_Compilation:
					{
						this.Advance();
						option.SetProcedureOption(ProcedureOptionType.NativeCompilation);
					}
					break;
				default:
					{
						return false;
					}
			}
		}
		option.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the leading keyword, then requires one or more comma-separated procedure options, for
	/// example ENCRYPTION, RECOMPILE yields two items.
	/// </summary>
	private bool ParseProcedureOptions(out OptionListNode2 options)
	{
		options = new OptionListNode2(base.LookAheadToken.TextRange);
		this.Advance();
		if (!this.ParseProcedureOption(out ProcedureOptionNode option))
		{
			return false;
		}
		options.Items.Add(option);
		while (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			this.Advance();
			if (!this.ParseProcedureOption(out ProcedureOptionNode nextOption))
			{
				return false;
			}
			options.Items.Add(nextOption);
		}
		options.EndOffset = base.Token.EndOffset;
		return true;
	}

	private bool ParseParameterDefinition(out OptionFlagsNode parameter)
	{
		TokenId id;
		bool flag;
		parameter = new OptionFlagsNode(base.LookAheadToken.TextRange);
		if (!this.ParseTextKeyword(out SimpleName name))
		{
			return false;
		}
		parameter.Target = name;
		if (this.GetLookAheadTokenKind() == TokenId.As)
		{
			this.Advance();
		}
		if (!this.ParseDataType(out DataTypeSpecifier dataType))
		{
			return false;
		}
		parameter.Source = dataType;
		if (this.GetLookAheadTokenKind() == TokenId.Varying)
		{
			this.Advance();
			parameter.SetIsOriginal(true);
		}
		id = this.GetLookAheadTokenKind();
		if (id == TokenId.Not || id == TokenId.Null)
		{
			flag = true;
		}
		else
		{
			flag = false;
		}
		if (flag)
		{
			switch (this.GetLookAheadTokenKind())
			{
				// NOT must be followed by NULL or the parameter fails. NOT NULL and a bare NULL
				// store opposite nullable values, and with neither the nullable value is never
				// set.
				case TokenId.Not:
					{
						this.Advance();
						if (!this.TryConsumeToken(TokenId.Null))
						{
							return false;
						}
						parameter.SetIsNullable(new bool?(true));
					}
					break;
				case TokenId.Null:
					{
						this.Advance();
						parameter.SetIsNullable(new bool?(false));
					}
					break;
				default:
					{
						return false;
					}
			}
		}
		if (this.GetLookAheadTokenKind() == TokenId.Equality)
		{
			this.Advance();
			// The default goes through ParseConstantExpression rather than ParseOrExpression, so
			// it is parsed by a narrower rule than the other values in this file.
			if (!this.ParseOrExpression(out SqlExpression defaultValue))
			{
				return false;
			}
			parameter.Value = defaultValue;
		}
		id = this.GetLookAheadTokenKind();
		if (id == TokenId.Out || id == TokenId.Output)
		{
			flag = true;
		}
		else
		{
			flag = false;
		}
		if (flag)
		{
			id = this.GetLookAheadTokenKind();
			switch (id)
			{
				// OUT and OUTPUT set the same flag, so the node does not record which spelling was
				// used.
				case TokenId.Out:
					{
						this.Advance();
						parameter.SetIsIgnored(true);
					}
					break;
				case TokenId.Output:
					{
						this.Advance();
						parameter.SetIsIgnored(true);
					}
					break;
				default:
					{
						return false;
					}
			}
		}
		if (this.GetLookAheadTokenKind() == TokenId.Readonly)
		{
			this.Advance();
			parameter.SetIsClustered(true);
		}
		parameter.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses name AS SQL type or name AS XQUERY 'string' type. AS is required, the string after
	/// XQUERY goes into Condition, and a data type must follow either form.
	/// </summary>
	private bool ParseXmlIndexTarget(out UpdateAssignment target)
	{
		target = new UpdateAssignment(base.LookAheadToken.TextRange);
		if (!this.ParseIdentifier2(out SimpleName name))
		{
			return false;
		}
		target.Target = name;
		if (!this.TryConsumeToken(TokenId.As))
		{
			return false;
		}
		switch (this.GetLookAheadTokenKind())
		{
			case TokenId.Sql:
				{
					this.Advance();
				}
				break;
			case TokenId.Xquery:
				{
					this.Advance();
					if (!this.ParseStringLiteral(out QuotedStringLiteral condition))
					{
						return false;
					}
					target.Condition = condition;
				}
				break;
			default:
				{
					return false;
				}
		}
		if (!this.ParseDataType(out DataTypeSpecifier dataType))
		{
			return false;
		}
		target.Value = dataType;
		target.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses one query-statistics threshold as KEYWORD = number. Each keyword fills its own
	/// operand slot, so a node holds one threshold and the other operands stay unset.
	/// </summary>
	private bool ParseQueryStatsOption(out FourChildNode option)
	{
		option = new FourChildNode(base.LookAheadToken.TextRange);
		switch (this.GetLookAheadTokenKind())
		{
			case TokenId.Stale_Capture_Policy_Threshold:
				{
					this.Advance();
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseKeyword(out NumericLiteral threshold))
					{
						return false;
					}
					option.SecondOperand = threshold;
					// The stale-capture threshold also requires a time unit token from
					// TimeUnitTokens after the number; the unit is consumed but not stored, and a
					// missing unit fails the option.
					if (TimeUnitTokens[(int)base.LookAheadToken.Id] != 0)
					{
						this.Advance();
					}
					else
					{
						return false;
					}
				}
				break;
			case TokenId.Execution_Count:
				{
					this.Advance();
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseKeyword(out NumericLiteral executionCount))
					{
						return false;
					}
					option.FirstOperand = executionCount;
				}
				break;
			case TokenId.Total_Compile_Cpu_Time_Ms:
				{
					this.Advance();
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseKeyword(out NumericLiteral compileCpuTime))
					{
						return false;
					}
					option.ThirdOperand = compileCpuTime;
				}
				break;
			case TokenId.Total_Execution_Cpu_Time_Ms:
				{
					this.Advance();
					if (!this.TryConsumeToken(TokenId.Equality))
					{
						return false;
					}
					if (!this.ParseKeyword(out NumericLiteral executionCpuTime))
					{
						return false;
					}
					option.FourthOperand = executionCpuTime;
				}
				break;
			default:
				{
					return false;
				}
		}
		option.EndOffset = base.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses a query expression: either a SELECT specification or a parenthesised query
	/// expression, followed by any number of set operators. Parentheses recurse, so ((SELECT ...))
	/// nests two QueryExpression2 nodes through Inner4.
	/// </summary>
	private bool ParseQueryExpression(out QueryExpression2 expression)
	{
		expression = new QueryExpression2(base.LookAheadToken.TextRange);
		switch (this.GetLookAheadTokenKind())
		{
			case TokenId.OpenParen:
				{
					this.Advance();
					if (!this.ParseQueryExpression(out QueryExpression2 inner))
					{
						return false;
					}
					expression.Inner4 = inner;
					if (!this.TryConsumeToken(TokenId.CloseParen))
					{
						return false;
					}
					// Only the parenthesised form accepts a trailing '.' with query options,
					// stored in OrderBy; a bare SELECT leaves OrderBy unset.
					if (this.GetLookAheadTokenKind() == TokenId.Dot)
					{
						this.Advance();
						if (!this.ParseQueryOptions(out QueryOptionsNode orderBy))
						{
							return false;
						}
						expression.OrderBy = orderBy;
					}
				}
				break;
			case TokenId.Select:
				{
					if (!this.SelectSpecification(out QuerySpecification query))
					{
						return false;
					}
					expression.Query = query;
				}
				break;
			default:
				{
					return false;
				}
		}
		// The loop ends only when the lookahead leaves SetOperatorTokens, so each ParseSetOperator
		// call must consume its operator. For example SELECT a UNION SELECT b appends one clause,
		// and each further operator appends another in order.
		while (SetOperatorTokens[(int)base.LookAheadToken.Id] != 0)
		{
			if (!this.ParseSetOperator(out JoinClause2 setOperator))
			{
				return false;
			}
			expression.Clauses.Add(setOperator);
		}
		expression.EndOffset = base.Token.EndOffset;
		return true;
	}
}
