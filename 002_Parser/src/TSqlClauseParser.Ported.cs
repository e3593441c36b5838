/*
 * Parse methods the Synapse parser calls and read as text before, taken from the sibling parser
 * classes that hold them (mostly the SQL Server parser, AlterStatementParser) and adapted to this
 * class's names and nodes; each notes where it comes from and, where the sibling's name differs,
 * under which name it stands there. They replace the text readers of the same names
 * (TSqlClauseParser.Clauses.cs, the base's TSqlSemanticLookahead.Shared.cs and .Statements.cs).
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class TSqlClauseParser
{
    /// <summary>External table options: the reject options (REJECT_TYPE, REJECT_VALUE, REJECT_SAMPLE_VALUE, REJECTED_ROW_LOCATION).</summary>
    private static readonly byte[] RejectOptionTokens = TokenSet(
        TokenId.Reject_Type, TokenId.Reject_Value, TokenId.Reject_Sample_Value, TokenId.Rejected_Row_Location);

    // from AlterStatementParser (AlterStatementParser.SelectList.cs, ParseWindowFrame)
  /// <summary>
  /// Reads the ROWS or RANGE keyword and records which one it was, then hands the bounds to
  /// ParseWindowFrameExtent, whose result becomes BoundValue. Any other leading token fails without
  /// consuming anything.
  /// </summary>
  private bool ParseWindowFrameClause(out RowRangeClause ast) {
    ast = new RowRangeClause(LookAheadToken.TextRange);
    switch (GetLookAheadTokenKind()) {
      case TokenId.Range:
        Advance();
        ast.SetRangeType(RowRangeClauseType.Range);
        break;
      case TokenId.Rows:
        Advance();
        ast.SetRangeType(RowRangeClauseType.Rows);
        break;
      default:
        return false;
    }
    if (!ParseWindowFrameExtent(out WindowFrameExtent extent)) {
      return false;
    }
    ast.BoundValue = extent;
    ast.EndOffset = Token.EndOffset;
    return true;
  }

    // from AlterStatementParser (AlterStatementParser.SelectList.cs)
  /// <summary>
  /// Dispatches on the lookahead keyword without consuming it, which leaves the keyword for the
  /// chosen sub-parser. Each function kind stores its result in a different property: DataType for
  /// OPENROWSET, Argument for OPENQUERY and Mode for OPENDATASOURCE. The type set alongside tells
  /// consumers which property is filled.
  /// </summary>
  private bool ParseRowsetFunction(out RowsetFunctionNode ast) {
    ast = new RowsetFunctionNode(LookAheadToken.TextRange);
    switch (GetLookAheadTokenKind()) {
      case TokenId.Openrowset:
        if (!ParseBulkInsertSource(out ScriptBlockNode openRowset)) {
          return false;
        }
        ast.DataType = openRowset;
        ast.SetRowsetFunctionType(RowsetFunctionLimitedType.OpenRowset);
        break;
      case TokenId.Openquery:
        if (!ParseParenthesizedPair(out PairedClauseNode openQuery)) {
          return false;
        }
        ast.Argument = openQuery;
        ast.SetRowsetFunctionType(RowsetFunctionLimitedType.OpenQuery);
        break;
      case TokenId.Opendatasource:
        if (!ParseOpenDataSource(out ComparisonNode openDataSource)) {
          return false;
        }
        ast.Mode = openDataSource;
        ast.SetRowsetFunctionType(RowsetFunctionLimitedType.OpenDataSource);
        break;
      default:
        return false;
    }
    ast.EndOffset = Token.EndOffset;
    return true;
  }

    // from AlterStatementParser (AlterStatementParser.SelectList.cs)
  /// <summary>
  /// Reads a column name, a data type, an optional COLLATE name and an optional trailing
  /// expression. The name lands in FirstOperand, the type in Separator, the collation in
  /// SecondOperand and the expression in Trailer. Only the name and the type are required.
  /// </summary>
  private bool ParseColumnDefinition(out ExpressionQuadNode ast) {
    ast = new ExpressionQuadNode(LookAheadToken.TextRange);
    if (!ParseObjectNameToken(out SimpleName name)) {
      return false;
    }
    ast.FirstOperand = name;
    if (!ParseDataType(out DataTypeReference dataType)) {
      return false;
    }
    ast.Separator = dataType;
    if (GetLookAheadTokenKind() == TokenId.Collate) {
      Advance();
      if (!ParseObjectNameToken(out SimpleName collation)) {
        return false;
      }
      ast.SecondOperand = collation;
    }
    // The trailing expression is parsed only when the lookahead could begin one, meaning a token
    // marked in ExpressionStartTokens or a token that satisfies any of the five predicates.
    // Otherwise the definition ends after the type or collation without error, and a following
    // comma or closing parenthesis is left for the caller.
    if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall()) {
      if (!ParseOrExpression(out SqlExpression expr)) {
        return false;
      }
      ast.Trailer = expr;
    }
    ast.EndOffset = Token.EndOffset;
    return true;
  }

    // from AlterStatementParser (AlterStatementParser.ForClauseAndFullText.cs)
    /// <summary>
    /// Reads a column name, a data type, an optional COLLATE name and an optional NULL or NOT NULL
    /// marker, in that fixed order. It returns false on the first missing part. The node is already
    /// assigned at that point, so callers must go by the return value rather than by the node.
    /// </summary>
    private bool ParseColumnDefinition(out ColumnDefinitionNode7 node)
    {
        // The node is created with the range of the token about to be read, before any checks, so
        // even a failed call hands back a non-null node.
        node = new ColumnDefinitionNode7(LookAheadToken.TextRange);

        SimpleName column;

        if (!ParseObjectNameToken(out column))
        {
            return false;
        }

        node.Column = column;

        DataTypeReference dataType;

        if (!ParseDataType(out dataType))
        {
            return false;
        }

        // The parsed data type is kept in DefaultValue, and later readers of this node find it
        // there.
        node.DefaultValue = dataType;

        // COLLATE is optional, but once it is seen a name must follow or the whole definition
        // fails.
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance();

            SimpleName collation;

            if (!ParseObjectNameToken(out collation))
            {
                return false;
            }

            node.Extra = collation;
        }

        // Only one nullability marker is read. Any other token leaves the nullable flag untouched
        // and ends the definition.
        switch (GetLookAheadTokenKind())
        {
            // NOT commits the parser: with no NULL after it the method fails, and the NOT token
            // stays consumed.
            case TokenId.Not:
                Advance();

                if (!TryConsumeToken(TokenId.Null))
                {
                    return false;
                }

                node.SetNullable(true);
                break;

            case TokenId.Null:
                Advance();
                node.SetNullable(false);
                break;
        }

        // Token is the last consumed token, so the range ends at the data type, collation or
        // nullability marker, whichever came last.
        node.EndOffset = Token.EndOffset;
        return true;
    }

    // from AlterStatementParser (AlterStatementParser.SelectList.cs)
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
        // ParseIdentifierToken reads the delay value into IndexTarget, so COMPRESSION_DELAY = 10 MINUTES
        // keeps 10. MINUTES is skipped without being stored, so the node without it differs only
        // in its end offset.
        if (!ParseIdentifierToken(out NumericLiteral num)) {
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

    // from AlterStatementParser (AlterStatementParser.ForClauseAndFullText.cs)
    /// <summary>
    /// Skips the function keyword, then reads "( columns , expression [, LANGUAGE expression] )".
    /// Columns are a parenthesised list of multi-part names, a single name, or '*', and
    /// SetFreeTextType records which form was used.
    /// </summary>
    private bool ParseFreeTextFunction(out FreeTextFunctionNode node)
    {
        node = new FreeTextFunctionNode(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        FullyQualifiedNameNode column;

        // A '(' right after the opening one selects the list form, which needs at least one name.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            node.SetFreeTextType(FreeTextFunctionParameterType.ColumnList);

            if (!ParseColumnReference(out column))
            {
                return false;
            }

            node.Items.Add(column);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseColumnReference(out column))
                {
                    return false;
                }

                node.Items.Add(column);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (ColumnReferenceStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            // Reached when ColumnReferenceStartTokens marks the lookahead or the lookahead is an
            // identifier; the single name becomes the only item.
            if (!ParseColumnReference(out column))
            {
                return false;
            }

            node.Items.Add(column);
            node.SetFreeTextType(FreeTextFunctionParameterType.SingleColumn);
        }
        else if (GetLookAheadTokenKind() == TokenId.Multiplication)
        {
            // For '*' no name is added, so Items stays empty and only the Star type shows what was
            // written.
            if (!TryConsumeToken(TokenId.Multiplication))
            {
                return false;
            }

            node.SetFreeTextType(FreeTextFunctionParameterType.Star);
        }
        else
        {
            return false;
        }

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        SqlExpression value;

        if (!ParseOrExpression(out value))
        {
            return false;
        }

        node.Primary = value;

        // A second comma must introduce LANGUAGE, and any other token fails. The language
        // expression goes to Secondary, beside the search expression in Primary.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Language))
            {
                return false;
            }

            SqlExpression language;

            if (!ParseOrExpression(out language))
            {
                return false;
            }

            node.Secondary = language;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    // from AlterStatementParser (AlterStatementParser.ForClauseAndFullText.cs)
    /// <summary>
    /// Skips the function keyword, then reads "( table , columns , source key [, LANGUAGE
    /// expression [, expression] | , expression] )". Columns are parsed with ParseSelectElement,
    /// either as a parenthesised list or as one element.
    /// </summary>
    private bool ParseSemanticTableFunction(out TableOptionsNode3 node)
    {
        node = new TableOptionsNode3(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        FullyQualifiedNameNode table;

        if (!ParseColumnReference(out table))
        {
            return false;
        }

        node.Table = table;

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        AssignmentNode2 column;

        // A '(' right after the comma selects the list form. Its elements are read until no comma
        // follows, and ')' then closes the list.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (!ParseSelectElement(out column))
            {
                return false;
            }

            node.Items.Add(column);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseSelectElement(out column))
                {
                    return false;
                }

                node.Items.Add(column);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsNamedArgument() || AheadIsCompoundAssignment() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            // The single-element lookahead test also admits named arguments and compound
            // assignments, which the argument test in ParseParenthesizedArgument does not.
            if (!ParseSelectElement(out column))
            {
                return false;
            }

            node.Items.Add(column);
        }
        else
        {
            return false;
        }

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        SqlExpression sourceKey;

        if (!ParseOrExpression(out sourceKey))
        {
            return false;
        }

        node.FirstBound = sourceKey;

        // After the source key, an optional comma introduces either LANGUAGE with an expression
        // and an optional further ", expression", or an expression directly. Both paths put the
        // last value in ThirdBound. For example, ", LANGUAGE @l, 5)" sets SecondBound to @l and
        // ThirdBound to 5, while ", 5)" sets only ThirdBound.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (GetLookAheadTokenKind() == TokenId.Language)
            {
                Advance();

                SqlExpression language;

                if (!ParseOrExpression(out language))
                {
                    return false;
                }

                node.SecondBound = language;

                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    SqlExpression lastValue;

                    if (!ParseOrExpression(out lastValue))
                    {
                        return false;
                    }

                    node.ThirdBound = lastValue;
                }
            }
            else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
            {
                // Without LANGUAGE, the comma must be followed by something the lookahead checks
                // accept as an expression start.
                SqlExpression lastValue;

                if (!ParseOrExpression(out lastValue))
                {
                    return false;
                }

                node.ThirdBound = lastValue;
            }
            else
            {
                return false;
            }
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    // from AlterStatementParser (AlterStatementParser.ForClauseAndFullText.cs)
    /// <summary>
    /// Parses CONTAINSTABLE or FREETEXTTABLE as "( table , columns , search condition [, LANGUAGE
    /// expression] [, expression] )" followed by an optional alias. The function kind is set first.
    /// The column part accepts a parenthesised list or one name, and ColumnReferenceStartTokens or the
    /// identifier check decides the single-name case.
    /// </summary>
    private bool ParseFullTextTableFunction(out FullTextSearchNode node)
    {
        node = new FullTextSearchNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Containstable:
                Advance();
                node.SetFunctionType(FullTextSearchFunctionType.ContainsTable);
                break;

            case TokenId.Freetexttable:
                Advance();
                node.SetFunctionType(FullTextSearchFunctionType.FreeTextTable);
                break;

            default:
                return false;
        }

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        FullyQualifiedNameNode table;

        if (!ParseColumnReference(out table))
        {
            return false;
        }

        node.Language = table;

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        FullyQualifiedNameNode column;

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (!ParseColumnReference(out column))
            {
                return false;
            }

            node.Columns.Add(column);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseColumnReference(out column))
                {
                    return false;
                }

                node.Columns.Add(column);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (ColumnReferenceStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseColumnReference(out column))
            {
                return false;
            }

            node.Columns.Add(column);
        }
        else
        {
            return false;
        }

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        SqlExpression searchCondition;

        if (!ParseOrExpression(out searchCondition))
        {
            return false;
        }

        node.SearchKey = searchCondition;

        // The first comma after the search condition must introduce LANGUAGE, so a final value is
        // read only when a language argument comes before it. For example, ", LANGUAGE @l, 10)"
        // stores @l in SearchValue and 10 in Options, while ", 10)" fails.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Language))
            {
                return false;
            }

            SqlExpression language;

            if (!ParseOrExpression(out language))
            {
                return false;
            }

            node.SearchValue = language;
        }

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            SqlExpression topCount;

            if (!ParseOrExpression(out topCount))
            {
                return false;
            }

            node.Options = topCount;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // AheadIsAliasName decides whether an alias follows. AS is optional, and the alias name is
        // kept in Query.
        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }

            SimpleName alias;

            if (!ParseObjectNameToken(out alias))
            {
                return false;
            }

            node.Query = alias;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    // from AlterStatementParser (AlterStatementParser.SelectList.cs)
  /// <summary>
  /// Parses a rowset function, then an optional alias, then an optional parenthesised column-alias
  /// list that is looked for only when an alias is present. For OPENQUERY(...) AS q (c1, c2) the
  /// function goes to KeyTarget, q goes to Header, and c1 and c2 go to Items. Without an alias the
  /// column list is never looked for.
  /// </summary>
  private bool ParseRowsetTableSource(out CompoundNode ast) {
    ast = new CompoundNode(LookAheadToken.TextRange);
    if (!ParseRowsetFunction(out RowsetFunctionNode function)) {
      return false;
    }
    ast.KeyTarget = function;
    if (AheadIsAliasName()) {
      // AS is optional before the alias, so OPENQUERY(...) q and OPENQUERY(...) AS q give the same
      // Header.
      if (GetLookAheadTokenKind() == TokenId.As) {
        Advance();
      }
      if (AheadIsIdentifier()) {
        if (!ParseObjectNameToken(out SimpleName ident)) {
          return false;
        }
        ast.Header = ident;
      } else if (GetLookAheadTokenKind() == TokenId.TempVar) {
        if (!ParseIdentifier(out SimpleName tempVar)) {
          return false;
        }
        ast.Header = tempVar;
      } else {
        // Reaching this branch means AheadIsAliasName held, and AS may already have been consumed,
        // but no name followed, so the whole table source fails.
        return false;
      }
      if (GetLookAheadTokenKind() == TokenId.OpenParen) {
        Advance();
        if (!ParseObjectNameToken(out SimpleName column)) {
          return false;
        }
        ast.Items.Add(column);
        while (GetLookAheadTokenKind() == TokenId.Comma) {
          Advance();
          if (!ParseObjectNameToken(out SimpleName column2)) {
            return false;
          }
          ast.Items.Add(column2);
        }
        if (!TryConsumeToken(TokenId.CloseParen)) {
          return false;
        }
      }
    }
    // Without an alias this ends the node at the rowset function's last token.
    ast.EndOffset = Token.EndOffset;
    return true;
  }

    // from AlterStatementParser (AlterStatementParser.ForClauseAndFullText.cs)
    /// <summary>
    /// Skips the current token, then reads "( option [, option]... )". At least one option is
    /// required, so "()" fails on the first ParseExternalTableOption call.
    /// </summary>
    private bool ParseExternalTableOptions(out ItemListNode10 node)
    {
        // The node is created before Advance, so its range starts at the skipped keyword.
        node = new ItemListNode10(LookAheadToken.TextRange);

        // The leading keyword is taken without a check, so callers must call this only when that
        // keyword is the lookahead.
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        ExternalTableStatement tableOption;

        if (!ParseExternalTableOption(out tableOption))
        {
            return false;
        }

        node.Items.Add(tableOption);

        // Commas between plain options are consumed here, while commas between reject options are
        // consumed inside ParseExternalTableOption, so one list item may hold several reject
        // clauses.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseExternalTableOption(out tableOption))
            {
                return false;
            }

            node.Items.Add(tableOption);
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    // from AlterStatementParser (AlterStatementParser.ForClauseAndFullText.cs)
    /// <summary>
    /// Reads one option inside an external table's option list. DATA_SOURCE and FILE_FORMAT take "=
    /// identifier" and LOCATION takes "= string literal". Any token marked in RejectOptionTokens
    /// starts a run of comma-separated reject options, all collected into this one node.
    /// </summary>
    private bool ParseExternalTableOption(out ExternalTableStatement node)
    {
        node = new ExternalTableStatement(LookAheadToken.TextRange);

        // Each named branch records its kind with SetOption before checking '=', so a failed call
        // still carries the option kind that was recognised.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Data_Source:
                Advance();

                node.SetOption(ExternalTableOptionType.DataSource);

                // '=' is required between keyword and value in every branch; without it the call
                // fails with the keyword already consumed.
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                SimpleName dataSource;

                if (!ParseObjectNameToken(out dataSource))
                {
                    return false;
                }

                node.Location = dataSource;
                break;
            case TokenId.File_Format:
                Advance();

                node.SetOption(ExternalTableOptionType.FileFormat);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                SimpleName fileFormat;

                if (!ParseObjectNameToken(out fileFormat))
                {
                    return false;
                }

                node.FileFormat = fileFormat;
                break;
            case TokenId.Location:
                Advance();

                node.SetOption(ExternalTableOptionType.Location);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                QuotedStringLiteral location;

                if (!ParseStringOperand(out location))
                {
                    return false;
                }

                node.DataSource = location;
                break;
            default:
                {
                    // RejectOptionTokens is a table indexed by token id. A zero entry means the
                    // token cannot open a reject option, and the call fails without consuming
                    // anything.
                    if (RejectOptionTokens[(int)LookAheadToken.Id] == 0)
                    {
                        return false;
                    }

                    RejectClause rejectOption;

                    if (!ParseRejectOption(out rejectOption))
                    {
                        return false;
                    }

                    node.Options.Add(rejectOption);
                    node.SetOption(ExternalTableOptionType.RejectOption);

                    // This loop takes every following comma, so reject options must be the last
                    // entries of the list. A comma followed by, say, LOCATION is handed to
                    // ParseRejectOption, which returns false. For example, "REJECT_TYPE = VALUE,
                    // REJECT_VALUE = 5" yields one node with two entries in Options.
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseRejectOption(out rejectOption))
                        {
                            return false;
                        }

                        node.Options.Add(rejectOption);
                    }

                    break;
                }
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    // from AlterStatementParser (AlterStatementParser.ForClauseAndFullText.cs)
    /// <summary>
    /// Reads one "keyword = value" reject setting. REJECT_TYPE accepts only PERCENTAGE or VALUE,
    /// REJECT_VALUE and REJECT_SAMPLE_VALUE take a full expression via ParseOrExpression, and
    /// REJECTED_ROW_LOCATION takes a string literal. Any other leading token fails before anything
    /// is consumed.
    /// </summary>
    private bool ParseRejectOption(out RejectClause node)
    {
        node = new RejectClause(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Reject_Type:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // Any word other than PERCENTAGE or VALUE after '=' fails, with REJECT_TYPE and
                // '=' already consumed.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Percentage:
                        Advance();
                        node.SetRejectType(RejectTypeType.Percentage);
                        break;

                    case TokenId.Value:
                        Advance();
                        node.SetRejectType(RejectTypeType.Value);
                        break;

                    default:
                        return false;
                }

                break;
            case TokenId.Reject_Value:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                SqlExpression rejectValue;

                if (!ParseOrExpression(out rejectValue))
                {
                    return false;
                }

                // REJECT_VALUE fills Secondary while REJECT_SAMPLE_VALUE fills Primary. Each
                // clause holds only the one setting its keyword introduced.
                node.Secondary = rejectValue;
                break;

            case TokenId.Reject_Sample_Value:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                SqlExpression sampleValue;

                if (!ParseOrExpression(out sampleValue))
                {
                    return false;
                }

                node.Primary = sampleValue;
                break;

            case TokenId.Rejected_Row_Location:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                QuotedStringLiteral rowLocation;

                if (!ParseStringOperand(out rowLocation))
                {
                    return false;
                }

                node.Option = rowLocation;
                break;

            default:
                return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    // from AlterStatementParser2 (AlterStatementParser2.TableHints.cs, ParseTableHintOption)
    private bool ParseTableHintClause(out TableHintClause hint)
    {
        hint = new TableHintClause(LookAheadToken.TextRange);
        var kind = GetLookAheadTokenKind();
        if (kind == TokenId.Index)
        {
            Advance();
            hint.SetTableHintType(TableHintType.Index);
            if (TryConsumeToken(TokenId.Equality))
            {
                if (!ParseOrExpression(out SqlExpression index)) return false;
                hint.FirstItems.Add(index);
            }
            else
            {
                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                do
                {
                    if (!ParseOrExpression(out SqlExpression index)) return false;
                    hint.FirstItems.Add(index);
                }
                while (TryConsumeToken(TokenId.Comma));

                if (!TryConsumeToken(TokenId.CloseParen)) return false;
            }
        }
        else if (kind == TokenId.Forceseek)
        {
            Advance();
            hint.SetTableHintType(TableHintType.ForceSeek);
            if (TryConsumeToken(TokenId.OpenParen))
            {
                if (!ParseObjectNameToken(out SimpleName index)) return false;
                hint.Source = index;
                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                do
                {
                    if (!ParseObjectNameToken(out SimpleName column)) return false;
                    hint.HintList.Add(column);
                }
                while (TryConsumeToken(TokenId.Comma));

                if (!TryConsumeToken(TokenId.CloseParen) || !TryConsumeToken(TokenId.CloseParen)) return false;
            }
        }
        else if (Enum.TryParse(kind.ToString(), true, out TableHintType type) && type != TableHintType.Invalid)
        {
            Advance();
            hint.SetTableHintType(type);
        }
        else
        {
            return false;
        }

        hint.EndOffset = Token.EndOffset;
        return true;
    }


    // from AlterStatementParser2 (AlterStatementParser2.bea.cs, ParseSimpleKeywordStatement): REVERT
    /// <summary>
    /// Accepts any single token as a complete statement. The node spans exactly that token, and the
    /// caller has to have checked its kind, because this method does not.
    /// </summary>
    private bool ParseNullLiteral(out EmptyStatementNode output)
    {
        output = new EmptyStatementNode(LookAheadToken.TextRange);
        Advance();
        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>TRAN and TRANSACTION (the SQL Server parser's CursorOptionTokens).</summary>
    private static readonly byte[] TransactionWordTokens = TokenSet(TokenId.Tran, TokenId.Transaction);

    // from AlterStatementParser (AlterStatementParser.SelectList.cs, ParseSaveStatement): SAVE TRAN[SACTION] [name | @variable]
  /// <summary>
  /// Skips the leading keyword unchecked, then requires a second token listed in
  /// TransactionWordTokens; that token is consumed but not stored. An optional name may follow: an
  /// identifier goes through ParseObjectNameToken, a local variable goes through ParseIdentifier, and
  /// either one ends up in Child.
  /// </summary>
  private bool ParseIdentityOption(out SingleChildStatement5 ast) {
    ast = new SingleChildStatement5(LookAheadToken.TextRange);
    Advance();
    // The table is indexed by token id, and a non-zero entry marks the token as allowed here. A
    // zero entry makes the option fail after the first token has already been consumed.
    if (TransactionWordTokens[(int)LookAheadToken.Id] != 0) {
      Advance();
    } else {
      return false;
    }
    // When both tests hold, the identifier path wins. Only a LocalVar token that is not an
    // identifier takes the ParseIdentifier path.
    if (GetLookAheadTokenKind() == TokenId.LocalVar || AheadIsIdentifier()) {
      if (AheadIsIdentifier()) {
        if (!ParseObjectNameToken(out SimpleName ident)) {
          return false;
        }
        ast.Child = ident;
      } else {
        if (!ParseIdentifier(out SimpleName localVar)) {
          return false;
        }
        ast.Child = localVar;
      }
    }
    ast.EndOffset = Token.EndOffset;
    return true;
  }


    /// <summary>
    /// The keywords TryParseOperand hands to ParseFunctionExpression before "(": the base's special forms and
    /// CONTAINS, FREETEXT, RIGHT and FIRST_VALUE (as the base's BuiltInCallTokens holds them).
    /// </summary>
    private static readonly byte[] FunctionExpressionTokens = Union(_specialFormFunctionTokens, TokenSet(
        TokenId.Contains, TokenId.Freetext, TokenId.Right, TokenId.First_Value));

    // from AlterStatementParser2 (AlterStatementParser2.bea.cs, ParseTwoArgumentFunction): RIGHT ( expression, expression )
    /// <summary>
    /// Reads name ( expression, expression ) with the name consumed unchecked: the first argument
    /// in LeftOperand, the second in RightOperand; exactly two arguments are accepted.
    /// </summary>
    private bool ParseCastExpression(out BinaryOperatorNode output)
    {
        output = new BinaryOperatorNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen) || !ParseOrExpression(out var first))
            return false;
        output.LeftOperand = first;
        if (!TryConsumeToken(TokenId.Comma) || !ParseOrExpression(out var second))
            return false;
        output.RightOperand = second;
        if (!TryConsumeToken(TokenId.CloseParen))
            return false;
        output.EndOffset = Token.EndOffset;
        return true;
    }

    // from AlterStatementParser (AlterStatementParser.ForClauseAndFullText.cs, ParseParenthesizedArgument), over this class's
    // ParseWindowSpecification: FIRST_VALUE ( [expression] ) OVER ( ... )
    /// <summary>
    /// Skips the function name, then reads "( [expression] )" and the OVER clause, which is
    /// required: the argument in Right, the OVER clause in Left.
    /// </summary>
    private bool ParseTableValuedFunctionCall(out ComparisonNode2 node)
    {
        node = new ComparisonNode2(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
            return false;
        if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart()
            || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            if (!ParseOrExpression(out SqlExpression argument))
                return false;
            node.Right = argument;
        }
        if (!TryConsumeToken(TokenId.CloseParen) || !ParseWindowSpecification(out FourPartNode overClause))
            return false;
        node.Left = overClause;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    // from AlterStatementParser (AlterStatementParser.QueryHints.cs, TransactionStatement): ROLLBACK [TRAN[SACTION] [name | @variable]]
    /// <summary>
    /// Skips the leading keyword unchecked, then an optional TRAN or TRANSACTION; a name or variable
    /// (the SQL Server parser's NameStartBitmap) is read only after that word, and not when it is a
    /// label (a name followed by a colon). The name goes to Expression.
    /// </summary>
    private bool ParseFunctionCall(out PrintStatement result)
    {
        result = new PrintStatement(LookAheadToken.TextRange);
        Advance();
        if (TransactionWordTokens[(int)LookAheadToken.Id] != 0)
        {
            Advance();
            if (GetLookAheadTokenKind() is TokenId.Identifier or TokenId.BracketedIdentifier or TokenId.LocalVar && !AheadIsNameAndColon())
            {
                if (!ParseVariableOrIdentifier(out SimpleName transactionName))
                    return false;
                result.Expression = transactionName;
            }
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    // from AlterStatementParser (AlterStatementParser.SelectList.cs, ParsePivotClause): ROLLUP ( element, ... )
  /// <summary>
  /// Skips the lookahead token without checking it, so the caller must already have matched the
  /// keyword. It then reads a parenthesised list of one or more column references into Items, with
  /// no trailing comma allowed.
  /// </summary>
  private bool ParsePartitionByClause(out ItemListNode11 ast) {
    ast = new ItemListNode11(LookAheadToken.TextRange);
    Advance();
    if (!TryConsumeToken(TokenId.OpenParen)) {
      return false;
    }
    if (!ParseColumnReference(out ColumnReference column)) {
      return false;
    }
    ast.Items.Add(column);
    while (GetLookAheadTokenKind() == TokenId.Comma) {
      Advance();
      if (!ParseColumnReference(out ColumnReference column2)) {
        return false;
      }
      ast.Items.Add(column2);
    }
    if (!TryConsumeToken(TokenId.CloseParen)) {
      return false;
    }
    ast.EndOffset = Token.EndOffset;
    return true;
  }


    // from AlterStatementParser (AlterStatementParser.Fallbacks.cs, ParseGroupingSetsClause), over this class's
    // ParseGroupingSetsList
    /// <summary>GROUP BY GROUPING SETS ( set [, ...] ): the list in Items.</summary>
    private bool ParseGroupingSetsSpecification(out OptionListNode node)
    {
        node = new OptionListNode(LookAheadToken.TextRange);
        if (!TryConsumeTokenSequence(TokenId.Grouping, TokenId.Sets) || !TryConsumeToken(TokenId.OpenParen))
            return false;
        if (!ParseGroupingSetsList(out GroupingSetsList list))
            return false;
        node.Items.Add(list);
        if (!TryConsumeToken(TokenId.CloseParen))
            return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    // from AlterStatementParser (AlterStatementParser.Fallbacks.cs, ParseGroupingSetsSpecification), over this
    // class's ParseParenthesizedExpressionsList
    /// <summary>A GROUPING SETS item of a GROUP BY list: GROUPING SETS ( group [, ...] ), the groups in Items.</summary>
    private bool ParseGroupingSetsClause(out CompositeNode node)
    {
        node = new CompositeNode(LookAheadToken.TextRange);
        if (!TryConsumeTokenSequence(TokenId.Grouping, TokenId.Sets) || !TryConsumeToken(TokenId.OpenParen))
            return false;
        if (!ParseParenthesizedExpressionsList(out ItemListNode6 groups))
            return false;
        node.Items.Add(groups);
        if (!TryConsumeToken(TokenId.CloseParen))
            return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

}
