internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
	/// <summary>
	/// Parses a command whose keyword is the current lookahead token. The node's range starts at
	/// that keyword, and EndOffset is later set from the last consumed token, so the node covers
	/// the whole command. The method returns false at the first unexpected token and leaves the
	/// node assigned but incomplete, so callers must check the result before using it.
	/// </summary>
	private bool ParseCheckAllocation(out SingleChildNode node)
	{
		// The node is assigned before any check, so the out parameter is set on every false return
		// below as well as on success.
		node = new SingleChildNode(LookAheadToken.TextRange);
		// Consumes the command keyword. The caller is expected to have matched it already, and
		// every method of this shape relies on that.
		Advance();
		// The parenthesized argument list is optional. Without it the method stops right after the
		// keyword and still succeeds, and the WITH clause below is never examined.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
		{
			Advance();
			SqlExpression expression;
			// The first argument may be any expression; its node becomes Operand.
			if (!ParseBooleanExpression(out expression))
			{
				return false;
			}
			node.Operand = expression;
			// At most one of the four keywords may follow the comma. Any other token after the
			// comma fails the whole parse.
			if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				switch (GetLookAheadTokenKind())
				{
				// Each branch only consumes its keyword and stores nothing, so which keyword
				// appeared can only be read from the source text inside the node's span.
				case Parser.TSQL.Base.TokenId.Noindex:
					Advance();
					break;
				case Parser.TSQL.Base.TokenId.Repair_Allow_Data_Loss:
					Advance();
					break;
				case Parser.TSQL.Base.TokenId.Repair_Fast:
					Advance();
					break;
				case Parser.TSQL.Base.TokenId.Repair_Rebuild:
					Advance();
					break;
				default:
					return false;
				}
			}
			// This token is required after the arguments. Anything else here, such as a second
			// comma, rejects the command.
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
			{
				return false;
			}
			// The WITH clause sits inside the argument branch, so it is only recognized when an
			// argument list was given.
			if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
			{
				Advance();
				// This exact token must come first after WITH. The three optional comma-led tokens
				// below are then accepted only in fixed order and at most once each. For example,
				// if the first comma is followed by the token meant for the second slot, the first
				// check fails, because each comma demands its own slot's token.
				if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)274))
				{
					return false;
				}
				if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
				{
					Advance();
					if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1183))
					{
						return false;
					}
				}
				if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
				{
					Advance();
					if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1614))
					{
						return false;
					}
				}
				if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
				{
					Advance();
					if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)846))
					{
						return false;
					}
				}
			}
		}
		// Token is the last consumed token, so EndOffset marks the end of whatever was actually
		// parsed, with or without the optional parts.
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Same shape as ParseCheckAllocation, with one optional argument stored in Value. Unlike that
	/// method, the WITH check runs whether or not the argument list was present.
	/// </summary>
	private bool ParseCheckCatalog(out ValueNode node)
	{
		node = new ValueNode(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
		{
			Advance();
			SqlExpression expression;
			if (!ParseBooleanExpression(out expression))
			{
				return false;
			}
			node.Value = expression;
			// The list holds exactly one expression. A comma here fails, because this required
			// token is expected instead.
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
			{
				return false;
			}
		}
		// After WITH exactly one required token must follow, and nothing more.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1183))
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Target holds the optional argument. After WITH, one of the two ALL_ keywords must come
	/// first; only after it may an optional comma and one more required token follow.
	/// </summary>
	private bool ParseCheckConstraints(out CheckConstraintsStatement node)
	{
		node = new CheckConstraintsStatement(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
		{
			Advance();
			SqlExpression expression;
			if (!ParseBooleanExpression(out expression))
			{
				return false;
			}
			node.Target = expression;
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
			{
				return false;
			}
		}
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			// A bare WITH followed by any other token fails, including the token that is accepted
			// after the comma.
			switch (GetLookAheadTokenKind())
			{
			case Parser.TSQL.Base.TokenId.All_Constraints:
				Advance();
				break;
			case Parser.TSQL.Base.TokenId.All_Errormsgs:
				Advance();
				break;
			default:
				return false;
			}
			if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1183))
				{
					return false;
				}
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Uses the same argument grammar as ParseCheckAllocation. Here, though, the WITH clause does
	/// not depend on the argument list, and it takes a comma-separated list of options that are
	/// appended to Items in source order.
	/// </summary>
	private bool ParseCheckDb(out ChildAndListNode node)
	{
		node = new ChildAndListNode(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
		{
			Advance();
			SqlExpression expression;
			if (!ParseBooleanExpression(out expression))
			{
				return false;
			}
			node.Single = expression;
			if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				switch (GetLookAheadTokenKind())
				{
				case Parser.TSQL.Base.TokenId.Noindex:
					Advance();
					break;
				case Parser.TSQL.Base.TokenId.Repair_Allow_Data_Loss:
					Advance();
					break;
				case Parser.TSQL.Base.TokenId.Repair_Fast:
					Advance();
					break;
				case Parser.TSQL.Base.TokenId.Repair_Rebuild:
					Advance();
					break;
				default:
					return false;
				}
			}
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
			{
				return false;
			}
		}
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			ParenthesizedNode4 option;
			// At least one option must follow WITH. WITH alone fails here because
			// ParseCheckDbOption rejects any token that is not an option keyword.
			if (!ParseCheckDbOption(out option))
			{
				return false;
			}
			node.Items.Add(option);
			// Each comma demands another option, so a trailing comma makes the next option parse
			// fail. Example: WITH NO_INFOMSGS, TABLOCK adds two nodes to Items.
			while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				ParenthesizedNode4 nextOption;
				if (!ParseCheckDbOption(out nextOption))
				{
					return false;
				}
				node.Items.Add(nextOption);
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses one option. It does not consume a command keyword first: the option keyword itself is
	/// the lookahead, and the node's range begins at it.
	/// </summary>
	private bool ParseCheckDbOption(out ParenthesizedNode4 node)
	{
		node = new ParenthesizedNode4(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case Parser.TSQL.Base.TokenId.All_Errormsgs:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Extended_Logical_Checks:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.No_Infomsgs:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Tablock:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Estimateonly:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Physical_Only:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Data_Purity:
			Advance();
			break;
		// MAXDOP is the only option that carries a value: a required token, then an expression
		// stored in Inner. Example: MAXDOP, that token and 4 give Inner the expression 4, and
		// EndOffset falls after the 4.
		case Parser.TSQL.Base.TokenId.Maxdop:
			Advance();
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39))
			{
				return false;
			}
			SqlExpression expression;
			if (!ParseBooleanExpression(out expression))
			{
				return false;
			}
			node.Inner = expression;
			break;
		// Any token outside the listed keywords returns false, which is how an empty option slot
		// after WITH or a comma is rejected.
		default:
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Follows the ParseCheckDb layout, stores the first argument in Head, and sends each option
	/// through ParseCheckFileGroupOption into Items.
	/// </summary>
	private bool ParseCheckFileGroup(out ListedNode node)
	{
		node = new ListedNode(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
		{
			Advance();
			SqlExpression expression;
			if (!ParseBooleanExpression(out expression))
			{
				return false;
			}
			node.Head = expression;
			// After the comma only one specific token is allowed, not the repair keywords accepted
			// by the other check commands.
			if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1195))
				{
					return false;
				}
			}
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
			{
				return false;
			}
		}
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			OptionNode option;
			if (!ParseCheckFileGroupOption(out option))
			{
				return false;
			}
			node.Items.Add(option);
			while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				OptionNode nextOption;
				if (!ParseCheckFileGroupOption(out nextOption))
				{
					return false;
				}
				node.Items.Add(nextOption);
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts a subset of ParseCheckDbOption's keywords. Extended_Logical_Checks and Data_Purity
	/// are absent, so either one makes a file-group command fail. A MAXDOP value goes to Option.
	/// </summary>
	private bool ParseCheckFileGroupOption(out OptionNode node)
	{
		node = new OptionNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case Parser.TSQL.Base.TokenId.All_Errormsgs:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.No_Infomsgs:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Tablock:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Estimateonly:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Physical_Only:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Maxdop:
			Advance();
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39))
			{
				return false;
			}
			SqlExpression expression;
			if (!ParseBooleanExpression(out expression))
			{
				return false;
			}
			node.Option = expression;
			break;
		default:
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Stores the table expression in Lower and an optional new value in Upper.
	/// </summary>
	private bool ParseCheckIdent(out RangeNode3 node)
	{
		node = new RangeNode3(LookAheadToken.TextRange);
		Advance();
		// Unlike the optional lists above, the token after the keyword is required here, so this
		// command's arguments cannot be omitted.
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21))
		{
			return false;
		}
		SqlExpression table;
		if (!ParseBooleanExpression(out table))
		{
			return false;
		}
		node.Lower = table;
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			// After a comma, exactly one of NORESEED or RESEED must follow, and only RESEED may
			// take a further comma and value. Example: t, RESEED, 10 gives Lower t and Upper 10,
			// while t, NORESEED leaves Upper unassigned by this method.
			switch (GetLookAheadTokenKind())
			{
			case Parser.TSQL.Base.TokenId.Noreseed:
				Advance();
				break;
			case Parser.TSQL.Base.TokenId.Reseed:
				Advance();
				if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
				{
					Advance();
					SqlExpression newValue;
					if (!ParseBooleanExpression(out newValue))
					{
						return false;
					}
					node.Upper = newValue;
				}
				break;
			default:
				return false;
			}
		}
		// Every path must end with this required token. A comma after NORESEED therefore fails
		// here.
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
		{
			return false;
		}
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1183))
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Uses the ParseCheckDb layout, but the first argument is a multipart name from
	/// ParseMultipartName, stored in Table, so an arbitrary expression is not accepted there.
	/// Options are appended to Columns.
	/// </summary>
	private bool ParseCheckTable(out ColumnListClause node)
	{
		node = new ColumnListClause(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
		{
			Advance();
			FullyQualifiedNameNode name;
			// A failed name parse rejects the whole command. No expression fallback is tried.
			if (!ParseMultipartName(out name))
			{
				return false;
			}
			node.Table = name;
			if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				switch (GetLookAheadTokenKind())
				{
				case Parser.TSQL.Base.TokenId.Noindex:
					Advance();
					break;
				case Parser.TSQL.Base.TokenId.Repair_Allow_Data_Loss:
					Advance();
					break;
				case Parser.TSQL.Base.TokenId.Repair_Fast:
					Advance();
					break;
				case Parser.TSQL.Base.TokenId.Repair_Rebuild:
					Advance();
					break;
				default:
					return false;
				}
			}
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
			{
				return false;
			}
		}
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			ContentNode option;
			if (!ParseCheckTableOption(out option))
			{
				return false;
			}
			node.Columns.Add(option);
			while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				ContentNode nextOption;
				if (!ParseCheckTableOption(out nextOption))
				{
					return false;
				}
				node.Columns.Add(nextOption);
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts the same keyword set as ParseCheckDbOption and stores a MAXDOP expression in
	/// Content.
	/// </summary>
	private bool ParseCheckTableOption(out ContentNode node)
	{
		node = new ContentNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case Parser.TSQL.Base.TokenId.All_Errormsgs:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Extended_Logical_Checks:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.No_Infomsgs:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Tablock:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Estimateonly:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Physical_Only:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Data_Purity:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Maxdop:
			Advance();
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39))
			{
				return false;
			}
			SqlExpression expression;
			if (!ParseBooleanExpression(out expression))
			{
				return false;
			}
			node.Content = expression;
			break;
		default:
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Requires two expressions separated by a required token, then allows an optional third after
	/// a comma. They fill First, Second and Third in source order.
	/// </summary>
	private bool ParseDbccCleanTable(out TriplePartNode node)
	{
		node = new TriplePartNode(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21))
		{
			return false;
		}
		SqlExpression first;
		if (!ParseBooleanExpression(out first))
		{
			return false;
		}
		node.First = first;
		// This separator is required, so input with a single argument fails here rather than at
		// the closing token.
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)8))
		{
			return false;
		}
		SqlExpression second;
		if (!ParseBooleanExpression(out second))
		{
			return false;
		}
		node.Second = second;
		// Only one optional extra argument is allowed. A fourth one fails at the required token
		// that follows.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			SqlExpression third;
			if (!ParseBooleanExpression(out third))
			{
				return false;
			}
			node.Third = third;
		}
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
		{
			return false;
		}
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1183))
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Both arguments are identifiers from ParseIdentifier2, not expressions, and they are stored
	/// in Start and End. Options after WITH come from ParseRangeOption and go into Ranges.
	/// </summary>
	private bool ParseDbccCloneDatabase(out RangeClause node)
	{
		node = new RangeClause(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21))
		{
			return false;
		}
		SimpleName start;
		if (!ParseIdentifier2(out start))
		{
			return false;
		}
		node.Start = start;
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)8))
		{
			return false;
		}
		SimpleName end;
		if (!ParseIdentifier2(out end))
		{
			return false;
		}
		node.End = end;
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
		{
			return false;
		}
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			PlaceholderNode4 option;
			if (!ParseRangeOption(out option))
			{
				return false;
			}
			node.Ranges.Add(option);
			while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				PlaceholderNode4 nextOption;
				if (!ParseRangeOption(out nextOption))
				{
					return false;
				}
				node.Ranges.Add(nextOption);
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts only these five keywords. None of them takes a value, so each option node spans a
	/// single token.
	/// </summary>
	private bool ParseRangeOption(out PlaceholderNode4 node)
	{
		node = new PlaceholderNode4(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case Parser.TSQL.Base.TokenId.No_Statistics:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.No_Querystore:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Verify_Clonedb:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Servicebroker:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Backup_Clonedb:
			Advance();
			break;
		default:
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Requires one expression and allows up to two more, each gated by a comma. Example: a, b
	/// gives FirstChild a and SecondChild b and leaves ThirdChild untouched.
	/// </summary>
	private bool ParseDbccDbReindex(out ThreeChildNode node)
	{
		node = new ThreeChildNode(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21))
		{
			return false;
		}
		SqlExpression first;
		if (!ParseBooleanExpression(out first))
		{
			return false;
		}
		node.FirstChild = first;
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			SqlExpression second;
			if (!ParseBooleanExpression(out second))
			{
				return false;
			}
			node.SecondChild = second;
			// The third argument is only looked for after a second was parsed, so the children
			// always fill in order.
			if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				SqlExpression third;
				if (!ParseBooleanExpression(out third))
				{
					return false;
				}
				node.ThirdChild = third;
			}
		}
		// A fourth comma-separated argument fails here, because this required token is expected
		// instead.
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
		{
			return false;
		}
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1183))
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Takes no arguments: only the keyword and an optional WITH followed by one required token.
	/// The node therefore spans one token, or three when the WITH part is present.
	/// </summary>
	private bool ParseDbccDropCleanBuffers(out PlaceholderNode8 node)
	{
		node = new PlaceholderNode8(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1183))
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Stores an optional single expression in Inner.
	/// </summary>
	private bool ParseFreeProcCache(out WrapperNode2 node)
	{
		node = new WrapperNode2(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
		{
			Advance();
			SqlExpression expression;
			if (!ParseBooleanExpression(out expression))
			{
				return false;
			}
			node.Inner = expression;
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
			{
				return false;
			}
		}
		// The WITH check runs after the argument branch whether or not that branch was taken.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1183))
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Uses the same keyword-plus-optional-WITH shape as ParseDbccDropCleanBuffers.
	/// </summary>
	private bool ParseDbccFreeSessionCache(out EmptyNode5 node)
	{
		node = new EmptyNode5(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1183))
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// The first argument must be a string literal whose upper-cased text equals a resolved
	/// constant. Any other literal rejects the command even though it parsed as a string.
	/// </summary>
	private bool ParseDbccFreeSystemCache(out CommonTableBlock node)
	{
		node = new CommonTableBlock(LookAheadToken.TextRange);
		// The literal is only read after ParseStringLiteral has succeeded.
		QuotedStringLiteral literal = null;
		Advance();
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21))
		{
			return false;
		}
		if (!ParseStringLiteral(out literal))
		{
			return false;
		}
		// Upper-casing with the invariant culture makes the match case-insensitive and independent
		// of the current culture.
		if (literal.LiteralValue().ToUpperInvariant() != StringResolver.GetString(-322510090))
		{
			return false;
		}
		// An optional identifier may follow the literal after a comma; it is stored in Head.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			SimpleName name;
			if (!ParseIdentifier2(out name))
			{
				return false;
			}
			node.Head = name;
		}
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
		{
			return false;
		}
		// The option list works like the other WITH lists: one option is required, then one more
		// per comma, and each is appended to Items.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			Marker option;
			if (!ParseLiteralOption(out option))
			{
				return false;
			}
			node.Items.Add(option);
			while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				Marker nextOption;
				if (!ParseLiteralOption(out nextOption))
				{
					return false;
				}
				node.Items.Add(nextOption);
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts only two option keywords, and neither takes a value.
	/// </summary>
	private bool ParseLiteralOption(out Marker node)
	{
		node = new Marker(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case Parser.TSQL.Base.TokenId.Mark_In_Use_For_Removal:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.No_Infomsgs:
			Advance();
			break;
		default:
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts exactly one expression between the required tokens and stores it in Clause.
	/// </summary>
	private bool ParseDbccHelp(out ListWrapperNode node)
	{
		node = new ListWrapperNode(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21))
		{
			return false;
		}
		SqlExpression expression;
		if (!ParseBooleanExpression(out expression))
		{
			return false;
		}
		node.Clause = expression;
		// Because nothing else is accepted before this token, a comma inside the list fails here.
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
		{
			return false;
		}
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1183))
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Requires an expression in First and allows an optional second in Second, followed by the
	/// required token and an optional WITH.
	/// </summary>
	private bool ParseDbccInputBuffer(out PairNode9 node)
	{
		node = new PairNode9(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21))
		{
			return false;
		}
		SqlExpression first;
		if (!ParseBooleanExpression(out first))
		{
			return false;
		}
		node.First = first;
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			SqlExpression second;
			if (!ParseBooleanExpression(out second))
			{
				return false;
			}
			node.Second = second;
		}
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
		{
			return false;
		}
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1183))
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Requires two expressions separated by the required separator. An optional third may follow,
	/// and a fourth is only looked for after the third. Example: a, b, c, d fills FirstPart through
	/// FourthPart, while a, b fills only the first two.
	/// </summary>
	private bool ParseDbccIndexDefrag(out FourPartNode2 node)
	{
		node = new FourPartNode2(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21))
		{
			return false;
		}
		SqlExpression first;
		if (!ParseBooleanExpression(out first))
		{
			return false;
		}
		node.FirstPart = first;
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)8))
		{
			return false;
		}
		SqlExpression second;
		if (!ParseBooleanExpression(out second))
		{
			return false;
		}
		node.SecondPart = second;
		// Without a comma here the required token must come next, so three or four arguments are
		// only possible through these nested checks.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			SqlExpression third;
			if (!ParseBooleanExpression(out third))
			{
				return false;
			}
			node.ThirdPart = third;
			if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				SqlExpression fourth;
				if (!ParseBooleanExpression(out fourth))
				{
					return false;
				}
				node.FourthPart = fourth;
			}
		}
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
		{
			return false;
		}
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1183))
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// The argument list, the WITH part and the comma-led token all sit inside the parenthesized
	/// branch. Without arguments, the method succeeds after the keyword alone.
	/// </summary>
	private bool ParseDbccOpenTran(out ChildWrapperNode2 node)
	{
		node = new ChildWrapperNode2(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
		{
			Advance();
			SqlExpression expression;
			if (!ParseBooleanExpression(out expression))
			{
				return false;
			}
			node.Target = expression;
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
			{
				return false;
			}
			// After WITH one specific required token must follow.
			if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
			{
				Advance();
				if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1613))
				{
					return false;
				}
			}
			// This comma check runs whether or not WITH appeared, so the comma-led token may
			// follow the argument list directly.
			if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1183))
				{
					return false;
				}
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Requires an expression in Left and allows an optional second in Right.
	/// </summary>
	private bool ParseDbccOutputBuffer(out ConditionPairNode node)
	{
		node = new ConditionPairNode(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21))
		{
			return false;
		}
		SqlExpression left;
		if (!ParseBooleanExpression(out left))
		{
			return false;
		}
		node.Left = left;
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			SqlExpression right;
			if (!ParseBooleanExpression(out right))
			{
				return false;
			}
			node.Right = right;
		}
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
		{
			return false;
		}
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1183))
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Has the same keyword-plus-optional-WITH shape as ParseDbccDropCleanBuffers, so the node spans one
	/// token or three.
	/// </summary>
	private bool ParseDbccProcCache(out EmptyNode7 node)
	{
		node = new EmptyNode7(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1183))
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Stores an optional expression in Head and an optional identifier in Tail, both inside the
	/// argument list. Options go through ParseShowStatsOption into Items.
	/// </summary>
	private bool ParseDbccShowContig(out ArgumentListNode node)
	{
		node = new ArgumentListNode(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
		{
			Advance();
			SqlExpression expression;
			if (!ParseBooleanExpression(out expression))
			{
				return false;
			}
			node.Head = expression;
			// The second argument must be an identifier from ParseIdentifier2; a general
			// expression fails here.
			if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				SimpleName name;
				if (!ParseIdentifier2(out name))
				{
					return false;
				}
				node.Tail = name;
			}
			if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
			{
				return false;
			}
		}
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			EmptyNode3 option;
			if (!ParseShowStatsOption(out option))
			{
				return false;
			}
			node.Items.Add(option);
			while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				EmptyNode3 nextOption;
				if (!ParseShowStatsOption(out nextOption))
				{
					return false;
				}
				node.Items.Add(nextOption);
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts five value-less option keywords. Any other token ends the command with false.
	/// </summary>
	private bool ParseShowStatsOption(out EmptyNode3 node)
	{
		node = new EmptyNode3(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case Parser.TSQL.Base.TokenId.All_Indexes:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Tableresults:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Fast:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.All_Levels:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.No_Infomsgs:
			Advance();
			break;
		default:
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Requires two identifiers, stored in First and Second, separated by the required separator
	/// token.
	/// </summary>
	private bool ParseDbccShowStatistics(out OperandPairNode2 node)
	{
		node = new OperandPairNode2(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21))
		{
			return false;
		}
		SimpleName first;
		if (!ParseIdentifier2(out first))
		{
			return false;
		}
		node.First = first;
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)8))
		{
			return false;
		}
		SimpleName second;
		if (!ParseIdentifier2(out second))
		{
			return false;
		}
		node.Second = second;
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
		{
			return false;
		}
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			// A single NO_INFOMSGS directly after WITH is consumed and not stored. At least one
			// header option must still follow, and NO_INFOMSGS is not accepted later in the comma
			// list.
			if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.No_Infomsgs)
			{
				Advance();
			}
			PlaceholderNode10 option;
			if (!ParseStatsHeaderOption(out option))
			{
				return false;
			}
			node.Items.Add(option);
			while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				PlaceholderNode10 nextOption;
				if (!ParseStatsHeaderOption(out nextOption))
				{
					return false;
				}
				node.Items.Add(nextOption);
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts only these four header keywords, none of them with a value.
	/// </summary>
	private bool ParseStatsHeaderOption(out PlaceholderNode10 node)
	{
		node = new PlaceholderNode10(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case Parser.TSQL.Base.TokenId.Stat_Header:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Density_Vector:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Histogram:
			Advance();
			break;
		case Parser.TSQL.Base.TokenId.Stats_Stream:
			Advance();
			break;
		default:
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Requires an expression in Start. The first comma always leads to an expression, stored in
	/// End.
	/// </summary>
	private bool ParseDbccShrinkDatabase(out PairedListNode node)
	{
		node = new PairedListNode(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21))
		{
			return false;
		}
		SqlExpression start;
		if (!ParseBooleanExpression(out start))
		{
			return false;
		}
		node.Start = start;
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			SqlExpression end;
			if (!ParseBooleanExpression(out end))
			{
				return false;
			}
			node.End = end;
		}
		// A second comma must be followed by a token whose entry in TrailingOptionTokenFlags,
		// indexed by its id, is nonzero. Because the first comma always takes the expression path,
		// such a token can only be the third item. Example: x, y and a flagged token give Start x
		// and End y, and the flagged token is consumed but not stored.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			// The table is indexed by the raw token id, so every id the lexer can produce must
			// fall inside the table's bounds.
			if (TrailingOptionTokenFlags[(int)LookAheadToken.Id] != 0)
			{
				Advance();
			}
			else
			{
				return false;
			}
		}
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
		{
			return false;
		}
		// Options come from ParseHistogramOption and are appended to Items, one required and one
		// more per comma.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			EmptyNode6 option;
			if (!ParseHistogramOption(out option))
			{
				return false;
			}
			node.Items.Add(option);
			while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				EmptyNode6 nextOption;
				if (!ParseHistogramOption(out nextOption))
				{
					return false;
				}
				node.Items.Add(nextOption);
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Requires an expression in Left. After a comma the second item is either the Emptyfile
	/// keyword, which is consumed but not stored, or an expression stored in Right.
	/// </summary>
	private bool ParseDbccShrinkFile(out BinaryExpressionNode node)
	{
		node = new BinaryExpressionNode(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)21))
		{
			return false;
		}
		SqlExpression left;
		if (!ParseBooleanExpression(out left))
		{
			return false;
		}
		node.Left = left;
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			// Because this test comes first, an Emptyfile token never reaches the expression path,
			// even if one of the predicates below would also accept it.
			if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Emptyfile)
			{
				Advance();
			}
			else if (ExpressionStartTokenFlags[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
			{
				// The expression path is taken when the lookahead's entry in
				// ExpressionStartTokenFlags is nonzero or any AheadIs predicate holds. A comma
				// followed by anything else makes the method fail.
				SqlExpression right;
				if (!ParseBooleanExpression(out right))
				{
					return false;
				}
				node.Right = right;
			}
			else
			{
				return false;
			}
		}
		// Uses the same trailing-flag rule as ParseDbccShrinkDatabase: the flagged token is only
		// reachable as a third item, after a second argument.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			if (TrailingOptionTokenFlags[(int)LookAheadToken.Id] != 0)
			{
				Advance();
			}
			else
			{
				return false;
			}
		}
		if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)5))
		{
			return false;
		}
		// Options come from ParseUpdateUsageOption and are appended to Children in source order; a
		// trailing comma fails.
		if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
		{
			Advance();
			ConstraintNode3 option;
			if (!ParseUpdateUsageOption(out option))
			{
				return false;
			}
			node.Children.Add(option);
			while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
			{
				Advance();
				ConstraintNode3 nextOption;
				if (!ParseUpdateUsageOption(out nextOption))
				{
					return false;
				}
				node.Children.Add(nextOption);
			}
		}
		// EndOffset comes from the last token consumed on whichever optional path was taken.
		node.EndOffset = Token.EndOffset;
		return true;
	}
}
