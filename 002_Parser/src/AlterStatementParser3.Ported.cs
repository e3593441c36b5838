/*
 * Parse methods the Sybase parser calls and did not hold, taken from its sibling classes (the
 * SQL Server parser AlterStatementParser and the Fabric parser AlterStatementParser2) under the
 * names the Sybase callers use; the bodies call this class's own expression, name and literal
 * readers.
 */
using System.Collections.Generic;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser3
{
    // ported from AlterStatementParser (Semantic.Statements.cs)
    /// <summary>
    /// Accepts only ON or OFF and records which one it was; any other token fails without being
    /// consumed.
    /// </summary>
    private bool ParseOnOffOption(out OnOffOptionNode oon)
    {
        Token oon1 = LookAheadToken;

        oon = new OnOffOptionNode(oon1.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Off:
                Advance();
                oon.SetOnOff(OnOffType.Off);
                break;
            case TokenId.On:
                Advance();
                oon.SetOnOff(OnOffType.On);
                break;
            default:
                return false;
        }

        oon.EndOffset = Token.EndOffset;

        return true;
    }

    // ported from AlterStatementParser (Semantic.Statements.cs)
    /// <summary>
    /// Consumes the opening brace without checking it, then requires one of fn, d, t or ts followed
    /// by its operand and a closing brace. For example, an escape with d and a quoted string yields
    /// type Date with the string in RightOperand.
    /// </summary>
    private bool ParseOdbcLiteral(out OdbcExpressionNode oen)
    {
        oen = new OdbcExpressionNode(LookAheadToken.TextRange);

        Advance();

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Fn:
                Advance();
                oen.SetExpressionType(OdbcExpressionType.Function);

                // Only the function form stores into LeftOperand; the date, time and timestamp
                // forms store their string in RightOperand.
                if (!ParseQueryOptions(out QueryOptionsNode function))
                {
                    return false;
                }

                oen.LeftOperand = function;
                break;
            case TokenId.D:
                Advance();
                oen.SetExpressionType(OdbcExpressionType.Date);

                if (!ParseStringLiteral(out QuotedStringLiteral date))
                {
                    return false;
                }

                oen.RightOperand = date;
                break;
            case TokenId.T:
                Advance();
                oen.SetExpressionType(OdbcExpressionType.Time);

                if (!ParseStringLiteral(out QuotedStringLiteral time))
                {
                    return false;
                }

                oen.RightOperand = time;
                break;
            case TokenId.Ts:
                Advance();
                oen.SetExpressionType(OdbcExpressionType.TimeStamp);

                if (!ParseStringLiteral(out QuotedStringLiteral timeStamp))
                {
                    return false;
                }

                oen.RightOperand = timeStamp;
                break;
            default:
                return false;
        }

        // The closing brace is required after every form, so an escape missing it fails even when
        // its content parsed.
        if (!TryConsumeToken(TokenId.CloseBrace))
        {
            return false;
        }

        oen.EndOffset = Token.EndOffset;

        return true;
    }

    // ported from AlterStatementParser (Semantic.Statements.cs)
    /// <summary>
    /// Consumes OFFSET, reads the offset expression into Left, and requires ROW or ROWS, then
    /// handles an optional FETCH part. For example, OFFSET 10 ROWS FETCH NEXT 5 ROWS ONLY sets Left
    /// to 10 and Right to 5; without FETCH, Right stays unset.
    /// </summary>
    private bool ParseOffsetFetchClause(out OperandPairNode22 ofc)
    {
        ofc = new OperandPairNode22(LookAheadToken.TextRange);

        Advance();

        if (!ParseBooleanExpression(out SqlExpression offset))
        {
            return false;
        }

        ofc.Left = offset;

        // RowsKeywordTokens is indexed by token id, and a zero entry means the token is not accepted
        // here. This lets ROW and ROWS share one check instead of two comparisons.
        if (RowsKeywordTokens[(int)LookAheadToken.Id] == 0)
        {
            return false;
        }

        Advance();

        if (GetLookAheadTokenKind() == TokenId.Fetch)
        {
            Advance();

            // FirstNextKeywordTokens works the same way: a nonzero entry accepts FIRST or NEXT, which
            // are consumed but not recorded on the node.
            if (FirstNextKeywordTokens[(int)LookAheadToken.Id] == 0)
            {
                return false;
            }

            Advance();

            if (!ParseBooleanExpression(out SqlExpression fetch))
            {
                return false;
            }

            ofc.Right = fetch;

            if (RowsKeywordTokens[(int)LookAheadToken.Id] == 0)
            {
                return false;
            }

            Advance();

            // The fetch part must end with ONLY.
            if (!TryConsumeToken(TokenId.Only))
            {
                return false;
            }
        }

        ofc.EndOffset = Token.EndOffset;

        return true;
    }

    // ported from AlterStatementParser (AlterStatementParser.SelectList.cs)
  /// <summary>
  /// Reads one or more select elements separated by commas. The list ends at the first token that
  /// is not a comma, so FROM or any other following keyword is left for the caller.
  /// </summary>
  private bool ParseSelectColumnList(out NodeListNode ast) {
    ast = new NodeListNode(LookAheadToken.TextRange);
    if (!ParseSelectColumnExpression(out AssignmentNode2 elem)) {
      return false;
    }
    ast.Nodes.Add(elem);
    while (GetLookAheadTokenKind() == TokenId.Comma) {
      Advance();
      if (!ParseSelectColumnExpression(out AssignmentNode2 elem2)) {
        return false;
      }
      ast.Nodes.Add(elem2);
    }
    ast.EndOffset = Token.EndOffset;
    return true;
  }

    // ported from AlterStatementParser (AlterStatementParser.SelectList.cs)
  private bool ParseSelectColumnExpression(out AssignmentNode2 ast) {
    ast = new AssignmentNode2(LookAheadToken.TextRange);
    // Once AheadIsNamedArgument holds, the element must start with an identifier or a string
    // literal followed by an equals sign. Any other leading token fails.
    if (AheadIsNamedArgument()) {
      if (AheadIsIdentifier()) {
        if (!ParseIdentifier2(out SimpleName ident)) {
          return false;
        }
        ast.Target = ident;
      } else if (GetLookAheadTokenKind() == TokenId.StringLiteral) {
        if (!ParseStringLiteral(out QuotedStringLiteral str)) {
          return false;
        }
        ast.DataType = str;
      } else {
        return false;
      }
      if (!TryConsumeToken(TokenId.Equality)) {
        return false;
      }
      if (!ParseBooleanExpression(out SqlExpression value)) {
        return false;
      }
      ast.Value = value;
      if (GetLookAheadTokenKind() == TokenId.Collate) {
        Advance();
        if (!ParseIdentifier2(out SimpleName collation)) {
          return false;
        }
        ast.Prefix = collation;
      }
      ast.SetColumnKind(ColumnExpressionType.Standard);
      ast.EndOffset = Token.EndOffset;
      return true;
    }
    // The column kind is set before the variable is read, so a node returned on failure already
    // reports VarOperation.
    if (AheadIsCompoundAssignment()) {
      ast.SetColumnKind(ColumnExpressionType.VarOperation);
      if (!ParseTextKeyword(out SimpleName variable)) {
        return false;
      }
      ast.Name = variable;
      // Accepts the same nine operators as ParseCompoundAssignment, each mapped to its
      // AssignmentOperatorType. Any other token after the variable fails the element.
      switch (GetLookAheadTokenKind()) {
        case TokenId.Equality:
          Advance();
          ast.SetOperatorKind(AssignmentOperatorType.Assignment);
          break;
        case TokenId.AdditionAssignment:
          Advance();
          ast.SetOperatorKind(AssignmentOperatorType.AdditionAssignment);
          break;
        case TokenId.SubtractionAssignment:
          Advance();
          ast.SetOperatorKind(AssignmentOperatorType.SubtractionAssignment);
          break;
        case TokenId.MultiplicationAssignment:
          Advance();
          ast.SetOperatorKind(AssignmentOperatorType.MultiplicationAssignment);
          break;
        case TokenId.DivisionAssignment:
          Advance();
          ast.SetOperatorKind(AssignmentOperatorType.DivisionAssignment);
          break;
        case TokenId.ModuloAssignment:
          Advance();
          ast.SetOperatorKind(AssignmentOperatorType.ModuloAssignment);
          break;
        case TokenId.AndAssignment:
          Advance();
          ast.SetOperatorKind(AssignmentOperatorType.AndAssignment);
          break;
        case TokenId.XorAssignment:
          Advance();
          ast.SetOperatorKind(AssignmentOperatorType.XorAssignment);
          break;
        case TokenId.OrAssignment:
          Advance();
          ast.SetOperatorKind(AssignmentOperatorType.OrAssignment);
          break;
        default:
          return false;
      }
      if (!ParseBooleanExpression(out SqlExpression assigned)) {
        return false;
      }
      ast.Value = assigned;
      ast.EndOffset = Token.EndOffset;
      return true;
    }
    if (!ParseBooleanExpression(out SqlExpression expr)) {
      return false;
    }
    ast.Value = expr;
    if (GetLookAheadTokenKind() == TokenId.Collate) {
      Advance();
      if (!ParseIdentifier2(out SimpleName collation2)) {
        return false;
      }
      ast.Prefix = collation2;
    }
    // An OVER clause is looked for only after the optional COLLATE name, and it is stored in
    // Collation.
    if (GetLookAheadTokenKind() == TokenId.Over) {
      if (!ParseOverClause(out FourPartNode overClause)) {
        return false;
      }
      ast.Collation = overClause;
    }
    // An alias is present when the next token is AS or a string literal, or when it is an
    // identifier not followed by a colon. For a AS b or a b, the identifier goes to Target; for a
    // 'b', the literal goes to DataType. The same colon test applies after AS, so AS followed by
    // an identifier and then a colon fails.
    var kind = GetLookAheadTokenKind();
    bool hasAlias = kind == TokenId.StringLiteral || kind == TokenId.As;
    if (hasAlias || (AheadIsIdentifier() && !AheadTwoIs(TokenId.Colon))) {
      if (GetLookAheadTokenKind() == TokenId.As) {
        Advance();
      }
      if (AheadIsIdentifier() && !AheadTwoIs(TokenId.Colon)) {
        if (!ParseIdentifier2(out SimpleName alias)) {
          return false;
        }
        ast.Target = alias;
      } else if (GetLookAheadTokenKind() == TokenId.StringLiteral) {
        if (!ParseStringLiteral(out QuotedStringLiteral aliasText)) {
          return false;
        }
        ast.DataType = aliasText;
      } else {
        return false;
      }
    }
    ast.SetColumnKind(ColumnExpressionType.Standard);
    ast.EndOffset = Token.EndOffset;
    return true;
  }

    // ported from AlterStatementParser (AlterStatementParser.SelectList.cs)
  /// <summary>
  /// Reads one sequence option. The item kind records which clause was seen, and the value goes to
  /// a property chosen per clause: START WITH to Increment, RESTART WITH to CacheSize, INCREMENT BY
  /// to StartValue, MINVALUE to MaxValue, MAXVALUE to MinValue and CACHE to CycleOption. Readers of
  /// the node must go by this mapping.
  /// </summary>
  private bool ParseSequenceOption(out SequenceOptions ast) {
    ast = new SequenceOptions(LookAheadToken.TextRange);
    switch (GetLookAheadTokenKind()) {
      case TokenId.Start:
        Advance();
        // START needs WITH, and INCREMENT needs BY, before the item kind is set, so a missing word
        // fails with the kind still unset.
        if (!TryConsumeToken(TokenId.With)) {
          return false;
        }
        ast.SetItemKind(SequenceItemType.StartWith);
        if (!ParseBooleanExpression(out SqlExpression expr)) {
          return false;
        }
        ast.Increment = expr;
        break;
      case TokenId.Restart:
        Advance();
        ast.SetItemKind(SequenceItemType.Restart);
        // A bare RESTART is complete; only RESTART WITH carries a value, so CacheSize stays unset
        // for a bare RESTART.
        if (GetLookAheadTokenKind() == TokenId.With) {
          Advance();
          if (!ParseBooleanExpression(out SqlExpression expr2)) {
            return false;
          }
          ast.CacheSize = expr2;
        }
        break;
      case TokenId.Increment:
        Advance();
        if (!TryConsumeToken(TokenId.By)) {
          return false;
        }
        ast.SetItemKind(SequenceItemType.Increment);
        if (!ParseBooleanExpression(out SqlExpression expr3)) {
          return false;
        }
        ast.StartValue = expr3;
        break;
      case TokenId.Minvalue:
        Advance();
        ast.SetItemKind(SequenceItemType.MinValue);
        if (!ParseBooleanExpression(out SqlExpression expr4)) {
          return false;
        }
        ast.MaxValue = expr4;
        break;
      case TokenId.Maxvalue:
        Advance();
        ast.SetItemKind(SequenceItemType.MaxValue);
        if (!ParseBooleanExpression(out SqlExpression expr5)) {
          return false;
        }
        ast.MinValue = expr5;
        break;
      case TokenId.Cycle:
        Advance();
        ast.SetItemKind(SequenceItemType.Cycle);
        break;
      case TokenId.Cache:
        Advance();
        ast.SetItemKind(SequenceItemType.Cache);
        // CACHE takes a size only when the next token can start an expression, using the same test
        // as ParseColumnDefinition. CACHE 50 stores 50, and a bare CACHE stores nothing.
        if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall()) {
          if (!ParseBooleanExpression(out SqlExpression expr6)) {
            return false;
          }
          ast.CycleOption = expr6;
        }
        break;
      // NO must be followed by MINVALUE, MAXVALUE, CACHE or CYCLE, each of which gives its own
      // negated item kind with no value. NO START, for example, fails.
      case TokenId.No:
        Advance();
        switch (GetLookAheadTokenKind()) {
          case TokenId.Minvalue:
            Advance();
            ast.SetItemKind(SequenceItemType.NoMinValue);
            break;
          case TokenId.Cache:
            Advance();
            ast.SetItemKind(SequenceItemType.NoCache);
            break;
          case TokenId.Maxvalue:
            Advance();
            ast.SetItemKind(SequenceItemType.NoMaxValue);
            break;
          case TokenId.Cycle:
            Advance();
            ast.SetItemKind(SequenceItemType.NoCycle);
            break;
          default:
            return false;
        }
        break;
      default:
        return false;
    }
    ast.EndOffset = Token.EndOffset;
    return true;
  }

    // ported from AlterStatementParser (AlterStatementParser.SelectList.cs)
  /// <summary>
  /// Reads one index option in the form NAME = value. Five options take ON or OFF through
  /// ParseOnOffOption, each stored in its own slot: ALLOW_ROW_LOCKS in SecondOption,
  /// ALLOW_PAGE_LOCKS in FirstOption, IGNORE_DUP_KEY in ThirdOption, OPTIMIZE_FOR_SEQUENTIAL_KEY in
  /// FourthOption and STATISTICS_NORECOMPUTE in FifthOption. COMPRESSION_DELAY takes a number
  /// instead.
  /// </summary>
  private bool ParseIndexOption(out SetIndexOptionsNode ast) {
    ast = new SetIndexOptionsNode(LookAheadToken.TextRange);
    switch (GetLookAheadTokenKind()) {
      case TokenId.Allow_Row_Locks:
        Advance();
        ast.SetOptionType(SetIndexOptionType.AllowRowLocks);
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        if (!ParseOnOffOption(out OnOffOptionNode val)) {
          return false;
        }
        ast.SecondOption = val;
        break;
      case TokenId.Allow_Page_Locks:
        Advance();
        ast.SetOptionType(SetIndexOptionType.AllowPageLocks);
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        if (!ParseOnOffOption(out OnOffOptionNode val2)) {
          return false;
        }
        ast.FirstOption = val2;
        break;
      case TokenId.Optimize_For_Sequential_Key:
        Advance();
        ast.SetOptionType(SetIndexOptionType.OptimizeForSequentialKey);
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        if (!ParseOnOffOption(out OnOffOptionNode val3)) {
          return false;
        }
        ast.FourthOption = val3;
        break;
      case TokenId.Ignore_Dup_Key:
        Advance();
        ast.SetOptionType(SetIndexOptionType.IgnoreDupKey);
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        if (!ParseOnOffOption(out OnOffOptionNode val4)) {
          return false;
        }
        ast.ThirdOption = val4;
        break;
      case TokenId.Statistics_Norecompute:
        Advance();
        ast.SetOptionType(SetIndexOptionType.StatisticsNoRecompute);
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        if (!ParseOnOffOption(out OnOffOptionNode val5)) {
          return false;
        }
        ast.FifthOption = val5;
        break;
      case TokenId.Compression_Delay:
        Advance();
        ast.SetOptionType(SetIndexOptionType.CompressionDelay);
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        // ParseKeyword reads the delay value into IndexTarget, so COMPRESSION_DELAY = 10 MINUTES
        // keeps 10. MINUTES is skipped without being stored, so the node without it differs only
        // in its end offset.
        if (!ParseTokenValue(out NumericLiteral num)) {
          return false;
        }
        ast.IndexTarget = num;
        // optional unit
        if (GetLookAheadTokenKind() == TokenId.Minutes) {
          Advance();
        }
        break;
      default:
        return false;
    }
    ast.EndOffset = Token.EndOffset;
    return true;
  }

    // ported from AlterStatementParser (AlterStatementParser.SelectList.cs)
  /// <summary>
  /// Skips the leading keyword unchecked, then requires a second token listed in
  /// CursorOptionTokens; that token is consumed but not stored. An optional name may follow: an
  /// identifier goes through ParseIdentifier2, a local variable goes through ParseTextKeyword, and
  /// either one ends up in Child.
  /// </summary>
  private bool ParseSaveStatement(out SingleChildStatement5 ast) {
    ast = new SingleChildStatement5(LookAheadToken.TextRange);
    Advance();
    // The table is indexed by token id, and a non-zero entry marks the token as allowed here. A
    // zero entry makes the option fail after the first token has already been consumed.
    if (CursorOptionTokens[(int)LookAheadToken.Id] != 0) {
      Advance();
    } else {
      return false;
    }
    // When both tests hold, the identifier path wins. Only a LocalVar token that is not an
    // identifier takes the ParseTextKeyword path.
    if (GetLookAheadTokenKind() == TokenId.LocalVar || AheadIsIdentifier()) {
      if (AheadIsIdentifier()) {
        if (!ParseIdentifier2(out SimpleName ident)) {
          return false;
        }
        ast.Child = ident;
      } else {
        if (!ParseTextKeyword(out SimpleName localVar)) {
          return false;
        }
        ast.Child = localVar;
      }
    }
    ast.EndOffset = Token.EndOffset;
    return true;
  }

    // ported from AlterStatementParser (AlterStatementParser.GroupByAndInsert.cs)
    /// <summary>
    /// Consumes any next token as a SimpleName carrying its text and range. It never fails, so the
    /// kind check belongs to the caller.
    /// </summary>
    private bool ParseTextKeyword(out SimpleName result)
    {
        Advance();
        result = new SimpleName(TokenText, Token.TextRange);
        result.EndOffset = Token.EndOffset;

        return true;
    }

    // ported from AlterStatementParser2 (AlterStatementParser2.AuditAndBackupOptions.cs)
	/// <summary>
	/// Consumes whatever token is next, with no check, and wraps it as a pass-through statement one
	/// token long. It always returns true, so the caller must ensure a token exists.
	/// </summary>
	private bool ParseGoStatement(out PassThroughStatement node)
	{
		node = new PassThroughStatement(LookAheadToken.TextRange);
		Advance();
		node.EndOffset = Token.EndOffset;
		return true;
	}

    // ported from AlterStatementParser2 (AlterStatementParser2.AuditAndBackupOptions.cs)
	/// <summary>
	/// Like ParseAnyToken, this consumes one token unconditionally and always succeeds, but wraps
	/// it as a PlainStatement2.
	/// </summary>
	private bool ParseBreakStatement(out PlainStatement2 node)
	{
		node = new PlainStatement2(LookAheadToken.TextRange);
		Advance();
		node.EndOffset = Token.EndOffset;
		return true;
	}

    // ported from AlterStatementParser2 (AlterStatementParser2.AuditAndBackupOptions.cs)
	/// <summary>
	/// Parses BULK INSERT target FROM 'source' followed by an optional WITH (item, item, …). For
	/// example, BULK INSERT dbo.t FROM 'f.csv' WITH (a, b) sets Head to the multi-part name, sets
	/// Tail to the string literal and adds two entries to Items.
	/// </summary>
	private bool ParseBulkInsertStatement(out BulkInsertStatement2 node)
	{
		node = new BulkInsertStatement2(LookAheadToken.TextRange);
		// The leading keyword is consumed unchecked. The caller must have matched it before
		// calling.
		Advance();
		if (!TryConsumeToken(TokenId.Insert))
			return false;
		FullyQualifiedNameNode name;
		if (!ParseMultipartName(out name))
			return false;
		node.Head = name;
		if (!TryConsumeToken(TokenId.From))
			return false;
		QuotedStringLiteral source;
		if (!ParseStringLiteralOperand(out source))
			return false;
		node.Tail = source;
		// WITH is optional, but once present the parentheses and at least one item are required.
		// An empty list or a missing ')' fails.
		if (GetLookAheadTokenKind() == TokenId.With)
		{
			Advance();
			if (!TryConsumeToken(TokenId.OpenParen))
				return false;
			BulkInsertStatement item;
			if (!ParseBulkInsertOption(out item))
				return false;
			node.Items.Add(item);
			// Items are separated by commas. A trailing comma fails because ParseBulkInsertOption is
			// called again after each comma.
			while (GetLookAheadTokenKind() == TokenId.Comma)
			{
				Advance();
				BulkInsertStatement next;
				if (!ParseBulkInsertOption(out next))
					return false;
				node.Items.Add(next);
			}
			if (!TryConsumeToken(TokenId.CloseParen))
				return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

    // ported from AlterStatementParser2 (AlterStatementParser2.StatementDispatch.cs)
  /// <summary>
  /// Consumes the next token whatever its kind and wraps its text as a quoted string literal. It
  /// never fails, so the caller must already have checked that a string literal is ahead.
  /// </summary>
  private bool ParseStringLiteralOperand(out QuotedStringLiteral a)
  {
    a = null;
    this.Advance();
    a = new QuotedStringLiteral(this.TokenText, this.Token.TextRange);
    a.EndOffset = this.Token.EndOffset;
    return true;
  }

    // ported from AlterStatementParser2 (AlterStatementParser2.AuditAndBackupOptions.cs)
	/// <summary>
	/// Parses a block: an opening token consumed unchecked, a statement list, then a required END.
	/// The caller is expected to have verified the opening keyword.
	/// </summary>
	private bool ParseBeginEndBlock(out StatementBlock3 node)
	{
		node = new StatementBlock3(LookAheadToken.TextRange);
		Advance();
		List<Statement> stmt;
		if (!ParseStmtBlock(out stmt))
			return false;
		node.Statements.AddRange(stmt);
		// Reaching the end of input before END counts as failure, so an unterminated block is
		// never accepted.
		if (IsAtEnd)
			return false;
		if (!TryConsumeToken(TokenId.End))
			return false;
		node.EndOffset = Token.EndOffset;
		return true;
	}


    // ported from TSqlClauseParser (TSqlClauseParser.TableSources.cs)
    /// <summary>Parses [ FOREIGN KEY ( column [ ,...n ] ) ] REFERENCES table [ ( column [ ,...n ] ) ] [ ON { DELETE | UPDATE } action ]... [ NOT FOR REPLICATION ]</summary>
    private bool ParseForeignKeyConstraint(out ForeignKeyConstraint constraint)
    {
        // The node starts at the lookahead's range. If any step below fails, the method returns
        // false, the partly filled node stays in the out parameter, and the tokens already read
        // stay consumed.
        constraint = new ForeignKeyConstraint(LookAheadToken.TextRange);

        // A column constraint may start at REFERENCES, with no FOREIGN KEY (cols) before it;
        // Columns then stays empty.
        if (GetLookAheadTokenKind() != TokenId.References)
        {
            if (!TryConsumeToken(TokenId.Foreign))
                return false;
            if (!TryConsumeToken(TokenId.Key))
                return false;
            if (!TryConsumeToken(TokenId.OpenParen))
                return false;

            if (!ParseIdentifier2(out var column))
                return false;
            constraint.Columns.Add(column);
            // The local column list needs at least one entry. Each comma must be followed by another
            // name, so a list ending in a comma fails at the next ParseVariableOrIdentifier.
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                if (!TryConsumeToken(TokenId.Comma))
                    return false;
                if (!ParseIdentifier2(out var nextColumn))
                    return false;
                constraint.Columns.Add(nextColumn);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
        }
        if (!TryConsumeToken(TokenId.References))
            return false;

        // The referenced table is parsed as a column reference, so it may be a multi-part name
        // such as dbo.Orders.
        if (!ParseMultipartName(out FullyQualifiedNameNode referencedTable))
            return false;
        constraint.ReferencedTable = referencedTable;

        // [ ( ref_column [ ,...n ] ) ]
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            if (!TryConsumeToken(TokenId.OpenParen))
                return false;
            if (!ParseIdentifier2(out var referencedColumn))
                return false;
            constraint.ReferencedColumns.Add(referencedColumn);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                if (!TryConsumeToken(TokenId.Comma))
                    return false;
                if (!ParseIdentifier2(out var nextReferencedColumn))
                    return false;
                constraint.ReferencedColumns.Add(nextReferencedColumn);
            }
            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
        }

        // [ ON DELETE { NO ACTION | CASCADE | SET NULL | SET DEFAULT } ] [ ON UPDATE { ... } ]
        while (GetLookAheadTokenKind() == TokenId.On)
        {
            if (!TryConsumeToken(TokenId.On))
                return false;

            // The ON keyword is already consumed here. Anything other than DELETE or UPDATE after
            // it fails the whole constraint instead of leaving ON for a caller.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Delete:
                    Advance();
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Cascade:
                            Advance();
                            constraint.SetDeleteAction(ForeignKeyAction.Cascade);
                            break;
                        // SET must be followed by DEFAULT or NULL. For example, ON DELETE SET NULL
                        // consumes three tokens after ON and records SetNull.
                        case TokenId.Set:
                            Advance();
                            switch (GetLookAheadTokenKind())
                            {
                                case TokenId.Default:
                                    Advance();
                                    constraint.SetDeleteAction(ForeignKeyAction.SetDefault);
                                    break;
                                case TokenId.Null:
                                    Advance();
                                    constraint.SetDeleteAction(ForeignKeyAction.SetNull);
                                    break;
                                default:
                                    return false;
                            }
                            break;
                        // NO must be followed by ACTION. NO alone fails.
                        case TokenId.No:
                            Advance();
                            if (!TryConsumeToken(TokenId.Action))
                                return false;
                            constraint.SetDeleteAction(ForeignKeyAction.NoAction);
                            break;
                        default:
                            return false;
                    }
                    break;
                // Mirrors the DELETE branch token for token, but stores the result through
                // SetUpdateAction.
                case TokenId.Update:
                    Advance();
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Cascade:
                            Advance();
                            constraint.SetUpdateAction(ForeignKeyAction.Cascade);
                            break;
                        case TokenId.Set:
                            Advance();
                            switch (GetLookAheadTokenKind())
                            {
                                case TokenId.Default:
                                    Advance();
                                    constraint.SetUpdateAction(ForeignKeyAction.SetDefault);
                                    break;
                                case TokenId.Null:
                                    Advance();
                                    constraint.SetUpdateAction(ForeignKeyAction.SetNull);
                                    break;
                                default:
                                    return false;
                            }
                            break;
                        case TokenId.No:
                            Advance();
                            if (!TryConsumeToken(TokenId.Action))
                                return false;
                            constraint.SetUpdateAction(ForeignKeyAction.NoAction);
                            break;
                        default:
                            return false;
                    }
                    break;
                default:
                    return false;
            }
        }

        // [ NOT FOR REPLICATION ]
        if (GetLookAheadTokenKind() == TokenId.Not)
        {
            if (!TryConsumeToken(TokenId.Not))
                return false;
            if (!TryConsumeToken(TokenId.For))
                return false;
            if (!TryConsumeToken(TokenId.Replication))
                return false;
            constraint.SetNotForReplication(true);
        }

        // Token is the last consumed token at this point, so the node ends after the final keyword
        // or parenthesis that was read.
        constraint.EndOffset = Token.EndOffset;
        return true;
    }



    // ported from AlterStatementParser (AlterStatementParser.SelectList.cs)
  /// <summary>
  /// Skips the CASE keyword unchecked and reads the searched form: at least one WHEN ... THEN pair,
  /// an optional ELSE and the closing END. Conditions go to Items and results go to OtherItems, so
  /// the two lists always have equal length and index i of one pairs with index i of the other. For
  /// CASE WHEN a THEN 1 WHEN b THEN 2 ELSE 3 END, Items is [a, b], OtherItems is [1, 2] and
  /// LeadItem is 3.
  /// </summary>
  private bool ParseCaseExpression(out ClauseListNode4 ast) {
    ast = new ClauseListNode4(LookAheadToken.TextRange);
    Advance();
    // WHEN must directly follow the skipped keyword, so a CASE with an input expression before its
    // first WHEN fails here.
    if (!TryConsumeToken(TokenId.When)) {
      return false;
    }
    if (!ParseBooleanExpression(out SqlExpression expr)) {
      return false;
    }
    ast.Items.Add(expr);
    if (!TryConsumeToken(TokenId.Then)) {
      return false;
    }
    if (!ParseBooleanExpression(out SqlExpression expr2)) {
      return false;
    }
    ast.OtherItems.Add(expr2);
    while (GetLookAheadTokenKind() == TokenId.When) {
      Advance();
      if (!ParseBooleanExpression(out SqlExpression expr3)) {
        return false;
      }
      ast.Items.Add(expr3);
      if (!TryConsumeToken(TokenId.Then)) {
        return false;
      }
      if (!ParseBooleanExpression(out SqlExpression expr4)) {
        return false;
      }
      ast.OtherItems.Add(expr4);
    }
    // Without ELSE, LeadItem is left unset.
    if (GetLookAheadTokenKind() == TokenId.Else) {
      Advance();
      if (!ParseBooleanExpression(out SqlExpression expr5)) {
        return false;
      }
      ast.LeadItem = expr5;
    }
    if (!TryConsumeToken(TokenId.End)) {
      return false;
    }
    ast.EndOffset = Token.EndOffset;
    return true;
  }


    // ported from AlterStatementParser (AlterStatementParser.QueryHints.cs)
    private bool ParseBeginDistributedStatement(out PrintStatement result)
    {
        var token = LookAheadToken;
        // Consumes the leading keyword and then an optional TRAN or TRANSACTION. A name is looked
        // for only after one of those two words, so a name directly after the first keyword is not
        // consumed here.
        result = new PrintStatement(token.TextRange);
        Advance();
        var transactionKeyword = GetLookAheadTokenKind();
        bool hasTransactionKeyword;
        if (transactionKeyword == TokenId.Tran || transactionKeyword == TokenId.Transaction)
            hasTransactionKeyword = true;
        else
            hasTransactionKeyword = false;
        if (hasTransactionKeyword)
        {
            token = LookAheadToken;
            // TransactionKeywordTokens is indexed by the token id, and the word is consumed only
            // when its entry is nonzero. Otherwise the method fails without consuming the word.
            if (TransactionKeywordTokens[(int)token.Id] != 0)
                Advance();
            else
                return false;
            token = LookAheadToken;
            // A name is taken only when TransactionNameStartTokens marks the token and the tokens ahead are
            // not a name followed by a colon. For a leading keyword followed by TRAN t1, t1 is
            // stored in Expression.
            if (TransactionNameStartTokens[(int)token.Id] != 0 && !AheadIsNameAndColon())
            {
                SimpleName transactionName;
                if (!ParseVariableReference(out transactionName))
                    return false;
                result.Expression = transactionName;
            }
        }
        var statement = result;
        token = Token;
        statement.EndOffset = token.EndOffset;
        return true;
    }


    // ported from AlterStatementParser (Semantic.Statements.cs)
    /// <summary>
    /// Consumes the leading keyword, then dispatches on the next token. MASTER and SYMMETRIC go to
    /// their own parsers, which are entered with the cursor still on that keyword. Anything else is
    /// handed to ParseSecurityStatement when the token is marked in SecurityNameStartTokens or is
    /// an identifier.
    /// </summary>
    private bool ParseOpenStatement(out Statement stmt)
    {
        stmt = null;

        Advance();

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Master:
                if (!ParseMasterKeyStatement(out MasterKeyStatement masterKey))
                {
                    return false;
                }

                stmt = masterKey;
                break;
            case TokenId.Symmetric:
                if (!ParseOpenSymmetricKey(out DecryptionClauseStatement symmetricKey))
                {
                    return false;
                }

                stmt = symmetricKey;
                break;
            default:
                // SecurityNameStartTokens is indexed by token id; a nonzero entry marks a token
                // that may begin a security name, and those are checked alongside plain
                // identifiers.
                if (SecurityNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
                {
                    if (!ParseSecurityStatement(out NegatableStatement security))
                    {
                        return false;
                    }

                    stmt = security;
                }
                else
                {
                    return false;
                }

                break;
        }

        // Every path that reaches this line has assigned stmt, so it is non-null here.
        stmt.EndOffset = Token.EndOffset;

        return true;
    }

    // ported from AlterStatementParser (Semantic.Statements.cs)
    /// <summary>
    /// Parses an optional GLOBAL followed by a name, which can be an identifier, a LocalVar token
    /// or a TempVar token. The name is stored in Body, and GLOBAL is recorded through
    /// SetNegated(true).
    /// </summary>
    private bool ParseSecurityStatement(out NegatableStatement ns)
    {
        ns = new NegatableStatement(LookAheadToken.TextRange);

        if (GetLookAheadTokenKind() == TokenId.Global)
        {
            Advance();
            ns.SetNegated(true);
        }

        // Identifiers are tried before the switch, so the LocalVar and TempVar cases only apply to
        // tokens that AheadIsIdentifier rejects.
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier2(out SimpleName name))
            {
                return false;
            }

            ns.Body = name;
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                    if (!ParseTextKeyword(out SimpleName variable))
                    {
                        return false;
                    }

                    ns.Body = variable;
                    break;
                case TokenId.TempVar:
                    Advance();
                    // A TempVar token is consumed and wrapped in a SimpleName from its text and
                    // range, without a separate parser.
                    ns.Body = new SimpleName(TokenText, Token.TextRange);
                    break;
                default:
                    return false;
            }
        }

        ns.EndOffset = Token.EndOffset;

        return true;
    }

    // ported from AlterStatementParser2 (AlterStatementParser2.AuditAndBackupOptions.cs)
    /// <summary>
    /// A niladic system value written as a keyword (CURRENT_TIMESTAMP, CURRENT_USER, USER,
    /// SYSTEM_USER, SESSION_USER) or a variable, its token kept as the name in Inner9.
    /// </summary>
    private bool ParseSystemFunctionValue(out WrappedExpressionNode node)
    {
        node = new WrappedExpressionNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.User:
            case TokenId.System_User:
            case TokenId.Session_User:
            case TokenId.LocalVar:
                Advance();
                node.Inner9 = SimpleName.ReadIdentifier(this);
                break;
            default:
                return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }
}
