/*
 * Parses the argument lists and WITH option lists that follow maintenance-command keywords, each
 * method building one syntax node that starts at the keyword token's range and whose end is
 * widened to the last token consumed. Every method expects the lookahead to be the command keyword
 * and takes it with Advance. It then uses GetLookAheadTokenKind to choose optional branches and
 * TryConsumeToken for required punctuation, and hands arguments to ParseOrExpression,
 * ParseColumnReference, ParseObjectNameToken or ParseStringOperand. Option lists read WITH, one
 * option, then more options while a comma follows. On false, these methods do not rewind: consumed
 * tokens stay consumed and the out node stays partly filled.
 */
using Parser.TSQL.Base;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
	/// <summary>
	/// Accepts the keyword, then an optional single parenthesized expression kept in Value, then an
	/// optional WITH followed by exactly one identifier, which is consumed but not stored. For
	/// example keyword (1) WITH x ends the node at x, while keyword WITH x, y stops after x and
	/// leaves the comma for the caller.
	/// </summary>
	private bool ParseCheckTableOptions(out ValueNode a)
	{
		// The node starts at the keyword token's range; EndOffset is widened at the end, once
		// every optional part has been read.
		a = new ValueNode(base.LookAheadToken.TextRange);
		base.Advance();
		if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
		{
			base.Advance();
			SqlExpression expression;
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.Value = expression;
			// Once an opening parenthesis was taken the closing one is required; without it the
			// method fails after the expression has already been consumed.
			if (!this.TryConsumeToken(TokenId.CloseParen))
			{
				return false;
			}
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			if (!this.TryConsumeToken(TokenId.Identifier))
			{
				return false;
			}
		}
		// Token is the last consumed token here, so the node covers the keyword through whichever
		// optional part came last.
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Same prefix as ParseCheckTableOptions, with the expression stored in Target. After WITH,
	/// exactly one of All_Constraints or All_Errormsgs is required, optionally followed by a comma
	/// and one identifier; any other word after WITH fails the clause.
	/// </summary>
	private bool ParseCheckCatalogOptions(out CheckConstraintsStatement a)
	{
		a = new CheckConstraintsStatement(base.LookAheadToken.TextRange);
		base.Advance();
		if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
		{
			base.Advance();
			SqlExpression expression;
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.Target = expression;
			if (!this.TryConsumeToken(TokenId.CloseParen))
			{
				return false;
			}
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			// Both accepted keywords take the same Advance, so which one appeared is not recorded
			// in the node.
			TokenId tokenId = this.GetLookAheadTokenKind();
			if (tokenId != TokenId.All_Constraints)
			{
				if (tokenId != TokenId.All_Errormsgs)
				{
					return false;
				}
				base.Advance();
			}
			else
			{
				base.Advance();
			}
			// At most one extra identifier is allowed after the comma; a further comma is left for
			// the caller.
			if (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				if (!this.TryConsumeToken(TokenId.Identifier))
				{
					return false;
				}
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses the keyword, an optional (expression[, mode]) and an optional WITH list. The
	/// expression goes into Single. The mode after the comma must be Noindex or one of the three
	/// repair tokens, and it is consumed without being stored. Each WITH option becomes a
	/// ParenthesizedNode4 in Items, in source order.
	/// </summary>
	private bool ParseCheckTableWithOptions(out ChildAndListNode a)
	{
		a = new ChildAndListNode(base.LookAheadToken.TextRange);
		base.Advance();
		if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
		{
			base.Advance();
			SqlExpression expression;
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.Single = expression;
			if (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				// The four accepted modes only advance. For example (t, Repair_Fast) keeps t in
				// Single and drops the mode word from the tree; (t, 5) fails here.
				TokenId tokenId = this.GetLookAheadTokenKind();
				if (tokenId != TokenId.Noindex)
				{
					if (tokenId == TokenId.Repair_Allow_Data_Loss)
					{
						base.Advance();
					}
					else if (tokenId == TokenId.Repair_Fast)
					{
						base.Advance();
					}
					else
					{
						if (tokenId != TokenId.Repair_Rebuild)
						{
							return false;
						}
						base.Advance();
					}
				}
				else
				{
					base.Advance();
				}
			}
			if (!this.TryConsumeToken(TokenId.CloseParen))
			{
				return false;
			}
		}
		// WITH must be followed by at least one option, so keyword WITH with nothing valid after
		// it fails inside ParseCheckTableOption.
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			ParenthesizedNode4 option;
			if (!this.ParseCheckTableOption(out option))
			{
				return false;
			}
			a.Items.Add(option);
			// The loop runs only while a comma is next. A comma followed by a token that is not an
			// option fails the whole clause rather than ending the list.
			while (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				if (!this.ParseCheckTableOption(out option))
				{
					return false;
				}
				a.Items.Add(option);
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts one option keyword from a fixed set. Only Maxdop carries a value, read as =
	/// expression and kept in Inner; the flag options leave Inner unset. Any other token returns
	/// false without advancing.
	/// </summary>
	private bool ParseCheckTableOption(out ParenthesizedNode4 a)
	{
		a = new ParenthesizedNode4(base.LookAheadToken.TextRange);
		switch (this.GetLookAheadTokenKind())
		{
		case TokenId.All_Errormsgs:
			base.Advance();
			break;
		case TokenId.Extended_Logical_Checks:
			base.Advance();
			break;
		case TokenId.No_Infomsgs:
			base.Advance();
			break;
		case TokenId.Tablock:
			base.Advance();
			break;
		case TokenId.Estimateonly:
			base.Advance();
			break;
		case TokenId.Physical_Only:
			base.Advance();
			break;
		case TokenId.Data_Purity:
			base.Advance();
			break;
		case TokenId.Maxdop:
		{
			base.Advance();
			// Maxdop needs the equals sign: Maxdop 4 without it fails after Maxdop was already
			// consumed.
			if (!this.TryConsumeToken(TokenId.Equality))
			{
				return false;
			}
			SqlExpression expression;
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.Inner = expression;
			break;
		}
		default:
			return false;
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Like ParseCheckTableWithOptions, but the second argument after the comma must be an integer
	/// literal rather than a mode keyword, and options come from ParseCheckDbOption, which has no
	/// Extended_Logical_Checks or Data_Purity case. The first expression goes into Head; the
	/// integer is not stored.
	/// </summary>
	private bool ParseCheckDbOptions(out ListedNode a)
	{
		a = new ListedNode(base.LookAheadToken.TextRange);
		base.Advance();
		if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
		{
			base.Advance();
			SqlExpression expression;
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.Head = expression;
			if (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				// Only a literal integer passes here, so (db, @n) or (db, 1+1) fails.
				if (!this.TryConsumeToken(TokenId.IntegerLiteral))
				{
					return false;
				}
			}
			if (!this.TryConsumeToken(TokenId.CloseParen))
			{
				return false;
			}
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			OptionNode option;
			if (!this.ParseCheckDbOption(out option))
			{
				return false;
			}
			// Options are appended in source order; duplicates are not checked, so WITH Tablock,
			// Tablock yields two items.
			a.Items.Add(option);
			while (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				if (!this.ParseCheckDbOption(out option))
				{
					return false;
				}
				a.Items.Add(option);
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Option set for ParseCheckDbOptions: five flags plus Maxdop = expression, whose value is
	/// stored in Option. Anything else fails without advancing.
	/// </summary>
	private bool ParseCheckDbOption(out OptionNode a)
	{
		a = new OptionNode(base.LookAheadToken.TextRange);
		switch (this.GetLookAheadTokenKind())
		{
		case TokenId.All_Errormsgs:
			base.Advance();
			break;
		case TokenId.No_Infomsgs:
			base.Advance();
			break;
		case TokenId.Tablock:
			base.Advance();
			break;
		case TokenId.Estimateonly:
			base.Advance();
			break;
		case TokenId.Physical_Only:
			base.Advance();
			break;
		case TokenId.Maxdop:
		{
			base.Advance();
			if (!this.TryConsumeToken(TokenId.Equality))
			{
				return false;
			}
			SqlExpression expression;
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.Option = expression;
			break;
		}
		default:
			return false;
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Requires keyword ( expression, with that expression kept in Lower. An optional comma must
	/// then be followed by Noreseed or Reseed, and only Reseed may carry a further comma and
	/// expression, stored in Upper. The closing parenthesis is mandatory, then an optional WITH and
	/// one identifier.
	/// </summary>
	private bool ParseIdentityReseed(out RangeNode3 a)
	{
		a = new RangeNode3(base.LookAheadToken.TextRange);
		base.Advance();
		if (!this.TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		SqlExpression expression;
		if (!this.ParseOrExpression(out expression))
		{
			return false;
		}
		a.Lower = expression;
		if (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			base.Advance();
			// Example: (t, Reseed, 10) sets Lower to t and Upper to 10; (t, Reseed) leaves Upper
			// unset; (t, Noreseed, 10) fails at the closing-parenthesis check because the Noreseed
			// path reads no second comma.
			TokenId tokenId = this.GetLookAheadTokenKind();
			if (tokenId != TokenId.Noreseed)
			{
				if (tokenId != TokenId.Reseed)
				{
					return false;
				}
				base.Advance();
				if (this.GetLookAheadTokenKind() == TokenId.Comma)
				{
					base.Advance();
					if (!this.ParseOrExpression(out expression))
					{
						return false;
					}
					a.Upper = expression;
				}
			}
			else
			{
				base.Advance();
			}
		}
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			if (!this.TryConsumeToken(TokenId.Identifier))
			{
				return false;
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Same shape as ParseCheckTableWithOptions, except the first argument is parsed as a column
	/// reference and stored in Table, and the WITH options are ContentNode items gathered in
	/// Columns.
	/// </summary>
	private bool ParseCheckIndexOptions(out ColumnListClause a)
	{
		a = new ColumnListClause(base.LookAheadToken.TextRange);
		base.Advance();
		if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
		{
			base.Advance();
			FullyQualifiedNameNode column;
			if (!this.ParseColumnReference(out column))
			{
				return false;
			}
			a.Table = column;
			if (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				// The mode word after the comma is checked against the same four tokens but is not
				// kept in the node.
				TokenId tokenId = this.GetLookAheadTokenKind();
				if (tokenId != TokenId.Noindex)
				{
					if (tokenId == TokenId.Repair_Allow_Data_Loss)
					{
						base.Advance();
					}
					else if (tokenId == TokenId.Repair_Fast)
					{
						base.Advance();
					}
					else
					{
						if (tokenId != TokenId.Repair_Rebuild)
						{
							return false;
						}
						base.Advance();
					}
				}
				else
				{
					base.Advance();
				}
			}
			if (!this.TryConsumeToken(TokenId.CloseParen))
			{
				return false;
			}
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			ContentNode item;
			if (!this.ParseCheckIndexOption(out item))
			{
				return false;
			}
			a.Columns.Add(item);
			while (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				if (!this.ParseCheckIndexOption(out item))
				{
					return false;
				}
				a.Columns.Add(item);
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Same option set as ParseCheckTableOption; the Maxdop value is stored in Content and the
	/// flags leave it unset.
	/// </summary>
	private bool ParseCheckIndexOption(out ContentNode a)
	{
		a = new ContentNode(base.LookAheadToken.TextRange);
		switch (this.GetLookAheadTokenKind())
		{
		case TokenId.All_Errormsgs:
			base.Advance();
			break;
		case TokenId.Extended_Logical_Checks:
			base.Advance();
			break;
		case TokenId.No_Infomsgs:
			base.Advance();
			break;
		case TokenId.Tablock:
			base.Advance();
			break;
		case TokenId.Estimateonly:
			base.Advance();
			break;
		case TokenId.Physical_Only:
			base.Advance();
			break;
		case TokenId.Data_Purity:
			base.Advance();
			break;
		case TokenId.Maxdop:
		{
			base.Advance();
			if (!this.TryConsumeToken(TokenId.Equality))
			{
				return false;
			}
			SqlExpression expression;
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.Content = expression;
			break;
		}
		default:
			return false;
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Requires two comma-separated expressions inside mandatory parentheses, stored in First and
	/// Second, and allows a third in Third. For example (a, b, c) fills all three, while (a) fails
	/// at the required comma.
	/// </summary>
	private bool ParseDbccRangeClause(out TriplePartNode a)
	{
		a = new TriplePartNode(base.LookAheadToken.TextRange);
		base.Advance();
		if (!this.TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		SqlExpression expression;
		if (!this.ParseOrExpression(out expression))
		{
			return false;
		}
		a.First = expression;
		if (!this.TryConsumeToken(TokenId.Comma))
		{
			return false;
		}
		if (!this.ParseOrExpression(out expression))
		{
			return false;
		}
		a.Second = expression;
		// A fourth argument is not accepted: in (a, b, c, d) the closing parenthesis is expected
		// where the last comma stands, so the clause fails.
		if (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			base.Advance();
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.Third = expression;
		}
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			if (!this.TryConsumeToken(TokenId.Identifier))
			{
				return false;
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Takes exactly two object names, not expressions, in mandatory parentheses as Start and End,
	/// then an optional WITH list of ParseStatisticsOption items collected in Ranges.
	/// </summary>
	private bool ParseStatisticsRangeClause(out RangeClause a)
	{
		a = new RangeClause(base.LookAheadToken.TextRange);
		base.Advance();
		if (!this.TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		SimpleName name;
		if (!this.ParseObjectNameToken(out name))
		{
			return false;
		}
		// The same local is reused for the second name, so Start must be assigned before the next
		// ParseObjectNameToken call overwrites it.
		a.Start = name;
		if (!this.TryConsumeToken(TokenId.Comma))
		{
			return false;
		}
		if (!this.ParseObjectNameToken(out name))
		{
			return false;
		}
		a.End = name;
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			PlaceholderNode4 item;
			if (!this.ParseStatisticsOption(out item))
			{
				return false;
			}
			a.Ranges.Add(item);
			while (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				if (!this.ParseStatisticsOption(out item))
				{
					return false;
				}
				a.Ranges.Add(item);
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts one of five flag keywords and records only its span; no value is read, and any other
	/// token fails without advancing.
	/// </summary>
	private bool ParseStatisticsOption(out PlaceholderNode4 a)
	{
		a = new PlaceholderNode4(base.LookAheadToken.TextRange);
		switch (this.GetLookAheadTokenKind())
		{
		case TokenId.No_Statistics:
			base.Advance();
			break;
		case TokenId.No_Querystore:
			base.Advance();
			break;
		case TokenId.Verify_Clonedb:
			base.Advance();
			break;
		case TokenId.Servicebroker:
			base.Advance();
			break;
		case TokenId.Backup_Clonedb:
			base.Advance();
			break;
		default:
			return false;
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads one to three expressions inside mandatory parentheses into FirstChild, SecondChild and
	/// ThirdChild. Each later one is filled only when its comma appears, so a third value can never
	/// be given without a second.
	/// </summary>
	private bool ParseDbccShrinkClause(out ThreeChildNode a)
	{
		a = new ThreeChildNode(base.LookAheadToken.TextRange);
		base.Advance();
		if (!this.TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		SqlExpression expression;
		if (!this.ParseOrExpression(out expression))
		{
			return false;
		}
		a.FirstChild = expression;
		if (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			base.Advance();
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.SecondChild = expression;
			if (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				if (!this.ParseOrExpression(out expression))
				{
					return false;
				}
				a.ThirdChild = expression;
			}
		}
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		// As in most clauses here, WITH admits a single identifier, which is consumed but not
		// stored.
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			if (!this.TryConsumeToken(TokenId.Identifier))
			{
				return false;
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Handles a keyword with no argument list: only an optional WITH and one identifier may
	/// follow, so an opening parenthesis after the keyword is left for the caller.
	/// </summary>
	private bool ParseDbccWithClause(out PlaceholderNode8 a)
	{
		a = new PlaceholderNode8(base.LookAheadToken.TextRange);
		base.Advance();
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			if (!this.TryConsumeToken(TokenId.Identifier))
			{
				return false;
			}
		}
		// Without WITH the node spans just the keyword token.
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// An optional single parenthesized expression kept in Inner, then an optional WITH identifier;
	/// the accepted input is the same as in ParseCheckTableOptions, but the node type is
	/// WrapperNode2.
	/// </summary>
	private bool ParseDbccPageClause(out WrapperNode2 a)
	{
		a = new WrapperNode2(base.LookAheadToken.TextRange);
		base.Advance();
		if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
		{
			base.Advance();
			SqlExpression expression;
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.Inner = expression;
			if (!this.TryConsumeToken(TokenId.CloseParen))
			{
				return false;
			}
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			if (!this.TryConsumeToken(TokenId.Identifier))
			{
				return false;
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts the same input as ParseDbccWithClause and differs only in building an EmptyNode5.
	/// </summary>
	private bool ParseDbccFreeClause(out EmptyNode5 a)
	{
		a = new EmptyNode5(base.LookAheadToken.TextRange);
		base.Advance();
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			if (!this.TryConsumeToken(TokenId.Identifier))
			{
				return false;
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// The first argument must be a string literal equal to a fixed resolved string, ignoring case.
	/// An optional object name after a comma is stored in Head. An optional WITH list of
	/// ParseDbccFilterOption results is collected as Marker items.
	/// </summary>
	private bool ParseDbccFilterClause(out CommonTableBlock a)
	{
		a = new CommonTableBlock(base.LookAheadToken.TextRange);
		QuotedStringLiteral literal = null;
		base.Advance();
		if (!this.TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		if (!this.ParseStringOperand(out literal))
		{
			return false;
		}
		// The literal is upper-cased with the invariant culture and then compared ordinally, so
		// any letter case in the source matches. A mismatch fails the clause, and the literal
		// itself is never stored in the node.
		if (literal.LiteralValue().ToUpperInvariant() != StringResolver.GetString(-322510090))
		{
			return false;
		}
		if (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			base.Advance();
			SimpleName name;
			if (!this.ParseObjectNameToken(out name))
			{
				return false;
			}
			// Only one name is allowed; a second comma makes the closing-parenthesis check fail.
			a.Head = name;
		}
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			Marker item;
			if (!this.ParseDbccFilterOption(out item))
			{
				return false;
			}
			a.Items.Add(item);
			while (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				if (!this.ParseDbccFilterOption(out item))
				{
					return false;
				}
				a.Items.Add(item);
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts Mark_In_Use_For_Removal or No_Infomsgs as a flag with no value; any other token
	/// fails without advancing.
	/// </summary>
	private bool ParseDbccFilterOption(out Marker a)
	{
		a = new Marker(base.LookAheadToken.TextRange);
		TokenId tokenId = this.GetLookAheadTokenKind();
		if (tokenId != TokenId.Mark_In_Use_For_Removal)
		{
			if (tokenId != TokenId.No_Infomsgs)
			{
				return false;
			}
			base.Advance();
		}
		else
		{
			base.Advance();
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Exactly one expression inside mandatory parentheses, stored in Clause. A comma after it
	/// fails at the closing-parenthesis check.
	/// </summary>
	private bool ParseDbccOneArgClause(out ListWrapperNode a)
	{
		a = new ListWrapperNode(base.LookAheadToken.TextRange);
		base.Advance();
		if (!this.TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		SqlExpression expression;
		if (!this.ParseOrExpression(out expression))
		{
			return false;
		}
		a.Clause = expression;
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			if (!this.TryConsumeToken(TokenId.Identifier))
			{
				return false;
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// One required and one optional expression in parentheses, kept in First and Second, then the
	/// optional WITH identifier.
	/// </summary>
	private bool ParseDbccTwoArgClause(out PairNode9 a)
	{
		a = new PairNode9(base.LookAheadToken.TextRange);
		base.Advance();
		if (!this.TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		SqlExpression expression;
		if (!this.ParseOrExpression(out expression))
		{
			return false;
		}
		a.First = expression;
		if (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			base.Advance();
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.Second = expression;
		}
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			if (!this.TryConsumeToken(TokenId.Identifier))
			{
				return false;
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Two required expressions, then up to two optional ones, filled in order from FirstPart to
	/// FourthPart. So (a) fails, while (a, b), (a, b, c) and (a, b, c, d) pass.
	/// </summary>
	private bool ParseDbccFourArgClause(out FourPartNode2 a)
	{
		a = new FourPartNode2(base.LookAheadToken.TextRange);
		base.Advance();
		if (!this.TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		SqlExpression expression;
		if (!this.ParseOrExpression(out expression))
		{
			return false;
		}
		a.FirstPart = expression;
		if (!this.TryConsumeToken(TokenId.Comma))
		{
			return false;
		}
		if (!this.ParseOrExpression(out expression))
		{
			return false;
		}
		a.SecondPart = expression;
		if (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			base.Advance();
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.ThirdPart = expression;
			if (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				if (!this.ParseOrExpression(out expression))
				{
					return false;
				}
				a.FourthPart = expression;
			}
		}
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			if (!this.TryConsumeToken(TokenId.Identifier))
			{
				return false;
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Everything after the keyword is optional, but WITH and the comma are looked for only inside
	/// the branch that read a parenthesized expression, so without parentheses the node ends at the
	/// keyword. After the closing parenthesis, WITH must be followed by a local variable, and then
	/// a comma and one identifier may follow.
	/// </summary>
	private bool ParseDbccRepairClause(out ChildWrapperNode2 a)
	{
		a = new ChildWrapperNode2(base.LookAheadToken.TextRange);
		base.Advance();
		if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
		{
			base.Advance();
			SqlExpression expression;
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.Target = expression;
			if (!this.TryConsumeToken(TokenId.CloseParen))
			{
				return false;
			}
			// Example: keyword (x) WITH @v, y is consumed through y; keyword WITH y stops after
			// the keyword and leaves WITH for the caller.
			if (this.GetLookAheadTokenKind() == TokenId.With)
			{
				base.Advance();
				if (!this.TryConsumeToken(TokenId.LocalVar))
				{
					return false;
				}
			}
			if (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				if (!this.TryConsumeToken(TokenId.Identifier))
				{
					return false;
				}
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// One required and one optional expression, kept in Left and Right, then the optional WITH
	/// identifier; the input it accepts matches ParseDbccTwoArgClause.
	/// </summary>
	private bool ParseDbccFileClause(out ConditionPairNode a)
	{
		a = new ConditionPairNode(base.LookAheadToken.TextRange);
		base.Advance();
		if (!this.TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		SqlExpression expression;
		if (!this.ParseOrExpression(out expression))
		{
			return false;
		}
		a.Left = expression;
		if (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			base.Advance();
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.Right = expression;
		}
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			if (!this.TryConsumeToken(TokenId.Identifier))
			{
				return false;
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Same accepted input as ParseDbccWithClause and ParseDbccFreeClause, building an EmptyNode7.
	/// </summary>
	private bool ParseDbccWithNoArgs(out EmptyNode7 a)
	{
		a = new EmptyNode7(base.LookAheadToken.TextRange);
		base.Advance();
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			if (!this.TryConsumeToken(TokenId.Identifier))
			{
				return false;
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// An optional (expression[, object name]) stored in Head and Tail, then an optional WITH list
	/// of show options gathered in Items.
	/// </summary>
	private bool ParseDbccShowClause(out ArgumentListNode a)
	{
		a = new ArgumentListNode(base.LookAheadToken.TextRange);
		base.Advance();
		if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
		{
			base.Advance();
			SqlExpression expression;
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.Head = expression;
			if (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				SimpleName name;
				if (!this.ParseObjectNameToken(out name))
				{
					return false;
				}
				// Tail is set only when the comma is present; without it only Head is filled.
				a.Tail = name;
			}
			if (!this.TryConsumeToken(TokenId.CloseParen))
			{
				return false;
			}
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			EmptyNode3 item;
			if (!this.ParseDbccShowOption(out item))
			{
				return false;
			}
			a.Items.Add(item);
			while (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				if (!this.ParseDbccShowOption(out item))
				{
					return false;
				}
				a.Items.Add(item);
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Five flag options, none carrying a value; any other token fails without advancing.
	/// </summary>
	private bool ParseDbccShowOption(out EmptyNode3 a)
	{
		a = new EmptyNode3(base.LookAheadToken.TextRange);
		switch (this.GetLookAheadTokenKind())
		{
		case TokenId.All_Indexes:
			base.Advance();
			break;
		case TokenId.Tableresults:
			base.Advance();
			break;
		case TokenId.Fast:
			base.Advance();
			break;
		case TokenId.All_Levels:
			base.Advance();
			break;
		case TokenId.No_Infomsgs:
			base.Advance();
			break;
		default:
			return false;
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Takes two object names in mandatory parentheses as First and Second. After WITH, a leading
	/// No_Infomsgs is consumed if present but is not added to Items, and at least one option from
	/// ParseDbccStatsOption must still follow.
	/// </summary>
	private bool ParseDbccStatsClause(out OperandPairNode2 a)
	{
		a = new OperandPairNode2(base.LookAheadToken.TextRange);
		base.Advance();
		if (!this.TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		SimpleName name;
		if (!this.ParseObjectNameToken(out name))
		{
			return false;
		}
		a.First = name;
		if (!this.TryConsumeToken(TokenId.Comma))
		{
			return false;
		}
		if (!this.ParseObjectNameToken(out name))
		{
			return false;
		}
		a.Second = name;
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			// When No_Infomsgs is present, a stats option must follow it directly, with no comma
			// between them.
			if (this.GetLookAheadTokenKind() == TokenId.No_Infomsgs)
			{
				base.Advance();
			}
			PlaceholderNode10 item;
			if (!this.ParseDbccStatsOption(out item))
			{
				return false;
			}
			a.Items.Add(item);
			while (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				if (!this.ParseDbccStatsOption(out item))
				{
					return false;
				}
				a.Items.Add(item);
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Four flag options; any other token fails without advancing.
	/// </summary>
	private bool ParseDbccStatsOption(out PlaceholderNode10 a)
	{
		a = new PlaceholderNode10(base.LookAheadToken.TextRange);
		switch (this.GetLookAheadTokenKind())
		{
		case TokenId.Stat_Header:
			base.Advance();
			break;
		case TokenId.Density_Vector:
			base.Advance();
			break;
		case TokenId.Histogram:
			base.Advance();
			break;
		case TokenId.Stats_Stream:
			base.Advance();
			break;
		default:
			return false;
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads (start[, end][, option]), where start and end are expressions and option is any token
	/// with a nonzero entry in ShrinkOptionTokens, then optional WITH options from
	/// ParseDbccSeedOption collected in Items.
	/// </summary>
	private bool ParseDbccSeedClause(out PairedListNode a)
	{
		a = new PairedListNode(base.LookAheadToken.TextRange);
		base.Advance();
		if (!this.TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		SqlExpression expression;
		if (!this.ParseOrExpression(out expression))
		{
			return false;
		}
		a.Start = expression;
		if (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			base.Advance();
			if (!this.ParseOrExpression(out expression))
			{
				return false;
			}
			a.End = expression;
		}
		// The first comma after start always leads to an expression for End, so the option token
		// can only appear as the third argument, as in (a, b, opt).
		if (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			base.Advance();
			// The table is indexed by the raw token id; a zero entry rejects the token, and an
			// accepted token is skipped without being stored.
			if (ShrinkOptionTokens[(int)base.LookAheadToken.Id] == 0)
			{
				return false;
			}
			base.Advance();
		}
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			EmptyNode6 item;
			if (!this.ParseDbccSeedOption(out item))
			{
				return false;
			}
			a.Items.Add(item);
			while (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				if (!this.ParseDbccSeedOption(out item))
				{
					return false;
				}
				a.Items.Add(item);
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads (left[, second][, option]) with left in Left. The second argument is either the
	/// Emptyfile keyword, consumed and not stored, or an expression stored in Right. A third
	/// argument must be a token admitted by ShrinkOptionTokens, and WITH options go to Children via
	/// ParseDbccMoveOption.
	/// </summary>
	private bool ParseDbccMoveClause(out BinaryExpressionNode a)
	{
		a = new BinaryExpressionNode(base.LookAheadToken.TextRange);
		base.Advance();
		if (!this.TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		SqlExpression expression;
		if (!this.ParseOrExpression(out expression))
		{
			return false;
		}
		a.Left = expression;
		if (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			base.Advance();
			if (this.GetLookAheadTokenKind() == TokenId.Emptyfile)
			{
				base.Advance();
			}
			else
			{
				// Before the second argument is parsed, the lookahead must look like the start of
				// an expression, either through a nonzero ExpressionStartTokens entry or through
				// one of the AheadIs checks; otherwise the clause fails without calling
				// ParseOrExpression.
				if (ExpressionStartTokens[(int)base.LookAheadToken.Id] == 0 && !this.AheadIsIdentifier() && !this.AheadIsTableFunctionCall() && !this.AheadIsExpressionStart() && !this.AheadIsStatementKeyword() && !this.AheadIsRankingFunctionCall())
				{
					return false;
				}
				if (!this.ParseOrExpression(out expression))
				{
					return false;
				}
				a.Right = expression;
			}
		}
		// Same trailing option slot as ParseDbccSeedClause; it can only follow a second argument,
		// because the first comma always leads to one.
		if (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			base.Advance();
			if (ShrinkOptionTokens[(int)base.LookAheadToken.Id] == 0)
			{
				return false;
			}
			base.Advance();
		}
		if (!this.TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			base.Advance();
			ConstraintNode3 item;
			if (!this.ParseDbccMoveOption(out item))
			{
				return false;
			}
			a.Children.Add(item);
			while (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				base.Advance();
				if (!this.ParseDbccMoveOption(out item))
				{
					return false;
				}
				a.Children.Add(item);
			}
		}
		a.EndOffset = this.Token.EndOffset;
		return true;
	}
}
