/*
 * Recursive-descent routines for T-SQL clauses in DDL and query syntax; each one reads from the
 * shared lookahead token stream and fills one syntax node. Every routine creates its node at the
 * lookahead token's text range before it consumes anything. On success it sets EndOffset from
 * Token, the last consumed token, so the node spans from its first token to its last. Each routine
 * returns false at the first unexpected token, which leaves the out node partly filled and any
 * tokens already read consumed, so callers must treat false as a failed parse. The routines call
 * one another and share ParseOrExpression, ParseIdentifier2 and the lookahead predicates.
 */
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
  /// <summary>
  /// Reads CUBE or ROLLUP followed by a parenthesised, comma-separated list of at least one
  /// expression. The flag tells the two apart: ROLLUP sets it to true and CUBE never touches it.
  /// For ROLLUP(a, b) the flag is true and Items holds a then b. CUBE() fails because the first
  /// expression is required.
  /// </summary>
  private bool ParseGroupByClause(out FlaggedChildListNode ast) {
    ast = new FlaggedChildListNode(LookAheadToken.TextRange);
    switch (GetLookAheadTokenKind()) {
      case TokenId.Cube:
        Advance();
        break;
      case TokenId.Rollup:
        Advance();
        ast.SetFlag(true);
        break;
      default:
        return false;
    }
    if (!TryConsumeToken(TokenId.OpenParen)) {
      return false;
    }
    if (!ParseOrExpression(out SqlExpression expr)) {
      return false;
    }
    ast.Items.Add(expr);
    // Each comma must be followed by another expression, so a trailing comma such as (a, ) fails
    // instead of ending the list.
    while (GetLookAheadTokenKind() == TokenId.Comma) {
      Advance();
      if (!ParseOrExpression(out SqlExpression expr2)) {
        return false;
      }
      ast.Items.Add(expr2);
    }
    if (!TryConsumeToken(TokenId.CloseParen)) {
      return false;
    }
    // Token here is the close parenthesis just consumed, so the node ends at it.
    ast.EndOffset = Token.EndOffset;
    return true;
  }

  /// <summary>
  /// Skips the lookahead token without checking it, so the caller must already have matched the
  /// keyword. It then reads a parenthesised list of one or more column references into Items, with
  /// no trailing comma allowed.
  /// </summary>
  private bool ParsePivotClause(out ItemListNode11 ast) {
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

  /// <summary>
  /// Reads the ROWS or RANGE keyword and records which one it was, then hands the bounds to
  /// ParseWindowFrameExtent, whose result becomes BoundValue. Any other leading token fails without
  /// consuming anything.
  /// </summary>
  private bool ParseWindowFrame(out RowRangeClause ast) {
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
        if (!ParseIdentifier2(out SimpleName ident)) {
          return false;
        }
        ast.Header = ident;
      } else if (GetLookAheadTokenKind() == TokenId.TempVar) {
        if (!ParseIdentifier3(out SimpleName tempVar)) {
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
        if (!ParseIdentifier2(out SimpleName column)) {
          return false;
        }
        ast.Items.Add(column);
        while (GetLookAheadTokenKind() == TokenId.Comma) {
          Advance();
          if (!ParseIdentifier2(out SimpleName column2)) {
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
        if (!ParseOpenRowsetCall(out ScriptBlockNode openRowset)) {
          return false;
        }
        ast.DataType = openRowset;
        ast.SetRowsetFunctionType(RowsetFunctionLimitedType.OpenRowset);
        break;
      case TokenId.Openquery:
        if (!ParseTypedArgument(out PairedClauseNode openQuery)) {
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

  /// <summary>
  /// Skips the opening token unchecked, then reads one or more comma-separated items and requires a
  /// closing parenthesis. ParseDefaultOrExpression decides whether each item is DEFAULT or an
  /// expression. For (1, DEFAULT, x + 1), Entries ends with three items in source order.
  /// </summary>
  private bool ParseValueList(out OwnedEntriesNode ast) {
    ast = new OwnedEntriesNode(LookAheadToken.TextRange);
    Advance();
    if (!ParseDefaultOrExpression(out SqlExpression expr)) {
      return false;
    }
    ast.Entries.Add(expr);
    while (GetLookAheadTokenKind() == TokenId.Comma) {
      Advance();
      if (!ParseDefaultOrExpression(out SqlExpression expr2)) {
        return false;
      }
      ast.Entries.Add(expr2);
    }
    if (!TryConsumeToken(TokenId.CloseParen)) {
      return false;
    }
    ast.EndOffset = Token.EndOffset;
    return true;
  }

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

  /// <summary>
  /// Reads a column name, a data type, an optional COLLATE name and an optional trailing
  /// expression. The name lands in FirstOperand, the type in Separator, the collation in
  /// SecondOperand and the expression in Trailer. Only the name and the type are required.
  /// </summary>
  private bool ParseColumnDefinition(out ExpressionQuadNode ast) {
    ast = new ExpressionQuadNode(LookAheadToken.TextRange);
    if (!ParseIdentifier2(out SimpleName name)) {
      return false;
    }
    ast.FirstOperand = name;
    if (!ParseDataType(out DataTypeSpecifier dataType)) {
      return false;
    }
    ast.Separator = dataType;
    if (GetLookAheadTokenKind() == TokenId.Collate) {
      Advance();
      if (!ParseIdentifier2(out SimpleName collation)) {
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

  /// <summary>
  /// Skips one token unchecked, then dispatches on the next keyword without consuming it, so the
  /// sub-parser sees TABLE, CREATE, GRANT, REVOKE or DENY itself. Each kind is stored in its own
  /// property (Name, Statement, Body, Owner or Option), and SetElementKind records which one. For
  /// CREATE the kind is always View, whatever statement ParseCreateStatement returns.
  /// </summary>
  private bool ParseSchemaElement(out SchemaElementNode ast) {
    ast = new SchemaElementNode(LookAheadToken.TextRange);
    Advance();
    switch (GetLookAheadTokenKind()) {
      case TokenId.Table:
        if (!ParseCreateTableStatement(out CreateTableStatement7 createTable)) {
          return false;
        }
        ast.Name = createTable;
        ast.SetElementKind(SchemaElementType.Table);
        break;
      case TokenId.Create:
        if (!ParseCreateStatement(out Statement createView)) {
          return false;
        }
        ast.Statement = createView;
        ast.SetElementKind(SchemaElementType.View);
        break;
      case TokenId.Grant:
        if (!ParseGrantStatement(out PrivilegeStatement3 grant)) {
          return false;
        }
        ast.Body = grant;
        ast.SetElementKind(SchemaElementType.Grant);
        break;
      case TokenId.Revoke:
        if (!ParseRevokeStatement(out GrantStatement3 revoke)) {
          return false;
        }
        ast.Owner = revoke;
        ast.SetElementKind(SchemaElementType.Revoke);
        break;
      case TokenId.Deny:
        if (!ParseDenyStatement(out PrivilegeStatement2 deny)) {
          return false;
        }
        ast.Option = deny;
        ast.SetElementKind(SchemaElementType.Deny);
        break;
      default:
        return false;
    }
    ast.EndOffset = Token.EndOffset;
    return true;
  }

  /// <summary>
  /// Wraps ParseOrExpression and returns the same node, but resets its EndOffset to the last
  /// consumed token. On failure the out value stays null instead of holding a partial node.
  /// </summary>
  private bool ParseExpression(out SqlExpression ast) {
    ast = null;
    if (!ParseOrExpression(out SqlExpression expr)) {
      return false;
    }
    ast = expr;
    ast.EndOffset = Token.EndOffset;
    return true;
  }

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
    if (!ParseOrExpression(out SqlExpression expr)) {
      return false;
    }
    ast.Items.Add(expr);
    if (!TryConsumeToken(TokenId.Then)) {
      return false;
    }
    if (!ParseOrExpression(out SqlExpression expr2)) {
      return false;
    }
    ast.OtherItems.Add(expr2);
    while (GetLookAheadTokenKind() == TokenId.When) {
      Advance();
      if (!ParseOrExpression(out SqlExpression expr3)) {
        return false;
      }
      ast.Items.Add(expr3);
      if (!TryConsumeToken(TokenId.Then)) {
        return false;
      }
      if (!ParseOrExpression(out SqlExpression expr4)) {
        return false;
      }
      ast.OtherItems.Add(expr4);
    }
    // Without ELSE, LeadItem is left unset.
    if (GetLookAheadTokenKind() == TokenId.Else) {
      Advance();
      if (!ParseOrExpression(out SqlExpression expr5)) {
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

  /// <summary>
  /// Reads one or more select elements separated by commas. The list ends at the first token that
  /// is not a comma, so FROM or any other following keyword is left for the caller.
  /// </summary>
  private bool ParseSelectList(out NodeListNode ast) {
    ast = new NodeListNode(LookAheadToken.TextRange);
    if (!ParseSelectElement(out AssignmentNode2 elem)) {
      return false;
    }
    ast.Nodes.Add(elem);
    while (GetLookAheadTokenKind() == TokenId.Comma) {
      Advance();
      if (!ParseSelectElement(out AssignmentNode2 elem2)) {
        return false;
      }
      ast.Nodes.Add(elem2);
    }
    ast.EndOffset = Token.EndOffset;
    return true;
  }

  private bool ParseSelectElement(out AssignmentNode2 ast) {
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
      if (!ParseOrExpression(out SqlExpression value)) {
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
      if (!ParseOrExpression(out SqlExpression assigned)) {
        return false;
      }
      ast.Value = assigned;
      ast.EndOffset = Token.EndOffset;
      return true;
    }
    if (!ParseOrExpression(out SqlExpression expr)) {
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

  /// <summary>
  /// Parses the query through ParseQueryTail into SelectClause, then an optional OPTION clause that
  /// is looked for only when the next token is OPTION.
  /// </summary>
  private bool ParseSelectStatementBody(out SelectStatement ast) {
    ast = new SelectStatement(LookAheadToken.TextRange);
    if (!ParseQueryTail(out QueryExpressionNode query)) {
      return false;
    }
    ast.SelectClause = query;
    if (GetLookAheadTokenKind() == TokenId.Option) {
      if (!ParseOptionClause(out OptionClause option)) {
        return false;
      }
      ast.QueryOption = option;
    }
    ast.EndOffset = Token.EndOffset;
    return true;
  }

  /// <summary>
  /// Reads one sensitivity option in the form KEYWORD = value. LABEL, LABEL_ID, INFORMATION_TYPE
  /// and INFORMATION_TYPE_ID each take an expression, stored in Label, InformationTypeId, Rank and
  /// InformationType respectively, and the option type tells consumers which property holds it.
  /// RANK instead takes one of five fixed keywords, recorded as a rank type with no expression
  /// stored, so RANK = 3 fails.
  /// </summary>
  private bool ParseSensitivityOption(out SensitivityLabelNode ast) {
    ast = new SensitivityLabelNode(LookAheadToken.TextRange);
    switch (GetLookAheadTokenKind()) {
      case TokenId.Label:
        Advance();
        ast.SetSensitivityOptionType(SensitivityOptionType.Label);
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        if (!ParseOrExpression(out SqlExpression label)) {
          return false;
        }
        ast.Label = label;
        break;
      case TokenId.Label_Id:
        Advance();
        ast.SetSensitivityOptionType(SensitivityOptionType.LabelId);
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        if (!ParseOrExpression(out SqlExpression labelId)) {
          return false;
        }
        ast.InformationTypeId = labelId;
        break;
      case TokenId.Information_Type:
        Advance();
        ast.SetSensitivityOptionType(SensitivityOptionType.InformationType);
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        if (!ParseOrExpression(out SqlExpression infoType)) {
          return false;
        }
        ast.Rank = infoType;
        break;
      case TokenId.Information_Type_Id:
        Advance();
        ast.SetSensitivityOptionType(SensitivityOptionType.InformationTypeId);
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        if (!ParseOrExpression(out SqlExpression infoTypeId)) {
          return false;
        }
        ast.InformationType = infoTypeId;
        break;
      case TokenId.Rank:
        Advance();
        ast.SetSensitivityOptionType(SensitivityOptionType.Rank);
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        switch (GetLookAheadTokenKind()) {
          case TokenId.None:
            Advance();
            ast.SetSensitivityRankType(SensitivityOptionRankType.None);
            break;
          case TokenId.Low:
            Advance();
            ast.SetSensitivityRankType(SensitivityOptionRankType.Low);
            break;
          case TokenId.Medium:
            Advance();
            ast.SetSensitivityRankType(SensitivityOptionRankType.Medium);
            break;
          case TokenId.High:
            Advance();
            ast.SetSensitivityRankType(SensitivityOptionRankType.High);
            break;
          case TokenId.Critical:
            Advance();
            ast.SetSensitivityRankType(SensitivityOptionRankType.Critical);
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
        if (!ParseOrExpression(out SqlExpression expr)) {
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
          if (!ParseOrExpression(out SqlExpression expr2)) {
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
        if (!ParseOrExpression(out SqlExpression expr3)) {
          return false;
        }
        ast.StartValue = expr3;
        break;
      case TokenId.Minvalue:
        Advance();
        ast.SetItemKind(SequenceItemType.MinValue);
        if (!ParseOrExpression(out SqlExpression expr4)) {
          return false;
        }
        ast.MaxValue = expr4;
        break;
      case TokenId.Maxvalue:
        Advance();
        ast.SetItemKind(SequenceItemType.MaxValue);
        if (!ParseOrExpression(out SqlExpression expr5)) {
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
          if (!ParseOrExpression(out SqlExpression expr6)) {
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

  /// <summary>
  /// Reads CERTIFICATE followed by a name, which is stored in Operand, or WINDOWS optionally
  /// followed by a single token listed in WindowsOptionTokens. That token is consumed but not
  /// recorded, so the node for WINDOWS holds no operand either way.
  /// </summary>
  private bool ParsePrincipalOption(out OperandNode ast) {
    ast = new OperandNode(LookAheadToken.TextRange);
    switch (GetLookAheadTokenKind()) {
      case TokenId.Certificate:
        Advance();
        if (!ParseIdentifier2(out SimpleName name)) {
          return false;
        }
        ast.Operand = name;
        break;
      case TokenId.Windows:
        Advance();
        if (WindowsOptionTokens[(int)LookAheadToken.Id] != 0) {
          Advance();
        }
        break;
      default:
        return false;
    }
    ast.EndOffset = Token.EndOffset;
    return true;
  }

  /// <summary>
  /// Reads a multi-part target, one of nine assignment operators and the assigned expression. For
  /// t.c *= 2 the target is t.c, the operator type is MultiplicationAssignment and Value is 2. A
  /// target followed by any other token fails.
  /// </summary>
  private bool ParseCompoundAssignment(out AssignmentNode5 ast) {
    ast = new AssignmentNode5(LookAheadToken.TextRange);
    if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode target)) {
      return false;
    }
    ast.Target = target;
    switch (GetLookAheadTokenKind()) {
      case TokenId.Equality:
        Advance();
        ast.SetOperatorType(AssignmentOperatorType.Assignment);
        break;
      case TokenId.AdditionAssignment:
        Advance();
        ast.SetOperatorType(AssignmentOperatorType.AdditionAssignment);
        break;
      case TokenId.SubtractionAssignment:
        Advance();
        ast.SetOperatorType(AssignmentOperatorType.SubtractionAssignment);
        break;
      case TokenId.MultiplicationAssignment:
        Advance();
        ast.SetOperatorType(AssignmentOperatorType.MultiplicationAssignment);
        break;
      case TokenId.DivisionAssignment:
        Advance();
        ast.SetOperatorType(AssignmentOperatorType.DivisionAssignment);
        break;
      case TokenId.ModuloAssignment:
        Advance();
        ast.SetOperatorType(AssignmentOperatorType.ModuloAssignment);
        break;
      case TokenId.AndAssignment:
        Advance();
        ast.SetOperatorType(AssignmentOperatorType.AndAssignment);
        break;
      case TokenId.XorAssignment:
        Advance();
        ast.SetOperatorType(AssignmentOperatorType.XorAssignment);
        break;
      case TokenId.OrAssignment:
        Advance();
        ast.SetOperatorType(AssignmentOperatorType.OrAssignment);
        break;
      default:
        return false;
    }
    if (!ParseOrExpression(out SqlExpression expr)) {
      return false;
    }
    ast.Value = expr;
    ast.EndOffset = Token.EndOffset;
    return true;
  }

  /// <summary>
  /// Reads column = value, with a multi-part column name in Left and, through
  /// ParseDefaultOrExpression, either DEFAULT or an expression in Right. The equals sign is
  /// required, and no compound operators are accepted.
  /// </summary>
  private bool ParseColumnSetting(out PairedChildNode2 ast) {
    ast = new PairedChildNode2(LookAheadToken.TextRange);
    if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode column)) {
      return false;
    }
    ast.Left = column;
    if (!TryConsumeToken(TokenId.Equality)) {
      return false;
    }
    if (!ParseDefaultOrExpression(out SqlExpression expr)) {
      return false;
    }
    ast.Right = expr;
    ast.EndOffset = Token.EndOffset;
    return true;
  }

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
        if (!ParseKeyword(out NumericLiteral num)) {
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
}
