/*
 * Recursive-descent parse routines for several T-SQL statement forms. Each routine records the
 * current lookahead token as its node's start, consumes tokens with Advance or TryConsumeToken,
 * and finally sets EndOffset from Token, the last consumed token. Every routine returns false at
 * the first token it cannot accept, so the out node may be only partly filled and callers must
 * check the bool before using it. ParseDbcc picks a helper from the command word; several helpers
 * share the same parenthesized-list-plus-WITH-NO_INFOMSGS pattern. ParseDerivedTable reuses
 * ParseDelete for a parenthesized DELETE body.
 */
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
	/// <summary>
	/// The leading DBCC token is consumed without checking its kind, so a caller must call this
	/// only with DBCC as the lookahead. The next token picks exactly one case. That case stores its
	/// helper's node in a property of its own and records the matching DbccType, so which property
	/// is non-null and the DbccType always agree.
	/// </summary>
	private bool ParseDbcc(out DbccStatement2 result)
	{
		// Captured before Advance so the statement's range begins at DBCC rather than at the
		// command word.
		var startToken = LookAheadToken;
		result = new DbccStatement2(startToken.TextRange);
		Advance();

		// The command word is not consumed here; each helper consumes it as its first step, as
		// ParseDbccTraceOff's opening Advance shows.
		switch (GetLookAheadTokenKind())
		{
		case TokenId.Checkalloc:
		{
			SingleChildNode result_2;
			// On failure the method returns before SetDbccType, so a failed result keeps only its
			// start range and no DbccType; every case below follows this order.
			if (!ParseCheckTableOptions(out result_2))
			{
				return false;
			}

			result.Argument = result_2;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.CheckAlloc);
			break;
		}
		case TokenId.Checkcatalog:
		{
			ValueNode result_3;
			if (!ParseCheckAllocOptions(out result_3))
			{
				return false;
			}

			result.Option = new ChildAndListNode(result_3.TextRange) { Single = result_3.Value };
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.CheckCatalog);
			break;
		}
		case TokenId.Checkconstraints:
		{
			CheckConstraintsStatement result_4;
			if (!ParseCheckCatalogOptions(out result_4))
			{
				return false;
			}

			result.Command = result_4;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.CheckConstraints);
			break;
		}
		case TokenId.Checkdb:
		{
			ChildAndListNode result_5;
			if (!ParseCheckTableOptions(out result_5))
			{
				return false;
			}

			result.Target = result_5;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.CheckDb);
			break;
		}
		case TokenId.Checkfilegroup:
		{
			ListedNode result_6;
			if (!ParseCheckDbOptions(out result_6))
			{
				return false;
			}

			result.Parameter = result_6;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.CheckFileGroup);
			break;
		}
		case TokenId.Checkident:
		{
			RangeNode3 result_7;
			if (!ParseCheckIdentOptions(out result_7))
			{
				return false;
			}

			result.Setting = result_7;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.CheckIdent);
			break;
		}
		case TokenId.Checktable:
		{
			ColumnListClause result_8;
			if (!ParseCheckTableListOptions(out result_8))
			{
				return false;
			}

			result.Flag = result_8;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.CheckTable);
			break;
		}
		case TokenId.Cleantable:
		{
			TriplePartNode result_9;
			if (!ParseRangeOptions(out result_9))
			{
				return false;
			}

			result.Table = result_9;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.CleanTable);
			break;
		}
		case TokenId.Clonedatabase:
		{
			RangeClause result_11;
			if (!ParseStatisticsOptions(out result_11))
			{
				return false;
			}

			result.SecondaryIndex = result_11;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.CloneDatabase);
			break;
		}
		case TokenId.Dbreindex:
		{
			ThreeChildNode result_12;
			if (!ParseShrinkOptions(out result_12))
			{
				return false;
			}

			result.Column = result_12;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.DbReindex);
			break;
		}
		case TokenId.Dropcleanbuffers:
		{
			PlaceholderNode8 result_13;
			if (!ParseNoArgOptions(out result_13))
			{
				return false;
			}

			result.Result = result_13;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.DropCleanBuffers);
			break;
		}
		case TokenId.Freeproccache:
		{
			WrapperNode2 result_14;
			if (!ParseOptionalParenOptions(out result_14))
			{
				return false;
			}

			result.Trace = result_14;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.FreeProcCache);
			break;
		}
		case TokenId.Freesessioncache:
		{
			EmptyNode5 result_15;
			if (!ParseFlagOnlyOptions(out result_15))
			{
				return false;
			}

			result.Row = result_15;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.FreeSessionCache);
			break;
		}
		case TokenId.Freesystemcache:
		{
			CommonTableBlock result_16;
			if (!ParseKeyedOptions(out result_16))
			{
				return false;
			}

			result.Schema = result_16;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.FreeSystemCache);
			break;
		}
		case TokenId.Help:
		{
			ListWrapperNode result_18;
			if (!ParseFreeProcCacheOptions(out result_18))
			{
				return false;
			}

			result.Database = result_18;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.Help);
			break;
		}
		case TokenId.Indexdefrag:
		{
			FourPartNode2 result_20;
			if (!ParseThreeArgOptions(out result_20))
			{
				return false;
			}

			result.Check = result_20;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.IndexDefrag);
			break;
		}
		case TokenId.Inputbuffer:
		{
			PairNode9 result_19;
			if (!ParseTwoArgOptions(out result_19))
			{
				return false;
			}

			result.Repair = result_19;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.IndexBuffer);
			break;
		}
		case TokenId.Opentran:
		{
			ChildWrapperNode2 result_21;
			if (!ParseFileGroupOptions(out result_21))
			{
				return false;
			}

			result.Report = result_21;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.OpenTran);
			break;
		}
		case TokenId.Outputbuffer:
		{
			ConditionPairNode result_22;
			if (!ParseCompactOptions(out result_22))
			{
				return false;
			}

			result.Summary = result_22;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.OutputBuffer);
			break;
		}
		case TokenId.Proccache:
		{
			EmptyNode7 result_23;
			if (!ParseSimpleWithOptions(out result_23))
			{
				return false;
			}

			result.Limit = result_23;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.ProcCache);
			break;
		}
		case TokenId.Show_Statistics:
		{
			OperandPairNode2 result_25;
			if (!ParseUpdateStatsOptions(out result_25))
			{
				return false;
			}

			result.Filter = result_25;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.ShowStatistics);
			break;
		}
		case TokenId.Showcontig:
		{
			ArgumentListNode result_24;
			if (!ParseDbccTraceOptions(out result_24))
			{
				return false;
			}

			result.Sort = result_24;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.ShowContig);
			break;
		}
		case TokenId.Shrinkdatabase:
		{
			PairedListNode result_26;
			if (!ParseDbccOptionList(out result_26))
			{
				return false;
			}

			result.Group = result_26;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.ShrinkDatabase);
			break;
		}
		case TokenId.Shrinkfile:
		{
			BinaryExpressionNode result_27;
			if (!ParseDbccFileOptions(out result_27))
			{
				return false;
			}

			result.SecurityTarget = result_27;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.ShrinkFile);
			break;
		}
		case TokenId.Sqlperf:
		{
			WrapperNode7 result_28;
			if (!ParseSqlPerfOptions(out result_28))
			{
				return false;
			}

			result.SecurityFilter = result_28;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.SqlPerf);
			break;
		}
		case TokenId.Traceoff:
		{
			ExpressionListNode8 result_30;
			if (!ParseDbccTraceOff(out result_30))
			{
				return false;
			}

			result.SecurityRole = result_30;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.TraceOff);
			break;
		}
		case TokenId.Traceon:
		{
			ArgumentListNode3 result_31;
			if (!ParseDbccTraceOn(out result_31))
			{
				return false;
			}

			result.SecurityPredicate = result_31;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.TraceOn);
			break;
		}
		case TokenId.Tracestatus:
		{
			ChildListNode3 result_32;
			if (!ParseDbccTraceStatus(out result_32))
			{
				return false;
			}

			result.SecurityAction = result_32;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.TraceStatus);
			break;
		}
		case TokenId.Updateusage:
		{
			ConditionalListNode result_34;
			if (!ParseDbccUpdateUsage(out result_34))
			{
				return false;
			}

			result.SecurityPolicy = result_34;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.UpdateUsage);
			break;
		}
		case TokenId.Useroptions:
		{
			EmptyNode4 result_35;
			if (!ParseDbccUserOptions(out result_35))
			{
				return false;
			}

			result.SecurityOptions = result_35;
			result.SetDbccType(global::Parser.TSQL.Base.DbccType.UserOptions);
			break;
		}
		default:
			// Any command word without its own case that still reads as an identifier is parsed as
			// the DllNameFree form. For example, DBCC followed by an arbitrary name goes through
			// ParseDllNameFreeOptions.
			if (AheadIsIdentifier())
			{
				DbccDllNameFreeOption result_17;
				if (!ParseDllNameFreeOptions(out result_17))
				{
					return false;
				}

				result.Status = result_17;
				result.SetDbccType(global::Parser.TSQL.Base.DbccType.DllNameFree);
			}
			else {
				// A non-identifier token here, such as a number or punctuation, rejects the whole
				// statement before any helper runs.
				return false;
			}
			break;
		}

		// Token is the last token the chosen helper consumed, so the range runs from DBCC through,
		// for example, a trailing NO_INFOMSGS when one is present.
		result.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts TRACEOFF ( expr [, expr]... ) with an optional WITH NO_INFOMSGS. The first
	/// expression is parsed without any lookahead test, so at least one argument is required.
	/// ParseDbccTraceStatus differs by allowing an empty list.
	/// </summary>
	private bool ParseDbccTraceOff(out ExpressionListNode8 result)
	{
		var startToken = LookAheadToken;
		result = new ExpressionListNode8(startToken.TextRange);
		Advance();

		if (!TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}

		SqlExpression result_0;
		if (!ParseOrExpression(out result_0))
		{
			return false;
		}

		result.Items.Add(result_0);
		// Each comma must be followed by another expression. The items are stored in source order,
		// and duplicate values are not checked.
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			SqlExpression result_1;
			if (!ParseOrExpression(out result_1))
			{
				return false;
			}

			result.Items.Add(result_1);
		}

		if (!TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}

		// WITH is only valid when followed by NO_INFOMSGS, and the option is consumed without
		// being stored. Its presence shows only in EndOffset.
		if (GetLookAheadTokenKind() == TokenId.With)
		{
			Advance();
			if (!TryConsumeToken(TokenId.No_Infomsgs))
			{
				return false;
			}
		}

		result.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts the same token sequence as ParseDbccTraceOff and builds an ArgumentListNode3
	/// instead. A change to the grammar of one leaves the other unchanged.
	/// </summary>
	private bool ParseDbccTraceOn(out ArgumentListNode3 result)
	{
		var startToken = LookAheadToken;
		result = new ArgumentListNode3(startToken.TextRange);
		Advance();

		if (!TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}

		SqlExpression result_0;
		if (!ParseOrExpression(out result_0))
		{
			return false;
		}

		result.Items.Add(result_0);
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			SqlExpression result_1;
			if (!ParseOrExpression(out result_1))
			{
				return false;
			}

			result.Items.Add(result_1);
		}

		if (!TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}

		if (GetLookAheadTokenKind() == TokenId.With)
		{
			Advance();
			if (!TryConsumeToken(TokenId.No_Infomsgs))
			{
				return false;
			}
		}

		result.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts TRACESTATUS with a parenthesized list that may be empty, plus an optional WITH
	/// NO_INFOMSGS.
	/// </summary>
	private bool ParseDbccTraceStatus(out ChildListNode3 result)
	{
		var startToken = LookAheadToken;
		result = new ChildListNode3(startToken.TextRange);
		Advance();

		if (!TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}

		// The list is parsed only when one of these lookahead tests recognizes an expression
		// start. Otherwise CloseParen is required at once, so TRACESTATUS() gives a node with an
		// empty Items list.
		if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
		{
			SqlExpression result_0;
			if (!ParseOrExpression(out result_0))
			{
				return false;
			}

			result.Items.Add(result_0);
			while (GetLookAheadTokenKind() == TokenId.Comma)
			{
				Advance();
				SqlExpression result_1;
				if (!ParseOrExpression(out result_1))
				{
					return false;
				}

				result.Items.Add(result_1);
			}
		}

		if (!TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}

		if (GetLookAheadTokenKind() == TokenId.With)
		{
			Advance();
			if (!TryConsumeToken(TokenId.No_Infomsgs))
			{
				return false;
			}
		}

		result.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Takes up to three positional arguments, stored in order in Operand, Condition and ElseValue,
	/// then an optional WITH option list. For example, (a, b, c) fills all three. A fourth argument
	/// leaves a comma where CloseParen is expected, and parsing fails.
	/// </summary>
	private bool ParseDbccUpdateUsage(out ConditionalListNode result)
	{
		var startToken = LookAheadToken;
		result = new ConditionalListNode(startToken.TextRange);
		Advance();

		if (!TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}

		SqlExpression result_0;
		if (!ParseOrExpression(out result_0))
		{
			return false;
		}

		result.Operand = result_0;
		if (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			SqlExpression result_1;
			if (!ParseOrExpression(out result_1))
			{
				return false;
			}

			result.Condition = result_1;
		}

		// This check also runs when no second argument was read, but then the lookahead cannot be
		// a comma. So ElseValue is set only after Condition.
		if (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			SqlExpression result_2;
			if (!ParseOrExpression(out result_2))
			{
				return false;
			}

			result.ElseValue = result_2;
		}

		if (!TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}

		// After WITH, one or more COUNT_ROWS or NO_INFOMSGS options separated by commas go into
		// Items in source order. Repeating an option is not rejected.
		if (GetLookAheadTokenKind() == TokenId.With)
		{
			Advance();
			PlainNode result_3;
			if (!ParseCountRowsOption(out result_3))
			{
				return false;
			}

			result.Items.Add(result_3);
			while (GetLookAheadTokenKind() == TokenId.Comma)
			{
				Advance();
				PlainNode result_4;
				if (!ParseCountRowsOption(out result_4))
				{
					return false;
				}

				result.Items.Add(result_4);
			}
		}

		result.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts exactly one of two keywords. The node is built from the token's range only, so this
	/// method records nothing else about which keyword matched.
	/// </summary>
	private bool ParseCountRowsOption(out PlainNode result)
	{
		var startToken = LookAheadToken;
		result = new PlainNode(startToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case TokenId.Count_Rows:
			Advance();
			break;
		case TokenId.No_Infomsgs:
			Advance();
			break;
		default:
			// Returning before any Advance leaves the rejected token as the lookahead, for the
			// caller to see.
			return false;
		}

		result.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts USEROPTIONS with no parenthesized arguments, only an optional WITH NO_INFOMSGS.
	/// </summary>
	private bool ParseDbccUserOptions(out EmptyNode4 result)
	{
		var startToken = LookAheadToken;
		result = new EmptyNode4(startToken.TextRange);
		Advance();

		if (GetLookAheadTokenKind() == TokenId.With)
		{
			Advance();
			if (!TryConsumeToken(TokenId.No_Infomsgs))
			{
				return false;
			}
		}

		result.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Consumes the leading token without checking it, then accepts an optional GLOBAL, which sets
	/// the negated flag. A name then follows. An identifier or a TempVar goes into Left, while a
	/// LocalVar goes into Right, so which side is filled shows the form of the name.
	/// </summary>
	private bool ParseVariableTarget(out ComparisonStatement result)
	{
		var startToken = LookAheadToken;
		result = new ComparisonStatement(startToken.TextRange);
		Advance();

		if (GetLookAheadTokenKind() == TokenId.Global)
		{
			Advance();
			result.SetNegated(true);
		}

		// The identifier test runs before the switch, so a token it accepts never reaches the
		// variable cases.
		if (AheadIsIdentifier())
		{
			SimpleName result_0;
			if (!ParseIdentifier(out result_0))
			{
				return false;
			}

			result.Left = result_0;
		}
		else {
			SimpleName result_1;
			switch (GetLookAheadTokenKind())
			{
			case TokenId.LocalVar:
				if (!ParseStringIdentifier(out result_1))
				{
					return false;
				}

				result.Right = result_1;
				break;
			case TokenId.TempVar:
				Advance();
				// After Advance, Token is the TempVar token itself. Its text and range build the
				// name directly instead of going through a helper parser.
				result.Left = new SimpleName(TokenText, Token.TextRange);
				break;
			default:
				return false;
			}
		}

		result.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Two forms share the same leading keyword. A LocalVar first selects a comma-separated list of
	/// declarations, each parsed by ParseMergeSource, with type Variables. A TempVar or identifier
	/// selects the cursor form: a name, an optional AS, then TryParseDeclareCursor, with type
	/// Cursor.
	/// </summary>
	private bool ParseDeclare(out DeclareVariableStatement result)
	{
		var startToken = LookAheadToken;
		result = new DeclareVariableStatement(startToken.TextRange);
		Advance();

		if (GetLookAheadTokenKind() == TokenId.LocalVar)
		{
			DeclaredTypeNode result_0;
			if (!ParseMergeSource(out result_0))
			{
				return false;
			}

			result.Declarations.Add(result_0);
			// The declare type is set once, after the first declaration succeeds. Later items only
			// add to Declarations.
			result.SetDeclareType(global::Parser.TSQL.Base.DeclareType.Variables);
			while (GetLookAheadTokenKind() == TokenId.Comma)
			{
				Advance();
				DeclaredTypeNode result_1;
				if (!ParseMergeSource(out result_1))
				{
					return false;
				}

				result.Declarations.Add(result_1);
			}
		} else {
			var tokenKind = GetLookAheadTokenKind();
			// Only a TempVar or an identifier leads to the cursor form here. Any other token fails
			// the whole statement.
			if (tokenKind == TokenId.LocalVar || tokenKind == TokenId.TempVar || AheadIsIdentifier())
			{
				SimpleName result_2;
				if (!ParseIdentifierOrVariable(out result_2))
				{
					return false;
				}

				result.Target = result_2;
				result.SetDeclareType(global::Parser.TSQL.Base.DeclareType.Cursor);
				// AS is consumed without being recorded, so the forms with and without it build
				// identical nodes.
				if (GetLookAheadTokenKind() == TokenId.As)
				{
					Advance();
				}

				StatementBlock6 result_3;
				if (!ParseDeclareCursor(out result_3))
				{
					return false;
				}

				result.Value = result_3;
			}
			else {
				return false;
			}
		}

		result.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Consumes the leading token without checking it, then requires a constant expression, stored
	/// in Option. A following WITH must be followed by VALUES, and that pair sets the
	/// IsNotForReplication flag to true.
	/// </summary>
	private bool ParseIdentityOption(out NotForReplicationClause result)
	{
		var startToken = LookAheadToken;
		result = new NotForReplicationClause(startToken.TextRange);
		Advance();

		SqlExpression result_0;
		if (!ParseOrExpression(out result_0))
		{
			return false;
		}

		result.Option = result_0;
		if (GetLookAheadTokenKind() == TokenId.With)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Values))
			{
				return false;
			}

			result.SetIsNotForReplication(true);
		}

		result.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Always succeeds, consuming exactly one token of any kind. Advance runs before the node is
	/// built, so the range comes from the consumed token rather than from a saved lookahead.
	/// </summary>
	private bool ParseNullOption(out SimpleNode result)
	{
		Advance();
		result = new SimpleNode(Token.TextRange);
		result.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Optional clauses are tried once each, in a fixed order: TOP, FROM, target, WITH hints,
	/// OUTPUT, a second FROM, WHERE, FOR, OPTION. A clause out of this order is left unconsumed and
	/// the method still returns true. The leftover token is then the caller's to handle.
	/// </summary>
	private bool ParseDelete(out DeleteStatement result)
	{
		var startToken = LookAheadToken;
		result = new DeleteStatement(startToken.TextRange);
		Advance();

		if (GetLookAheadTokenKind() == TokenId.Top)
		{
			ToggleOptionNode result_0;
			if (!ParsePercentStatement(out result_0))
			{
				return false;
			}

			result.WithClause = result_0;
		}

		// The first FROM is consumed without being recorded, so DELETE FROM t and DELETE t build
		// the same node.
		if (GetLookAheadTokenKind() == TokenId.From)
		{
			Advance();
		}

		// A target is required. An object-name start wins over a rowset function start, and if
		// neither matches the statement fails.
		if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
		{
			FullyQualifiedNameNode result_1;
			if (!ParseMultiPartIdentifier(out result_1))
			{
				return false;
			}

			result.FromClause = result_1;
		}
		else if (RowsetFunctionStartTokenTable[(int)LookAheadToken.Id] != 0)
		{
			RowsetFunctionNode result_2;
			if (!ParseRowsetFunctionLimited(out result_2))
			{
				return false;
			}

			result.OutputClause = result_2;
		}
		else {
			return false;
		}

		// A WITH directly after the target is read as that target's hint list.
		if (GetLookAheadTokenKind() == TokenId.With)
		{
			ElementListNode result_3;
			if (!ParseTableHintList(out result_3))
			{
				return false;
			}

			result.WhereClause = result_3;
		}

		if (GetLookAheadTokenKind() == TokenId.Output)
		{
			MultiListNode result_4;
			if (!ParseIntoClause(out result_4))
			{
				return false;
			}

			result.WhereCurrentOf = result_4;
		}

		// The first FROM was already consumed before the target, so a FROM at this point starts
		// the additional table-source list, as in DELETE t FROM t JOIN u.
		if (GetLookAheadTokenKind() == TokenId.From)
		{
			TableSourceList result_5;
			if (!ParseTableHintClause(out result_5))
			{
				return false;
			}

			result.OutputIntoClause = result_5;
		}

		if (GetLookAheadTokenKind() == TokenId.Where)
		{
			WhereClause2 result_6;
			if (!ParseWhereClause(out result_6))
			{
				return false;
			}

			result.ReturningClause = result_6;
		}

		if (GetLookAheadTokenKind() == TokenId.For)
		{
			ForClauseNode result_7;
			if (!ParseForClause(out result_7))
			{
				return false;
			}

			result.TableHints = result_7;
		}

		if (GetLookAheadTokenKind() == TokenId.Option)
		{
			global::Parser.TSQL.Base.Ast.OptionClause result_8;
			if (!ParseOptionClause(out result_8))
			{
				return false;
			}

			result.QueryOptions = result_8;
		}

		result.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Requires an opening parenthesis, then one body form: a query starting with ( or SELECT, or a
	/// VALUES, MERGE, UPDATE, INSERT or DELETE statement. Each form is stored in its own Part
	/// property with a matching DerivedTableType. A closing parenthesis follows, then an optional
	/// alias and column list.
	/// </summary>
	private bool ParseDerivedTable(out DerivedTableNode result)
	{
		var startToken = LookAheadToken;
		result = new DerivedTableNode(startToken.TextRange);
		// The opening parenthesis is checked here rather than skipped blindly, because the caller
		// does not consume it.
		if (!TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}

		var tokenKind = GetLookAheadTokenKind();
		// A nested opening parenthesis is sent down the query path, so ((SELECT ...)) is parsed as
		// a subquery.
		if (tokenKind == TokenId.OpenParen || tokenKind == TokenId.Select)
		{
			QueryExpressionNode result_0;
			if (!ParseQuerySpecificationTail(out result_0))
			{
				return false;
			}

			result.Part1 = result_0;
			result.SetDerivedTableType(global::Parser.TSQL.Base.DerivedTableType.Subquery);
		} else {
			switch (GetLookAheadTokenKind())
			{
			case TokenId.Values:
			{
				EntryListNode3 result_1;
				if (!ParseValuesClause(out result_1))
				{
					return false;
				}

				result.Part2 = result_1;
				result.SetDerivedTableType(global::Parser.TSQL.Base.DerivedTableType.Values);
				break;
			}
			case TokenId.Merge:
			{
				MergeStatement8 result_2;
				if (!ParseMergeStatement(out result_2))
				{
					return false;
				}

				result.Part3 = result_2;
				result.SetDerivedTableType(global::Parser.TSQL.Base.DerivedTableType.Merge);
				break;
			}
			case TokenId.Update:
			{
				UpdateStatement2 result_3;
				if (!ParseUpdateStatement(out result_3))
				{
					return false;
				}

				result.Part4 = result_3;
				result.SetDerivedTableType(global::Parser.TSQL.Base.DerivedTableType.Update);
				break;
			}
			case TokenId.Insert:
			{
				InsertStatement result_4;
				if (!ParseInsertStatement(out result_4))
				{
					return false;
				}

				result.Part5 = result_4;
				result.SetDerivedTableType(global::Parser.TSQL.Base.DerivedTableType.Insert);
				break;
			}
			case TokenId.Delete:
			{
				DeleteStatement result_5;
				if (!ParseDelete(out result_5))
				{
					return false;
				}

				result.Part6 = result_5;
				result.SetDerivedTableType(global::Parser.TSQL.Base.DerivedTableType.Delete);
				break;
			}
			default:
				return false;
			}
		}

		if (!TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}

		// The alias block is entered only when AheadIsAliasName holds, and AS inside it is
		// optional. If the block is entered but neither an identifier nor a TempVar follows, the
		// whole derived table fails.
		if (AheadIsAliasName())
		{
			if (GetLookAheadTokenKind() == TokenId.As)
			{
				Advance();
			}

			if (AheadIsIdentifier())
			{
				SimpleName result_6;
				if (!ParseIdentifier(out result_6))
				{
					return false;
				}

				result.Part7 = result_6;
			}
			else if (GetLookAheadTokenKind() == TokenId.TempVar)
			{
				SimpleName result_7;
				if (!ParseTempVariableName(out result_7))
				{
					return false;
				}

				result.Part7 = result_7;
			}
			else {
				return false;
			}

			// A column-name list is read only after an alias. Each entry must be a plain
			// identifier, stored in Items in order, for example (a, b) gives two items.
			if (GetLookAheadTokenKind() == TokenId.OpenParen)
			{
				Advance();
				SimpleName result_8;
				if (!ParseIdentifier(out result_8))
				{
					return false;
				}

				result.Items.Add(result_8);
				while (GetLookAheadTokenKind() == TokenId.Comma)
				{
					Advance();
					SimpleName result_9;
					if (!ParseIdentifier(out result_9))
					{
						return false;
					}

					result.Items.Add(result_9);
				}

				if (!TryConsumeToken(TokenId.CloseParen))
				{
					return false;
				}
			}
		}

		result.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Consumes the leading token without checking it, then requires TRIGGER. Next comes either ALL
	/// or one or more comma-separated trigger names, stored in Statements, then ON. The target
	/// after ON is an object name, kept in Body, or ALL SERVER, or DATABASE, and the choice is
	/// recorded as the TriggerOnType.
	/// </summary>
	private bool ParseTrigger(out TriggerStatement result)
	{
		var startToken = LookAheadToken;
		result = new TriggerStatement(startToken.TextRange);
		Advance();

		if (!TryConsumeToken(TokenId.Trigger))
		{
			return false;
		}

		// After ALL, Statements stays empty, and SetEnabled(true) is the only record that ALL was
		// written. The leading keyword itself is not stored by this method.
		if (GetLookAheadTokenKind() == TokenId.All)
		{
			Advance();
			result.SetEnabled(true);
		}
		else if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
		{
			FullyQualifiedNameNode result_0;
			if (!ParseMultiPartIdentifier(out result_0))
			{
				return false;
			}

			result.Statements.Add(result_0);
			while (GetLookAheadTokenKind() == TokenId.Comma)
			{
				Advance();
				FullyQualifiedNameNode result_1;
				if (!ParseMultiPartIdentifier(out result_1))
				{
					return false;
				}

				result.Statements.Add(result_1);
			}
		}
		else {
			return false;
		}

		if (!TryConsumeToken(TokenId.On))
		{
			return false;
		}

		// The object-name test runs before the switch, so a token it accepts never reaches the ALL
		// or DATABASE cases.
		if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
		{
			FullyQualifiedNameNode result_2;
			if (!ParseMultiPartIdentifier(out result_2))
			{
				return false;
			}

			result.Body = result_2;
			result.SetTriggerOnType(global::Parser.TSQL.Base.TriggerOnType.Object);
		} else {
			switch (GetLookAheadTokenKind())
			{
			case TokenId.All:
				Advance();
				// ALL is valid here only as the two-token pair ALL SERVER; any other token after
				// ALL fails the statement.
				if (!TryConsumeToken(TokenId.Server))
				{
					return false;
				}

				result.SetTriggerOnType(global::Parser.TSQL.Base.TriggerOnType.AllServer);
				break;
			case TokenId.Database:
				Advance();
				result.SetTriggerOnType(global::Parser.TSQL.Base.TriggerOnType.Database);
				break;
			default:
				return false;
			}
		}

		result.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts only the listed aggregate keywords, then ( with an optional ALL or DISTINCT, exactly
	/// one expression, ), and an optional OVER clause. Left holds the function name, Right holds
	/// the argument, and Modifier holds the OVER clause.
	/// </summary>
	private bool ParseAggregateFunction(out ExtendedStatement result)
	{
		var startToken = LookAheadToken;
		result = new ExtendedStatement(startToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case TokenId.Avg:
		case TokenId.Checksum_Agg:
		case TokenId.Count:
		case TokenId.Count_Big:
		case TokenId.Max:
		case TokenId.Min:
		case TokenId.Stdev:
		case TokenId.Stdevp:
		case TokenId.Sum:
		case TokenId.Var:
		case TokenId.Varp:
			Advance();
			break;
		default:
			return false;
		}

		// This call comes right after Advance, while the function keyword is the current token.
		result.Left = SimpleName.ReadIdentifier(this);
		if (!TryConsumeToken(TokenId.OpenParen))
		{
			return false;
		}

		// DISTINCT calls SetIsAll(true), while ALL is consumed and leaves the flag unchanged. With
		// no default case, any other token goes straight to expression parsing, so COUNT(x) sets
		// no flag.
		switch (GetLookAheadTokenKind())
		{
		case TokenId.All:
			Advance();
			break;
		case TokenId.Distinct:
			Advance();
			result.SetIsAll(true);
			break;
		}

		SqlExpression result_0;
		// Only one argument is accepted. A comma after it leaves CloseParen unmatched, so a
		// two-argument call returns false.
		if (!ParseOrExpression(out result_0))
		{
			return false;
		}

		result.Right = result_0;
		if (!TryConsumeToken(TokenId.CloseParen))
		{
			return false;
		}

		if (GetLookAheadTokenKind() == TokenId.Over)
		{
			FourPartNode result_1;
			if (!ParseOverClause(out result_1))
			{
				return false;
			}

			result.Modifier = result_1;
		}

		result.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Consumes the leading token without checking it, then requires =. One of three forms follows:
	/// HASH(column), ROUND_ROBIN or REPLICATE.
	/// </summary>
	private bool ParseDistribution(out DistributionNode2 result)
	{
		var startToken = LookAheadToken;
		result = new DistributionNode2(startToken.TextRange);
		Advance();

		if (!TryConsumeToken(TokenId.Equality))
		{
			return false;
		}

		switch (GetLookAheadTokenKind())
		{
		case TokenId.Hash:
		{
			Advance();
			// The type is set before the parentheses are checked, so a failure inside HASH(...)
			// still returns a node marked Hash.
			result.SetDistributionType(global::Parser.TSQL.Base.DistributionTableOptionType.Hash);
			if (!TryConsumeToken(TokenId.OpenParen))
			{
				return false;
			}

			SimpleName result_0;
			// The parentheses hold exactly one identifier, stored as DistributionTarget. A
			// comma-separated list would leave a comma where CloseParen is expected, and parsing
			// fails.
			if (!ParseIdentifier(out result_0))
			{
				return false;
			}

			result.DistributionTarget = result_0;
			if (!TryConsumeToken(TokenId.CloseParen))
			{
				return false;
			}
			break;
		}
		case TokenId.Round_Robin:
			Advance();
			result.SetDistributionType(global::Parser.TSQL.Base.DistributionTableOptionType.RoundRobin);
			break;
		case TokenId.Replicate:
			Advance();
			result.SetDistributionType(global::Parser.TSQL.Base.DistributionTableOptionType.Replicate);
			break;
		default:
			return false;
		}

		result.EndOffset = Token.EndOffset;
		return true;
	}
}
