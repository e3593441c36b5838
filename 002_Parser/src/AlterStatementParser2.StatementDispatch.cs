/*
 * Parses one T-SQL statement by dispatching on the lookahead token to a dedicated sub-parser, then
 * widens the resulting node's span to cover an optional trailing semicolon. ParseStatementList
 * drives that dispatcher in a loop with token-skipping recovery and stops at batch and routine
 * boundaries, while ParseStatementsUntilEnd collects statements strictly up to END with no
 * recovery. The remaining methods parse smaller constructs: function calls with two or three
 * arguments, string-or-variable operands, query tails, symmetric key options, system-time period
 * forms and SYSTEM_VERSIONING settings with their retention options. Every method follows the same
 * protocol: it returns false as soon as a required token or sub-parse fails, and on success sets
 * the node's EndOffset to the end of the last consumed token.
 */
using System.Collections.Generic;
using Parser.Base;
using Parser.TSQL;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

#nullable disable

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
  /// <summary>
  /// Returns false when no sub-parser accepts the input. Multi-token prefixes are tested before the
  /// single-token switches, so the order of the tests decides which parser wins.
  /// </summary>
  private bool ParseStatement(
    out Statement statement)
  {
    statement = null;
    TokenId id1;
    // The start offset is captured before any token is consumed, because the BEGIN and KILL
    // branches below advance past their keyword before calling a sub-parser.
    Token lookAheadToken = this.LookAheadToken;
    int startOffset1 = lookAheadToken.StartOffset;
    // WITH is checked first, so a leading WITH clause is handled by TryParseWithStatement rather
    // than by the statement that follows it.
    if (this.GetLookAheadTokenKind() == TokenId.With)
    {
      if (!this.TryParseWithStatement(out statement))
        return false;
    }
    else if (this.AheadIsTokenSequence(TokenId.Select) || this.AheadIsTokenSequence(TokenId.OpenParen, TokenId.Select))
    {
      SelectStatement result1;
      if (!this.ParseQueryStatement(out result1))
        return false;
      statement = result1;
    }
    else if (this.AheadIsTokenSequence(TokenId.Update, TokenId.Statistics))
    {
      ContainerStatement resultStatistics;
      if (!this.ParseInsertTableHints(out resultStatistics))
        return false;
      statement = resultStatistics;
    }
    else if (this.AheadIsTokenSequence(TokenId.Copy, TokenId.Into))
    {
      TableDefinitionStatement resultCopy;
      if (!this.TryParseCopyIntoStatement(out resultCopy))
        return false;
      statement = resultCopy;
    }
    else
    {
      switch (this.GetLookAheadTokenKind())
      {
        case TokenId.Update:
          UpdateStatement2 result2;
          if (!this.ParseUpdateStatement(out result2))
            return false;
          statement = result2;
          break;
        case TokenId.Insert:
          InsertStatement result3;
          if (!this.ParseInsertStatement(out result3))
            return false;
          statement = result3;
          break;
        case TokenId.Delete:
          DeleteStatement result4;
          if (!this.ParseDelete(out result4))
            return false;
          statement = result4;
          break;
        case TokenId.Merge:
          MergeStatement8 result5;
          if (!this.ParseMergeStatement(out result5))
            return false;
          statement = result5;
          break;
        case TokenId.LabelName:
          SingleChildStatement4 result6;
          if (!this.ParseSuffixedName(out result6))
            return false;
          statement = result6;
          break;
        case TokenId.Drop:
          Statement result7;
          if (!this.ParseDropStatement(out result7))
            return false;
          statement = result7;
          break;
        case TokenId.Create:
          Statement result8;
          if (!this.ParseCreateStatement2(out result8))
            return false;
          statement = result8;
          break;
        default:
          // EXEC and EXECUTE share one parser, so they are tested before the second switch rather
          // than as cases in it.
          TokenId key = this.GetLookAheadTokenKind();
          if (key == TokenId.Exec || key == TokenId.Execute)
          {
            ExecuteAsStatement result9;
            if (!this.ParseExecuteStatement(out result9))
              return false;
            statement = result9;
            break;
          }
          // Second-level dispatch on the same lookahead token, reached only when none of the
          // earlier tests matched.
          switch (this.GetLookAheadTokenKind())
          {
            case TokenId.Use:
              TableActionStatement result10;
              if (!this.ParseUnaryOperand(out result10))
                return false;
              statement = result10;
              break;
            case TokenId.Set:
              WrappedNode3 result11;
              if (!this.TryParseSetOnOffStatement(out result11))
                return false;
              statement = result11;
              break;
            case TokenId.Bulk:
              BulkInsertStatement2 result12;
              if (!this.ParseServiceBindingStatement(out result12))
                return false;
              statement = result12;
              break;
            case TokenId.Declare:
              DeclareVariableStatement resultDeclare;
              if (!this.ParseDeclare(out resultDeclare))
                return false;
              statement = resultDeclare;
              break;
            case TokenId.If:
              IfElseStatement resultIf;
              if (!this.ParseIfStatement(out resultIf))
                return false;
              statement = resultIf;
              break;
            case TokenId.Print:
              StatementList resultPrint;
              if (!this.ParseExpressionList(out resultPrint))
                return false;
              statement = resultPrint;
              break;
            case TokenId.Open:
              if (!this.ParseAlterStatement(out statement))
                return false;
              break;
            case TokenId.Fetch:
              FetchStatement resultFetch;
              if (!this.ParseFetchClause(out resultFetch))
                return false;
              statement = resultFetch;
              break;
            case TokenId.Deallocate:
              ComparisonStatement resultDeallocate;
              if (!this.ParseVariableTarget(out resultDeallocate))
                return false;
              statement = resultDeallocate;
              break;
            case TokenId.Close:
              if (!this.ParseCloseStatement(out statement))
                return false;
              break;
            case TokenId.While:
              ConditionalStatement7 resultWhile;
              if (!this.ParseWhileStatement(out resultWhile))
                return false;
              statement = resultWhile;
              break;
            case TokenId.Break:
              PlainStatement2 resultBreak;
              if (!this.ParseConsumedToken(out resultBreak))
                return false;
              statement = resultBreak;
              break;
            case TokenId.Continue:
              PlainStatement resultContinue;
              if (!this.ParseKeywordOnly(out resultContinue))
                return false;
              statement = resultContinue;
              break;
            case TokenId.Return:
              SingleExpressionStatement resultReturn;
              if (!this.ParseReturnStatement(out resultReturn))
                return false;
              statement = resultReturn;
              break;
            case TokenId.Alter:
              if (!this.ParseCreateStatement(out statement))
                return false;
              break;
            case TokenId.Raiserror:
              RaiseErrorStatement resultRaise;
              if (!this.ParseRaiseError(out resultRaise))
                return false;
              statement = resultRaise;
              break;
            case TokenId.Go:
              PassThroughStatement resultGo;
              if (!this.ParseAnyToken(out resultGo))
                return false;
              statement = resultGo;
              break;
            case TokenId.Goto:
              ExpressionStatement3 resultGoto;
              if (!this.ParseNamedFunction(out resultGoto))
                return false;
              statement = resultGoto;
              break;
            case TokenId.Begin:
              // BEGIN is consumed here so that the next token can choose the sub-parser. Every
              // sub-parser below therefore starts at the token after BEGIN.
              int beginOffset = this.Offset;
              this.Advance();
              id1 = this.GetLookAheadTokenKind();
              switch (id1)
              {
                case TokenId.Conversation:
                  ConditionalStatement8 result13;
                  if (!this.ParseBeginConversation(out result13))
                    return false;
                  statement = result13;
                  break;
                case TokenId.Dialog:
                  ConditionalRoutineStatement result14;
                  if (!this.ParseBeginDialog(out result14))
                    return false;
                  statement = result14;
                  break;
                case TokenId.Distributed:
                  SingleExpressionStatement3 result15;
                  if (!this.ParseOptionalVariableValue(out result15))
                    return false;
                  statement = result15;
                  break;
                default:
                  // In the default case, BEGIN is accepted only if the next token has a nonzero
                  // entry in BeginTransactionTokens, or is an identifier for which
                  // HasNoTrailingStatement holds. Any other token makes the whole statement fail.
                  // BEGIN TRY ... END TRY BEGIN CATCH ... END CATCH, and a plain BEGIN ... END
                  // block (read from BEGIN again by ParseBlockStatement), are the other BEGIN
                  // statements.
                  if (id1 == TokenId.Try)
                  {
                    if (!this.ParseTryCatchBlock(out BlockStatement tryCatch))
                      return false;
                    statement = tryCatch;
                    break;
                  }
                  if (BeginTransactionTokens[(int) this.LookAheadToken.Id] == 0 && (!this.AheadIsTokenSequence(TokenId.Identifier) || !this.HasNoTrailingStatement()))
                  {
                    this.GoToOffset(beginOffset);
                    if (!this.ParseBlockStatement(out StatementBlock3 block))
                      return false;
                    statement = block;
                    break;
                  }
                  Statement result16;
                  if (!this.BeginTransactionStatement(out result16))
                    return false;
                  statement = result16;
                  break;
              }
              break;
            case TokenId.Send:
              ConditionalListStatement resultSend;
              if (!this.ParseSendStatement(out resultSend))
                return false;
              statement = resultSend;
              break;
            case TokenId.Commit:
              CommitTransaction resultCommit;
              if (!this.ParseCommitStatement(out resultCommit))
                return false;
              statement = resultCommit;
              break;
            case TokenId.Rollback:
              PrintStatement resultRollback;
              if (!this.ParseValueExpression(out resultRollback))
                return false;
              statement = resultRollback;
              break;
            case TokenId.Grant:
              PrivilegeStatement3 resultGrant;
              if (!this.ParseGrantStatement(out resultGrant))
                return false;
              statement = resultGrant;
              break;
            case TokenId.Deny:
              PrivilegeStatement2 resultDeny;
              if (!this.ParseDenyStatement(out resultDeny))
                return false;
              statement = resultDeny;
              break;
            case TokenId.Revoke:
              GrantStatement3 resultRevoke;
              if (!this.ParseRevokeStatement(out resultRevoke))
                return false;
              statement = resultRevoke;
              break;
            case TokenId.Reconfigure:
              FlaggedStatement4 resultReconfigure;
              if (!this.ParseWithFlag(out resultReconfigure))
                return false;
              statement = resultReconfigure;
              break;
            case TokenId.Checkpoint:
              CheckpointStatement resultCheckpoint;
              if (!this.ParseCheckpointStatement(out resultCheckpoint))
                return false;
              statement = resultCheckpoint;
              break;
            case TokenId.Restore:
              RestoreStatement resultRestore;
              if (!this.ParseRestoreStatement(out resultRestore))
                return false;
              statement = resultRestore;
              break;
            case TokenId.Revert:
              EmptyStatementNode resultRevert;
              if (!this.ParseSimpleKeywordStatement(out resultRevert))
                return false;
              statement = resultRevert;
              break;
            case TokenId.Waitfor:
              WaitForStatement resultWaitFor;
              if (!this.ParseWaitFor(out resultWaitFor))
                return false;
              statement = resultWaitFor;
              break;
            case TokenId.Truncate:
              CompoundStatement2 resultTruncate;
              if (!this.ParseTruncateStatement(out resultTruncate))
                return false;
              statement = resultTruncate;
              break;
            case TokenId.Save:
              SingleChildStatement5 resultSave;
              if (!this.ParseSetVariableOption(out resultSave))
                return false;
              statement = resultSave;
              break;
            case TokenId.Dbcc:
              DbccStatement2 resultDbcc;
              if (!this.ParseDbcc(out resultDbcc))
                return false;
              statement = resultDbcc;
              break;
            case TokenId.Throw:
              DelimitedStatement resultThrow;
              if (!this.ParseTripleClause(out resultThrow))
                return false;
              statement = resultThrow;
              break;
            case TokenId.Enable:
              TriggerStatement4 resultEnable;
              if (!this.ParseTriggerDefinition(out resultEnable))
                return false;
              statement = resultEnable;
              break;
            case TokenId.Disable:
              TriggerStatement resultDisable;
              if (!this.ParseTrigger(out resultDisable))
                return false;
              statement = resultDisable;
              break;
            // A lone semicolon becomes an EmptyStatement spanning that semicolon. The terminator
            // check after the dispatch still runs, so input such as ';;' is absorbed as one
            // EmptyStatement whose end offset is that of the second semicolon.
            case TokenId.Semicolon:
              this.Advance();
              lookAheadToken = this.Token;
              TextRange textRange = lookAheadToken.TextRange;
              statement = new EmptyStatement(textRange);
              break;
            case TokenId.OpenParen:
              WrapperStatement3 resultParens;
              if (!this.ParseStatementInParens(out resultParens))
                return false;
              statement = resultParens;
              break;
            case TokenId.Setuser:
              StatementWithChild resultSetUser;
              if (!this.TryParseLiteralOption(out resultSetUser))
                return false;
              statement = resultSetUser;
              break;
            case TokenId.Backup:
              CompoundStatement5 resultBackup;
              if (!this.ParseBackupStatement(out resultBackup))
                return false;
              statement = resultBackup;
              break;
            case TokenId.Kill:
              // KILL is consumed before its argument is examined: QUERY and STATS select dedicated
              // parsers, and any other token is treated as a kill target.
              this.Advance();
              id1 = this.GetLookAheadTokenKind();
              switch (id1)
              {
                case TokenId.Query:
                  RestoreOptionStatement resultKillQuery;
                  if (!this.ParseKillQueryNotification(out resultKillQuery))
                    return false;
                  statement = resultKillQuery;
                  break;
                case TokenId.Stats:
                  WrapperStatement resultKillStats;
                  if (!this.ParseOptionAssignment(out resultKillStats))
                    return false;
                  statement = resultKillStats;
                  break;
                default:
                  // A plain kill target must have a nonzero entry in KillTargetTokens or pass one
                  // of the shape tests that follow. If every test fails, no statement is produced.
                  if (KillTargetTokens[(int) this.LookAheadToken.Id] == 0 && !this.AheadIsIdentifier() && !this.AheadIsTableFunctionCall() && !this.AheadIsExpressionStart() && !this.AheadIsStatementKeyword() && !this.AheadIsRankingFunctionCall())
                    return false;
                  KillStatement resultKill;
                  if (!this.ParseKillStatement(out resultKill))
                    return false;
                  statement = resultKill;
                  break;
              }
              break;
            case TokenId.Shutdown:
              NoOpStatement resultShutdown;
              if (!this.TryParseWithOption(out resultShutdown))
                return false;
              statement = resultShutdown;
              break;
            case TokenId.Get:
              TwoPartStatement2 resultGet;
              if (!this.ParseGetConversationGroupStatement(out resultGet))
                return false;
              statement = resultGet;
              break;
            case TokenId.Rename:
              RenameStatement2 resultRename;
              if (!this.ParseRenameClause(out resultRename))
                return false;
              statement = resultRename;
              break;
            case TokenId.Add:
              BlockStatement3 resultAdd;
              if (!this.ParseAddStatement(out resultAdd))
                return false;
              statement = resultAdd;
              break;
            default:
              // END counts as a statement only when CONVERSATION follows it. A bare END is left
              // for the caller, which matches the stop rule in ParseStatementList.
              if (this.AheadIsTokenSequence(TokenId.End) && this.AheadTwoIs(TokenId.Conversation))
              {
                DeleteStatementNode result17;
                if (!this.ParseEndConversation(out result17))
                  return false;
                statement = result17;
                break;
              }
              // An identifier in statement position goes to ParseEventSelect only when
              // HasNoTrailingStatement holds. Otherwise the lookahead is not recognised and false
              // is returned.
              if (this.AheadIsTokenSequence(TokenId.Identifier) && this.HasNoTrailingStatement())
              {
                ExecuteAsStatement result18;
                if (!this.ParseEventSelect(out result18))
                  return false;
                statement = result18;
                break;
              }
              return false;
          }
          break;
      }
    }
    // At most one semicolon is consumed as the terminator, so it falls inside the statement's
    // span. A further semicolon starts a new EmptyStatement on the next call.
    if (this.GetLookAheadTokenKind() == TokenId.Semicolon)
      this.Advance();
    // The start recorded by the sub-parser is overwritten with the offset captured on entry, so
    // BEGIN and KILL statements include the keyword consumed here. Example: for 'SELECT 1;' the
    // span runs from the start of SELECT to the end of the semicolon.
    statement.StartOffset = startOffset1;
    Statement statement1 = statement;
    lookAheadToken = this.Token;
    int endOffset = lookAheadToken.EndOffset;
    statement1.EndOffset = endOffset;
    return true;
  }

  /// <summary>
  /// Parses statements until the end of input or a boundary token, and always returns true. A
  /// failure is never reported through the return value; it only feeds the recovery counters
  /// described below.
  /// </summary>
  private bool ParseStatementList(out List<Statement> a)
  {
    a = new List<Statement>();
    // Both counters start at -1 and are passed by reference to SkipUnrecognizedToken and
    // FlushErrors, so their state carries across loop iterations.
    int num1 = -1;
    int num2 = -1;
    while (!this.IsAtEnd)
    {
      // The loop stops without consuming the token at GO, at END unless it begins END
      // CONVERSATION, and at CREATE followed by PROCEDURE, FUNCTION or TRIGGER. For example, 'END
      // CONVERSATION @h' is parsed as a statement, while a bare 'END' ends the list.
      if (!this.AheadIsTokenSequence(TokenId.Go) && (!this.AheadIsTokenSequence(TokenId.End) || this.AheadTwoIs(TokenId.Conversation)) && (!this.AheadIsTokenSequence(TokenId.Create) || !this.AheadSecondIsAnyOf([TokenId.Procedure, TokenId.Function, TokenId.Trigger])))
      {
        Statement statement;
        if (this.ParseStatement(out statement))
        {
          a.Add(statement);
          // FlushErrors runs after every successful statement, so the counter state left by any
          // skipped tokens before it is handed off before parsing continues.
          FlushErrors(this.CompilationUnit, ref num1, ref num2);
        }
        else
          this.SkipUnrecognizedToken(ref num1, ref num2);
      }
      else
        break;
    }
    // The final flush covers tokens skipped at the end of input or just before a boundary token.
    FlushErrors(this.CompilationUnit, ref num1, ref num2);
    return true;
  }

  /// <summary>
  /// Stricter than ParseStatementList: there is no recovery, so the first statement that fails
  /// makes the whole list fail. END stops the loop but is not consumed, so it is still the
  /// lookahead when true is returned.
  /// </summary>
  private bool ParseStatementsUntilEnd(out List<Statement> a)
  {
    a = new List<Statement>();
    while (!this.AheadIsTokenSequence(TokenId.End))
    {
      Statement statement;
      if (!this.ParseStatement(out statement))
        return false;
      a.Add(statement);
    }
    return true;
  }

  /// <summary>
  /// Parses a keyword followed by '(expr, expr)' and an optional WITHIN clause. The node's range
  /// starts at the keyword, which is consumed without checking its kind, so callers choose this
  /// method from that token.
  /// </summary>
  private bool ParseWithinFunction(out BinaryConditionNode a)
  {
    a = new BinaryConditionNode(this.LookAheadToken.TextRange);
    this.Advance();
    if (!this.TryConsumeToken(TokenId.OpenParen))
      return false;
    SqlExpression property_1;
    if (!this.ParseOrExpression(out property_1))
      return false;
    a.Left = property_1;
    if (!this.TryConsumeToken(TokenId.Comma))
      return false;
    SqlExpression property_2;
    if (!this.ParseOrExpression(out property_2))
      return false;
    a.Right = property_2;
    if (!this.TryConsumeToken(TokenId.CloseParen))
      return false;
    // The WITHIN clause is optional; when it is absent, Operator is never assigned.
    if (this.GetLookAheadTokenKind() == TokenId.Within)
    {
      FlaggedListNode result;
      if (!this.TryParseWithinGroupClause(out result))
        return false;
      a.Operator = result;
    }
    a.EndOffset = this.Token.EndOffset;
    return true;
  }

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

  /// <summary>
  /// Accepts only a local variable or a string literal. Any other token, such as a number or column
  /// name, returns false before anything is consumed.
  /// </summary>
  private bool ParseStringOrVariable(out SqlExpression val)
  {
    val = null;
    switch (this.GetLookAheadTokenKind())
    {
      case TokenId.LocalVar:
        SimpleName result1;
        if (!this.ParseStringIdentifier(out result1))
          return false;
        val = result1;
        break;
      case TokenId.StringLiteral:
        QuotedStringLiteral result2;
        if (!this.ParseStringLiteralOperand(out result2))
          return false;
        val = result2;
        break;
      default:
        return false;
    }
    val.EndOffset = this.Token.EndOffset;
    return true;
  }

  /// <summary>
  /// Parses a keyword and '(expr, expr [, expr])' followed by an optional alias. Example: for 'F(a,
  /// b) AS t', First is a, Second is b, Third stays null and Fourth is t; the alias may also be
  /// written without AS.
  /// </summary>
  private bool ParseTableFunctionWithAlias(out AssignmentNode3 a)
  {
    a = new AssignmentNode3(this.LookAheadToken.TextRange);
    this.Advance();
    if (!this.TryConsumeToken(TokenId.OpenParen))
      return false;
    SqlExpression result;
    if (!this.ParseOrExpression(out result))
      return false;
    a.First = result;
    if (!this.TryConsumeToken(TokenId.Comma))
      return false;
    SqlExpression alias;
    if (!this.ParseOrExpression(out alias))
      return false;
    a.Second = alias;
    if (this.GetLookAheadTokenKind() == TokenId.Comma)
    {
      this.Advance();
      SqlExpression period;
      if (!this.ParseOrExpression(out period))
        return false;
      a.Third = period;
    }
    if (!this.TryConsumeToken(TokenId.CloseParen))
      return false;
    // An alias is taken when AS is present or an identifier directly follows the closing
    // parenthesis. After AS, an identifier is required, otherwise the method fails.
    if (this.GetLookAheadTokenKind() == TokenId.As || this.AheadIsIdentifier())
    {
      if (this.GetLookAheadTokenKind() == TokenId.As)
        this.Advance();
      SimpleName result2;
      if (!this.ParseIdentifier(out result2))
        return false;
      a.Fourth = result2;
    }
    a.EndOffset = this.Token.EndOffset;
    return true;
  }

  /// <summary>
  /// Parses a query body and then, in this fixed order, an optional ORDER BY, any number of set
  /// operations and an optional FOR clause. ORDER BY is only looked for before the set operations,
  /// so one that appears after them is not consumed here.
  /// </summary>
  private bool ParseQuerySpecificationTail(out QueryExpressionNode a)
  {
    Token lookAheadToken = this.LookAheadToken;
    a = new QueryExpressionNode(lookAheadToken.TextRange);
    QueryExpression2 body;
    if (!this.ParseQueryExpression(out body))
      return false;
    a.Body = body;
    if (this.GetLookAheadTokenKind() == TokenId.Order)
    {
      SetClauseNode2 orderBy;
      if (!this.ParseOrderByClause(out orderBy))
        return false;
      a.Clause = orderBy;
    }
    // SetOperatorTokens is indexed by token id, and a nonzero entry marks a token that starts a
    // set operation. Each parsed operation is appended to Items in source order.
    while (SetOperatorTokens[(int) this.LookAheadToken.Id] != 0)
    {
      JoinClause2 setOperation;
      if (!this.ParseSetOperation(out setOperation))
        return false;
      a.Items.Add(setOperation);
    }
    // FOR is treated as the start of a FOR clause only when BROWSE, JSON or XML follows it. Any
    // other FOR is left unconsumed for the caller.
    bool isForClause = this.AheadIsTokenSequence(TokenId.For);
    if (isForClause)
    {
      // Peeks at the token after FOR without consuming either token.
      TokenId next = (TokenId) this.GetLookAheadTokenId(1);
      isForClause = next == TokenId.Browse || next == TokenId.Json || next == TokenId.Xml;
    }
    if (isForClause)
    {
      ForClauseNode forClause;
      if (!this.ParseForClause(out forClause))
        return false;
      a.Modifier = forClause;
    }
    a.EndOffset = this.Token.EndOffset;
    return true;
  }

  /// <summary>
  /// Parses one symmetric key option of the form KEYWORD = value. KEY_SOURCE, IDENTITY_VALUE and
  /// PROVIDER_KEY_NAME take a string literal stored in Option3, Option1 and Option2 respectively,
  /// ALGORITHM takes an algorithm stored in KeyName, and each of these records its kind with
  /// SetKeyOptionType. Any other leading token returns false.
  /// </summary>
  private bool ParseSymmetricKeyOption(out SymmetricKeyStatement a)
  {
    a = new SymmetricKeyStatement(this.LookAheadToken.TextRange);
    switch (this.GetLookAheadTokenKind())
    {
      case TokenId.Key_Source:
        this.Advance();
        a.SetKeyOptionType(SymmetricKeyOptionType.KeySource);
        if (!this.TryConsumeToken(TokenId.Equality))
          return false;
        QuotedStringLiteral keySource;
        if (!this.ParseStringLiteralOperand(out keySource))
          return false;
        a.Option3 = keySource;
        break;
      case TokenId.Algorithm:
        this.Advance();
        a.SetKeyOptionType(SymmetricKeyOptionType.Algorithm);
        if (!this.TryConsumeToken(TokenId.Equality))
          return false;
        PunctuationNode algorithm;
        if (!this.ParseEncryptionAlgorithm(out algorithm))
          return false;
        a.KeyName = algorithm;
        break;
      case TokenId.Identity_Value:
        this.Advance();
        a.SetKeyOptionType(SymmetricKeyOptionType.IdentityValue);
        if (!this.TryConsumeToken(TokenId.Equality))
          return false;
        QuotedStringLiteral identityValue;
        if (!this.ParseStringLiteralOperand(out identityValue))
          return false;
        a.Option1 = identityValue;
        break;
      case TokenId.Provider_Key_Name:
        this.Advance();
        a.SetKeyOptionType(SymmetricKeyOptionType.ProviderKeyName);
        if (!this.TryConsumeToken(TokenId.Equality))
          return false;
        QuotedStringLiteral providerKeyName;
        if (!this.ParseStringLiteralOperand(out providerKeyName))
          return false;
        a.Option2 = providerKeyName;
        break;
      // CREATION_DISPOSITION accepts only CREATE_NEW or OPEN_EXISTING after '='. Either value is
      // consumed, and any other token returns false.
      case TokenId.Creation_Disposition:
        this.Advance();
        if (!this.TryConsumeToken(TokenId.Equality))
          return false;
        switch (this.GetLookAheadTokenKind())
        {
          case TokenId.Create_New:
            this.Advance();
            break;
          case TokenId.Open_Existing:
            this.Advance();
            break;
          default:
            return false;
        }
        break;
      default:
        return false;
    }
    a.EndOffset = this.Token.EndOffset;
    return true;
  }

  /// <summary>
  /// Parses one system-time period form: AS OF x, FROM x TO y, BETWEEN x AND y, CONTAINED IN (x, y)
  /// or ALL. Every operand must be a string literal or a local variable, as checked by
  /// ParseStringOrVariable, and the form is recorded with SetPeriodType.
  /// </summary>
  private bool ParseSystemTimeClause(out SystemTimePeriod a)
  {
    a = new SystemTimePeriod(this.LookAheadToken.TextRange);
    // Each form writes to its own properties, so a reader must pick the properties that match the
    // recorded period type. AS OF uses StartColumn; FROM/TO uses PeriodStart and PeriodEnd;
    // BETWEEN uses EndColumn and RetentionPeriod; CONTAINED IN uses HistoryTable and PeriodName.
    switch (this.GetLookAheadTokenKind())
    {
      case TokenId.As:
        this.Advance();
        if (!this.TryConsumeToken(TokenId.Of))
          return false;
        SqlExpression property_1;
        if (!this.ParseStringOrVariable(out property_1))
          return false;
        a.StartColumn = property_1;
        a.SetPeriodType(SystemTimeType.AsOf);
        break;
      case TokenId.From:
        this.Advance();
        SqlExpression property_2;
        if (!this.ParseStringOrVariable(out property_2))
          return false;
        a.PeriodStart = property_2;
        if (!this.TryConsumeToken(TokenId.To))
          return false;
        SqlExpression property_3;
        if (!this.ParseStringOrVariable(out property_3))
          return false;
        a.PeriodEnd = property_3;
        a.SetPeriodType(SystemTimeType.FromTo);
        break;
      case TokenId.Between:
        this.Advance();
        SqlExpression property_4;
        if (!this.ParseStringOrVariable(out property_4))
          return false;
        a.EndColumn = property_4;
        if (!this.TryConsumeToken(TokenId.And))
          return false;
        SqlExpression property_5;
        if (!this.ParseStringOrVariable(out property_5))
          return false;
        a.RetentionPeriod = property_5;
        a.SetPeriodType(SystemTimeType.Between);
        break;
      case TokenId.Contained:
        this.Advance();
        if (!this.TryConsumeToken(TokenId.In))
          return false;
        a.SetPeriodType(SystemTimeType.ContainedIn);
        if (!this.TryConsumeToken(TokenId.OpenParen))
          return false;
        SqlExpression property_6;
        if (!this.ParseStringOrVariable(out property_6))
          return false;
        a.HistoryTable = property_6;
        if (!this.TryConsumeToken(TokenId.Comma))
          return false;
        SqlExpression property_7;
        if (!this.ParseStringOrVariable(out property_7))
          return false;
        a.PeriodName = property_7;
        if (!this.TryConsumeToken(TokenId.CloseParen))
          return false;
        break;
      // ALL takes no operands, so none of the operand properties is assigned.
      case TokenId.All:
        this.Advance();
        a.SetPeriodType(SystemTimeType.All);
        break;
      default:
        return false;
    }
    a.EndOffset = this.Token.EndOffset;
    return true;
  }

  /// <summary>
  /// Parses one option inside a SYSTEM_VERSIONING = ON (...) list: DATA_CONSISTENCY_CHECK = ON or
  /// OFF into Range, HISTORY_RETENTION_PERIOD = a number with a unit or INFINITE, and HISTORY_TABLE
  /// = a multi-part name into Start. Any other leading token returns false.
  /// </summary>
  private bool ParseTemporalRetentionOption(out PeriodDefinition a)
  {
    a = new PeriodDefinition(this.LookAheadToken.TextRange);
    TokenId key = this.GetLookAheadTokenKind();
    switch (key)
    {
      case TokenId.Data_Consistency_Check:
        this.Advance();
        if (!this.TryConsumeToken(TokenId.Equality))
          return false;
        OnOffOptionNode result1;
        if (!this.ParseOnOffOption(out result1))
          return false;
        a.Range = result1;
        break;
      case TokenId.History_Retention_Period:
        this.Advance();
        if (!this.TryConsumeToken(TokenId.Equality))
          return false;
        switch (this.GetLookAheadTokenKind())
        {
          // Example: 'HISTORY_RETENTION_PERIOD = 6 MONTHS' stores 6 in End and Months as the unit.
          // A number must be followed by one of the unit keywords, so '6' alone returns false.
          case TokenId.IntegerLiteral:
            NumericLiteral result2;
            if (!this.ParseNameLiteral(out result2))
              return false;
            a.End = result2;
            switch (this.GetLookAheadTokenKind())
            {
              // Singular and plural units map to distinct PeriodUnit values, so the form written
              // in the script is kept.
              case TokenId.Day:
                this.Advance();
                a.SetPeriodUnit(PeriodUnit.Day);
                break;
              case TokenId.Days:
                this.Advance();
                a.SetPeriodUnit(PeriodUnit.Days);
                break;
              case TokenId.Week:
                this.Advance();
                a.SetPeriodUnit(PeriodUnit.Week);
                break;
              case TokenId.Weeks:
                this.Advance();
                a.SetPeriodUnit(PeriodUnit.Weeks);
                break;
              case TokenId.Month:
                this.Advance();
                a.SetPeriodUnit(PeriodUnit.Month);
                break;
              case TokenId.Months:
                this.Advance();
                a.SetPeriodUnit(PeriodUnit.Months);
                break;
              case TokenId.Year:
                this.Advance();
                a.SetPeriodUnit(PeriodUnit.Year);
                break;
              case TokenId.Years:
                this.Advance();
                a.SetPeriodUnit(PeriodUnit.Years);
                break;
              default:
                return false;
            }
            break;
          // INFINITE is consumed without recording a value: End is not assigned and SetPeriodUnit
          // is not called.
          case TokenId.Infinite:
            this.Advance();
            break;
          default:
            return false;
        }
        break;
      default:
        // HISTORY_TABLE is handled in the default branch, after the switch cases above have been
        // ruled out.
        if (key != TokenId.History_Table)
          return false;
        this.Advance();
        if (!this.TryConsumeToken(TokenId.Equality))
          return false;
        FullyQualifiedNameNode result3;
        if (!this.ParseMultiPartIdentifier(out result3))
          return false;
        a.Start = result3;
        break;
    }
    a.EndOffset = this.Token.EndOffset;
    return true;
  }

  /// <summary>
  /// Parses SYSTEM_VERSIONING = OFF, or = ON with an optional parenthesised, comma-separated list
  /// of retention options. The leading keyword is consumed without checking its kind. OFF and a
  /// bare ON leave Items empty; 'ON (HISTORY_TABLE = dbo.H, DATA_CONSISTENCY_CHECK = ON)' fills
  /// Items with two PeriodDefinition nodes in source order.
  /// </summary>
  private bool ParseSystemVersioningOption(out ItemListNode7 a)
  {
    a = new ItemListNode7(this.LookAheadToken.TextRange);
    this.Advance();
    if (!this.TryConsumeToken(TokenId.Equality))
      return false;
    switch (this.GetLookAheadTokenKind())
    {
      case TokenId.Off:
        this.Advance();
        break;
      case TokenId.On:
        this.Advance();
        if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
        {
          // After '(' at least one option is required, so 'ON ()' returns false, and the list must
          // end with ')'.
          this.Advance();
          PeriodDefinition result1;
          if (!this.ParseTemporalRetentionOption(out result1))
            return false;
          a.Items.Add(result1);
          // Each comma must be followed by another option, so a trailing comma before ')' fails.
          while (this.GetLookAheadTokenKind() == TokenId.Comma)
          {
            this.Advance();
            PeriodDefinition result2;
            if (!this.ParseTemporalRetentionOption(out result2))
              return false;
            a.Items.Add(result2);
          }
          if (!this.TryConsumeToken(TokenId.CloseParen))
            return false;
          break;
        }
        break;
      default:
        return false;
    }
    a.EndOffset = this.Token.EndOffset;
    return true;
  }
}
