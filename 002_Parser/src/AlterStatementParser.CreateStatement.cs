/*
 * Builds syntax tree nodes for value expressions, for full-text and conversion argument lists, and
 * for every CREATE statement form. Every method follows one contract: it peeks at the next token
 * through GetLookAheadTokenKind or LookAheadToken, consumes tokens with Advance or
 * TryConsumeToken, and fills its out node. Each returns false as soon as an expected token or
 * sub-part is missing, and nothing here restores the position, so tokens already consumed stay
 * consumed. Most nodes take their starting range from the lookahead token, and on success their
 * EndOffset comes from Token, the last consumed token. Expression parsing runs from
 * ParseMultiplicativeExpression down to ParseOperandExpression, which calls back into
 * ParseExpression for parenthesised terms, while ParseCreateStatement reads the words after CREATE
 * and hands the rest to one parser per object kind.
 */
using System;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
  #region Private methods

  /// <summary>
  /// Chooses the literal parser from the next token's kind: integer, real, hex integer or quoted
  /// string. Any other kind returns false with expression still null and no token consumed. Hex
  /// integers and strings both go through ParseStringLiteral, and the out variable's type selects
  /// which form of it runs.
  /// </summary>
  private Boolean ParseLiteralExpression(out SqlExpression expression)
  {
    expression = null;

    TokenId id = GetLookAheadTokenKind();

    switch (id)
    {
      case TokenId.IntegerLiteral:
        {
          if (!ParseKeyword(out NumericLiteral numericLiteral))
            return false;

          expression = numericLiteral;
          break;
        }

      case TokenId.RealLiteral:
        {
          if (!ParseRealLiteral(out RealLiteral2 realLiteral))
            return false;

          expression = realLiteral;
          break;
        }

      case TokenId.HexIntegerLiteral:
        {
          if (!ParseStringLiteral(out NamedNode3 hexLiteral))
            return false;

          expression = hexLiteral;
          break;
        }

      case TokenId.StringLiteral:
        {
          if (!ParseStringLiteral(out QuotedStringLiteral stringLiteral))
            return false;

          expression = stringLiteral;
          break;
        }

      default:
        return false;
    }

    // Every case that reaches here has assigned expression, so it is non-null, and Token is the
    // literal's last token.
    expression.EndOffset = Token.EndOffset;

    return true;
  }

  /// <summary>
  /// Parses an operand followed by any number of *, / or % operators and returns either the operand
  /// itself or a BinaryExpression2 tree. The right side of each operator is a single operand, so
  /// the tree groups from the left.
  /// </summary>
  private Boolean ParseMultiplicativeExpression(out SqlExpression expression)
  {
    expression = null;

    // Taken before the left operand is parsed, so every binary node built below starts at the
    // first operand's first token.
    Int32 tokenStartOffset = LookAheadToken.StartOffset;

    if (!ParseOperandExpression(out SqlExpression operand))
      return false;

    expression = operand;

    // The table is indexed by token id, and a nonzero entry keeps the loop going only while the
    // next token is a multiplicative operator.
    while (MultiplicativeOperatorTokens[(Int32)LookAheadToken.Id] != 0)
    {
      OperatorType operatorType;

      switch (GetLookAheadTokenKind())
      {
        case TokenId.Multiplication:
          // The operator is consumed before the right operand is parsed, so the right side starts
          // at its own first token.
          Advance();
          operatorType = OperatorType.Multiplication;
          break;

        case TokenId.Division:
          Advance();
          operatorType = OperatorType.Division;
          break;

        case TokenId.PercentageSign:
          Advance();
          operatorType = OperatorType.Modulo;
          break;

        // Reached only if the table marks a token that none of the three cases handles; the
        // operand already parsed is then discarded by the false result.
        default:
          return false;
      }

      // Only one operand is read here, so the loop folds each operator in turn and a * b / c
      // becomes a node with the node for a * b on the left and c on the right.
      if (!ParseOperandExpression(out SqlExpression right))
        return false;

      // The range runs from the first operand's start to the end of the right side just parsed.
      BinaryExpression2 binaryExpression = new BinaryExpression2(new TextRange(tokenStartOffset, Token.EndOffset));
      binaryExpression.SetOperatorType(operatorType);
      binaryExpression.Left = expression;
      binaryExpression.Right = right;

      expression = binaryExpression;
    }

    expression.EndOffset = Token.EndOffset;

    return true;
  }

  /// <summary>
  /// Uses the same dispatch as ParseLiteralExpression but has no string case, so a quoted string
  /// returns false here without being consumed.
  /// </summary>
  private Boolean ParseNumericLiteral(out SqlExpression expression)
  {
    expression = null;

    switch (GetLookAheadTokenKind())
    {
      case TokenId.IntegerLiteral:
        {
          if (!ParseKeyword(out NumericLiteral numericLiteral))
            return false;

          expression = numericLiteral;
          break;
        }

      case TokenId.RealLiteral:
        {
          if (!ParseRealLiteral(out RealLiteral2 realLiteral))
            return false;

          expression = realLiteral;
          break;
        }

      case TokenId.HexIntegerLiteral:
        {
          if (!ParseStringLiteral(out NamedNode3 hexLiteral))
            return false;

          expression = hexLiteral;
          break;
        }

      default:
        return false;
    }

    expression.EndOffset = Token.EndOffset;

    return true;
  }

  /// <summary>
  /// Parses a restricted value: NULL, a literal marked in LiteralTokens, TRUE or FALSE, a
  /// parenthesised full expression, or a quoted string. Unlike ParseOperandExpression it accepts no
  /// variables, function calls, DEFAULT or COLLATE.
  /// </summary>
  private Boolean ParseSimpleValueExpression(out SqlExpression expression)
  {
    expression = null;

    Int32 tokenStartOffset = LookAheadToken.StartOffset;

    if (GetLookAheadTokenKind() == TokenId.Null)
    {
      // NULL is consumed first, so Token is now the NULL keyword and the node covers exactly that
      // token.
      Advance();

      expression = new EmptyTypedNode(Token.TextRange);
    }
    else if (LiteralTokens[(Int32)LookAheadToken.Id] != 0)
    {
      if (!ParseLiteralExpression(out NamedNode literal))
        return false;

      expression = literal;
    }
    else
    {
      TokenId tokenId = GetLookAheadTokenKind();

      if (tokenId == TokenId.False || tokenId == TokenId.True)
      {
        if (!ParseBooleanLiteral(out GenericNode booleanLiteral))
          return false;

        expression = booleanLiteral;
      }
      else if (tokenId == TokenId.OpenParen)
      {
        // The open parenthesis is consumed before ParseExpression, so the inner expression begins
        // at the first token inside it.
        Advance();

        if (!ParseExpression(out SqlExpression inner))
          return false;

        expression = inner;

        // A missing closing parenthesis fails the whole value even when the inner expression
        // parsed.
        if (!TryConsumeToken(TokenId.CloseParen))
          return false;

        // The wrapper keeps the parentheses in the tree. It spans from the opening to the closing
        // parenthesis, while the inner node keeps its own narrower range.
        DelegatingExpression parenthesized = new DelegatingExpression(new TextRange(tokenStartOffset, Token.EndOffset));
        parenthesized.Inner6 = expression;

        expression = parenthesized;
      }
      else if (tokenId == TokenId.StringLiteral)
      {
        if (!ParseStringLiteral(out QuotedStringLiteral stringLiteral))
          return false;

        expression = stringLiteral;
      }
      else
      {
        return false;
      }
    }

    expression.EndOffset = Token.EndOffset;

    return true;
  }

  /// <summary>
  /// Parses a single operand for the multiplicative level. The tests run in a fixed order and the
  /// first match wins: NULL, a signed operand marked in SignedOperandTokens, a local variable, a
  /// string with optional COLLATE, then TRUE or FALSE, an ODBC brace literal, DEFAULT, a ranking
  /// function call, a system value or statement keyword, a query expression, and last a
  /// parenthesised expression.
  /// </summary>
  private Boolean ParseOperandExpression(out SqlExpression expression)
  {
    expression = null;

    Int32 tokenStartOffset = LookAheadToken.StartOffset;

    if (GetLookAheadTokenKind() == TokenId.Null)
    {
      Advance();

      expression = new EmptyTypedNode(Token.TextRange);
    }
    else if (SignedOperandTokens[(Int32)LookAheadToken.Id] != 0)
    {
      if (!ParseSignedOperand(out SqlExpression signedOperand))
        return false;

      expression = signedOperand;
    }
    else
    {
      switch (GetLookAheadTokenKind())
      {
        case TokenId.LocalVar:
          {
            if (!ParseTextKeyword(out SimpleName variable))
              return false;

            expression = variable;
            break;
          }

        case TokenId.StringLiteral:
          {
            if (!ParseStringLiteral(out QuotedStringLiteral stringLiteral))
              return false;

            expression = stringLiteral;

            // A COLLATE after a string literal is folded into the same node. The collation name
            // goes into Inner, and the final EndOffset assignment stretches the node over it.
            if (GetLookAheadTokenKind() == TokenId.Collate)
            {
              Advance();

              if (!ParseIdentifier2(out SimpleName collation))
                return false;

              expression.Inner = collation;
            }

            break;
          }

        default:
          {
            TokenId tokenId = GetLookAheadTokenKind();

            if (tokenId == TokenId.False || tokenId == TokenId.True)
            {
              if (!ParseBooleanLiteral(out GenericNode booleanLiteral))
                return false;

              expression = booleanLiteral;
            }
            else if (tokenId == TokenId.OpenBrace)
            {
              if (!ParseOdbcLiteral(out OdbcExpressionNode odbcLiteral))
                return false;

              expression = odbcLiteral;
            }
            else if (tokenId == TokenId.Default)
            {
              if (!ParseDefaultKeyword(out SimpleNode defaultValue))
                return false;

              expression = defaultValue;
            }
            else if (AheadIsRankingFunctionCall())
            {
              if (!ParseFunctionCall(out TypedNodeBase functionCall))
                return false;

              expression = functionCall;
            }
            else if (SystemValueTokens[(Int32)LookAheadToken.Id] != 0 || AheadIsStatementKeyword())
            {
              if (!ParseSystemValue(out WrappedExpressionNode systemValue))
                return false;

              expression = systemValue;
            }
            else if (AheadIsExpressionStart())
            {
              if (!ParseQueryOptions(out QueryOptionsNode queryExpression))
                return false;

              expression = queryExpression;
            }
            else if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
              Advance();

              if (!ParseExpression(out SqlExpression inner))
                return false;

              expression = inner;

              if (!TryConsumeToken(TokenId.CloseParen))
                return false;

              // The wrapper starts at the saved open parenthesis and ends at the closing one, as
              // in ParseSimpleValueExpression.
              DelegatingExpression parenthesized = new DelegatingExpression(new TextRange(tokenStartOffset, Token.EndOffset));
              parenthesized.Inner6 = expression;

              expression = parenthesized;
            }
            else
            {
              return false;
            }

            break;
          }
      }
    }

    // When a COLLATE name was parsed, this makes the operand's range cover it.
    expression.EndOffset = Token.EndOffset;

    return true;
  }

  /// <summary>
  /// Parses the argument list after a full-text search keyword: a column part, a comma, the search
  /// condition, and an optional LANGUAGE argument, all inside parentheses. The node's range starts
  /// at the keyword, which is consumed without checking its kind, so the caller must already have
  /// seen it. SetFunctionParameterType records which of four column forms was used: a parenthesised
  /// column list, PROPERTY(column, 'name'), a single column, or *.
  /// </summary>
  private Boolean ParseContainsFunctionArguments(out ContainsPredicate containsPredicate)
  {
    containsPredicate = new ContainsPredicate(LookAheadToken.TextRange);

    Advance();

    if (!TryConsumeToken(TokenId.OpenParen))
      return false;

    // A second open parenthesis right after the first marks a column list, which needs at least
    // one column. For example ((a, b), 'x') adds two entries to Arguments.
    if (GetLookAheadTokenKind() == TokenId.OpenParen)
    {
      Advance();

      // The type is set before the columns are read, so a failure inside the list leaves the node
      // already marked as a column list.
      containsPredicate.SetFunctionParameterType(ContainsFunctionParameterType.ColumnList);

      if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode column))
        return false;

      containsPredicate.Arguments.Add(column);

      while (GetLookAheadTokenKind() == TokenId.Comma)
      {
        Advance();

        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode nextColumn))
          return false;

        containsPredicate.Arguments.Add(nextColumn);
      }

      if (!TryConsumeToken(TokenId.CloseParen))
        return false;
    }
    else if (AheadIsTokenSequence(TokenId.Property) && AheadTwoIs(TokenId.OpenParen))
    {
      Advance();

      containsPredicate.SetFunctionParameterType(ContainsFunctionParameterType.Property);

      if (!TryConsumeToken(TokenId.OpenParen))
        return false;

      if (!ParseIdentifier2(out SimpleName columnName))
        return false;

      // In the property form, the column goes to SearchColumns and the quoted property name to
      // SearchTerm, and Arguments stays empty.
      containsPredicate.SearchColumns = columnName;

      if (!TryConsumeToken(TokenId.Comma))
        return false;

      if (!ParseStringLiteral(out QuotedStringLiteral propertyName))
        return false;

      containsPredicate.SearchTerm = propertyName;

      if (!TryConsumeToken(TokenId.CloseParen))
        return false;
    }
    else if (IdentifierTokens[(Int32)LookAheadToken.Id] != 0 || AheadIsIdentifier())
    {
      // A single column is stored the same way as one entry of a list, and only the parameter type
      // tells the two forms apart.
      if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode singleColumn))
        return false;

      containsPredicate.Arguments.Add(singleColumn);
      containsPredicate.SetFunctionParameterType(ContainsFunctionParameterType.SingleColumn);
    }
    else if (GetLookAheadTokenKind() == TokenId.Multiplication)
    {
      if (!TryConsumeToken(TokenId.Multiplication))
        return false;

      // The star form adds nothing to Arguments, so only the parameter type records it.
      containsPredicate.SetFunctionParameterType(ContainsFunctionParameterType.Star);
    }
    else
    {
      return false;
    }

    if (!TryConsumeToken(TokenId.Comma))
      return false;

    if (!ParseOrExpression(out SqlExpression searchCondition))
      return false;

    // The search condition can be any expression that ParseOrExpression accepts, and it is
    // required after the comma.
    containsPredicate.FirstOperand = searchCondition;

    // If a further comma follows the condition, the LANGUAGE keyword must come next, and any other
    // token fails the parse.
    if (GetLookAheadTokenKind() == TokenId.Comma)
    {
      Advance();

      if (!TryConsumeToken(TokenId.Language))
        return false;

      if (!ParseOrExpression(out SqlExpression language))
        return false;

      containsPredicate.SecondOperand = language;
    }

    if (!TryConsumeToken(TokenId.CloseParen))
      return false;

    containsPredicate.EndOffset = Token.EndOffset;

    return true;
  }

  /// <summary>
  /// Parses a table-valued full-text argument list: a table name, a column part, the search text,
  /// and optionally a language and a count. These go into the IndexDefinition2 fields Owner,
  /// IndexColumns, Filegroup, PartitionScheme and Compression. The leading keyword is consumed
  /// without checking its kind.
  /// </summary>
  private Boolean ParseContainsTableFunction(out IndexDefinition2 indexDefinition)
  {
    indexDefinition = new IndexDefinition2(LookAheadToken.TextRange);

    Advance();

    if (!TryConsumeToken(TokenId.OpenParen))
      return false;

    if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode tableName))
      return false;

    indexDefinition.Owner = tableName;

    if (!TryConsumeToken(TokenId.Comma))
      return false;

    // Columns are parsed as select elements. They come either as a parenthesised list of at least
    // one element or as one element without parentheses.
    if (GetLookAheadTokenKind() == TokenId.OpenParen)
    {
      Advance();

      if (!ParseSelectElement(out AssignmentNode2 column))
        return false;

      indexDefinition.IndexColumns.Add(column);

      while (GetLookAheadTokenKind() == TokenId.Comma)
      {
        Advance();

        if (!ParseSelectElement(out AssignmentNode2 nextColumn))
          return false;

        indexDefinition.IndexColumns.Add(nextColumn);
      }

      if (!TryConsumeToken(TokenId.CloseParen))
        return false;
    }
    else if (SelectElementTokens[(Int32)LookAheadToken.Id] != 0
      || AheadIsIdentifier()
      || AheadIsTableFunctionCall()
      || AheadIsExpressionStart()
      || AheadIsNamedArgument()
      || AheadIsCompoundAssignment()
      || AheadIsStatementKeyword()
      || AheadIsRankingFunctionCall())
    {
      // A single element is accepted only when one of the lookahead tests says a select element
      // can start here. Otherwise the method returns false before consuming any column token.
      if (!ParseSelectElement(out AssignmentNode2 singleColumn))
        return false;

      indexDefinition.IndexColumns.Add(singleColumn);
    }
    else
    {
      return false;
    }

    if (!TryConsumeToken(TokenId.Comma))
      return false;

    if (!ParseOrExpression(out SqlExpression freeText))
      return false;

    // The search text is required and sits between the second comma and the optional trailing
    // arguments.
    indexDefinition.Filegroup = freeText;

    // After the search text, an optional comma introduces either LANGUAGE with a language
    // expression and an optional further count, or the count alone. For example ", LANGUAGE @l, 5"
    // fills PartitionScheme and Compression, while ", 5" fills only Compression.
    if (GetLookAheadTokenKind() == TokenId.Comma)
    {
      Advance();

      if (GetLookAheadTokenKind() == TokenId.Language)
      {
        Advance();

        if (!ParseOrExpression(out SqlExpression language))
          return false;

        indexDefinition.PartitionScheme = language;

        // The count may follow the language only after its own comma.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
          Advance();

          if (!ParseOrExpression(out SqlExpression topCount))
            return false;

          indexDefinition.Compression = topCount;
        }
      }
      else if (SelectElementTokens[(Int32)LookAheadToken.Id] != 0
        || AheadIsIdentifier()
        || AheadIsTableFunctionCall()
        || AheadIsExpressionStart()
        || AheadIsStatementKeyword()
        || AheadIsRankingFunctionCall())
      {
        // This lookahead set leaves out the named-argument and compound-assignment tests that the
        // column branch uses.
        if (!ParseOrExpression(out SqlExpression topCount))
          return false;

        indexDefinition.Compression = topCount;
      }
      else
      {
        return false;
      }
    }

    if (!TryConsumeToken(TokenId.CloseParen))
      return false;

    indexDefinition.EndOffset = Token.EndOffset;

    return true;
  }

  /// <summary>
  /// Consumes exactly one token of any kind and returns a PlainStatement covering just that token.
  /// The method always returns true.
  /// </summary>
  private Boolean ParseContinueStatement(out PlainStatement plainStatement)
  {
    plainStatement = new PlainStatement(LookAheadToken.TextRange);

    Advance();

    plainStatement.EndOffset = Token.EndOffset;

    return true;
  }

  private Boolean ParseConvertFunction(out PredicateExpression predicateExpression)
  {
    predicateExpression = new PredicateExpression(LookAheadToken.TextRange);

    Advance();

    if (!TryConsumeToken(TokenId.OpenParen))
      return false;

    if (!ParseDataType(out DataTypeSpecifier dataType))
      return false;

    predicateExpression.Selector = dataType;

    if (!TryConsumeToken(TokenId.Comma))
      return false;

    if (!ParseOrExpression(out SqlExpression value))
      return false;

    predicateExpression.WhenValue = value;

    if (GetLookAheadTokenKind() == TokenId.Comma)
    {
      Advance();

      if (!ParseOrExpression(out SqlExpression style))
        return false;

      predicateExpression.ElseValue = style;
    }

    if (!TryConsumeToken(TokenId.CloseParen))
      return false;

    // COLLATE is read only after the closing parenthesis, so it applies to the whole call rather
    // than to one argument.
    if (GetLookAheadTokenKind() == TokenId.Collate)
    {
      Advance();

      if (!ParseIdentifier2(out SimpleName collation))
        return false;

      predicateExpression.Inner = collation;
    }

    predicateExpression.EndOffset = Token.EndOffset;

    return true;
  }

  /// <summary>
  /// Dispatches a CREATE statement to the parser for its object kind, chosen from the word or words
  /// after CREATE. Every path either assigns statement or returns false, so the offsets at the end
  /// are set only on a parsed node. Kinds named by several words, such as COLUMN, DATABASE, EVENT,
  /// EXTERNAL, FULLTEXT, PARTITION and SERVER, have their first word consumed here, so the
  /// delegated parser starts at the second word.
  /// </summary>
  private Boolean ParseCreateStatement(out Statement statement)
  {
    statement = null;

    // Saved before CREATE is consumed, so the finished statement can be stretched back to cover
    // it.
    Int32 tokenStartOffset = LookAheadToken.StartOffset;

    Advance();

    Boolean isOrAlter = false;

    // Kinds marked in AlterableObjectTokens take the branch that allows OR ALTER. OR is tested
    // only inside this branch, so OR ALTER is recognised only when the table also marks OR.
    if (AlterableObjectTokens[(Int32)LookAheadToken.Id] != 0)
    {
      if (GetLookAheadTokenKind() == TokenId.Or)
      {
        Advance();

        // OR must be followed by ALTER, and CREATE OR followed by any other word fails.
        if (!TryConsumeToken(TokenId.Alter))
          return false;

        isOrAlter = true;
      }

      TokenId objectTokenId = GetLookAheadTokenKind();

      // PROC and PROCEDURE share one parser.
      if (objectTokenId == TokenId.Proc || objectTokenId == TokenId.Procedure)
      {
        if (!ParseCreateProcedure(out CreateProcedureStatement procedure))
          return false;

        statement = procedure;
      }
      else
      {
        switch (GetLookAheadTokenKind())
        {
          case TokenId.Function:
            {
              if (!ParseCreateFunction(out CreateFunctionStatement function))
                return false;

              statement = function;
              break;
            }

          case TokenId.Trigger:
            {
              if (!ParseCreateTrigger(out CreateTriggerStatement trigger))
                return false;

              statement = trigger;
              break;
            }

          case TokenId.View:
            {
              if (!ParseCreateView(out CreateViewStatement3 view))
                return false;

              statement = view;
              break;
            }

          // A kind that the table marks but this switch does not handle fails here. That happens
          // before statement is cast to AlterableStatement, which records whether OR ALTER was
          // present.
          default:
            return false;
        }
      }

      ((AlterableStatement)statement).SetOrAlter(isOrAlter);
    }
    else
    {
      // Kinds without OR ALTER support. The switch reads the same lookahead token that the table
      // test used.
      switch (GetLookAheadTokenKind())
      {
        case TokenId.Table:
          {
            if (!ParseCreateTable(out CreateTableStatement7 table))
              return false;

            statement = table;
            break;
          }

        case TokenId.Aggregate:
          {
            if (!ParseCreateAggregate(out CaseStatement2 aggregate))
              return false;

            statement = aggregate;
            break;
          }

        case TokenId.Application:
          {
            if (!ParseCreateApplicationRole(out CreateApplicationRoleStatement applicationRole))
              return false;

            statement = applicationRole;
            break;
          }

        case TokenId.Assembly:
          {
            if (!ParseCreateAssembly(out CreateAssemblyStatement assembly))
              return false;

            statement = assembly;
            break;
          }

        case TokenId.Asymmetric:
          {
            if (!ParseCreateAsymmetricKey(out MergeStatement asymmetricKey))
              return false;

            statement = asymmetricKey;
            break;
          }

        case TokenId.Availability:
          {
            if (!ParseCreateAvailabilityGroup(out CompoundStatement4 availabilityGroup))
              return false;

            statement = availabilityGroup;
            break;
          }

        case TokenId.Broker:
          {
            if (!ParseCreateBrokerPriority(out ClauseStatement2 brokerPriority))
              return false;

            statement = brokerPriority;
            break;
          }

        case TokenId.Certificate:
          {
            if (!ParseCreateCertificate(out CreateIndexStatement3 certificate))
              return false;

            statement = certificate;
            break;
          }

        // COLUMN is consumed, so the next word, ENCRYPTION or MASTER, chooses between the two
        // column key parsers.
        case TokenId.Column:
          {
            Advance();

            switch (GetLookAheadTokenKind())
            {
              case TokenId.Encryption:
                {
                  if (!ParseCreateColumnEncryptionKey(out WhenStatement columnEncryptionKey))
                    return false;

                  statement = columnEncryptionKey;
                  break;
                }

              case TokenId.Master:
                {
                  if (!ParseCreateColumnMasterKey(out NameListStatement columnMasterKey))
                    return false;

                  statement = columnMasterKey;
                  break;
                }

              default:
                return false;
            }

            break;
          }

        case TokenId.Contract:
          {
            if (!ParseCreateContractStatement(out TwoChildStatement contract))
              return false;

            statement = contract;
            break;
          }

        case TokenId.Credential:
          {
            if (!ParseCreateCredential(out BinaryStatement credential))
              return false;

            statement = credential;
            break;
          }

        case TokenId.Cryptographic:
          {
            if (!ParseCreateCryptographicProvider(out PairStatement3 cryptographicProvider))
              return false;

            statement = cryptographicProvider;
            break;
          }

        // After DATABASE, the words AUDIT, ENCRYPTION and SCOPED select specific objects. Any
        // identifier instead is taken as the name of a new database.
        case TokenId.Database:
          {
            Advance();

            switch (GetLookAheadTokenKind())
            {
              case TokenId.Audit:
                {
                  if (!ParseCreateDatabaseAuditSpecification(out ListStatement auditSpecification))
                    return false;

                  statement = auditSpecification;
                  break;
                }

              case TokenId.Encryption:
                {
                  if (!ParseCreateDatabaseEncryptionKey(out PairStatement4 encryptionKey))
                    return false;

                  statement = encryptionKey;
                  break;
                }

              case TokenId.Scoped:
                {
                  // SCOPED is consumed here as well, so ParseCreateDatabaseScopedCredential starts
                  // at the word after it.
                  Advance();

                  if (!ParseCreateDatabaseScopedCredential(out TripleBodyStatement scopedCredential))
                    return false;

                  statement = scopedCredential;
                  break;
                }

              default:
                {
                  if (IdentifierTokens[(Int32)LookAheadToken.Id] != 0 || AheadIsIdentifier())
                  {
                    if (!ParseCreateDatabase(out ExecuteStatement database))
                      return false;

                    statement = database;
                  }
                  else
                  {
                    return false;
                  }

                  break;
                }
            }

            break;
          }

        case TokenId.Default:
          {
            if (!ParseCreateDefault(out IdentifierExpressionPair defaultObject))
              return false;

            statement = defaultObject;
            break;
          }

        case TokenId.Endpoint:
          {
            if (!ParseCreateEndpoint(out TableSourceClause endpoint))
              return false;

            statement = endpoint;
            break;
          }

        case TokenId.Event:
          {
            Advance();

            switch (GetLookAheadTokenKind())
            {
              case TokenId.Notification:
                {
                  if (!ParseCreateEventNotification(out MultiBlockStatement eventNotification))
                    return false;

                  statement = eventNotification;
                  break;
                }

              case TokenId.Session:
                {
                  if (!ParseCreateEventSession(out MultiPartStatement eventSession))
                    return false;

                  statement = eventSession;
                  break;
                }

              default:
                return false;
            }

            break;
          }

        // EXTERNAL is consumed, and the second word selects one of six external object parsers.
        // Any other word fails.
        case TokenId.External:
          {
            Advance();

            switch (GetLookAheadTokenKind())
            {
              case TokenId.Data:
                {
                  if (!ParseCreateExternalDataSource(out AlterStatement dataSource))
                    return false;

                  statement = dataSource;
                  break;
                }

              case TokenId.File:
                {
                  if (!ParseCreateExternalFileFormat(out GroupedItemsStatement fileFormat))
                    return false;

                  statement = fileFormat;
                  break;
                }

              case TokenId.Language:
                {
                  if (!ParseCreateExternalLanguage(out CreateExternalLanguageStatement language))
                    return false;

                  statement = language;
                  break;
                }

              case TokenId.Library:
                {
                  if (!ParseCreateExternalLibrary(out MergeStatementNode library))
                    return false;

                  statement = library;
                  break;
                }

              case TokenId.Resource:
                {
                  if (!ParseCreateExternalResourcePool(out ListStatementNode2 resourcePool))
                    return false;

                  statement = resourcePool;
                  break;
                }

              case TokenId.Table:
                {
                  if (!ParseCreateExternalTable(out CreateExternalTableStatement externalTable))
                    return false;

                  statement = externalTable;
                  break;
                }

              default:
                return false;
            }

            break;
          }

        case TokenId.Fulltext:
          {
            // FULLTEXT is consumed, and CATALOG, INDEX or STOPLIST selects the parser.
            Advance();

            switch (GetLookAheadTokenKind())
            {
              case TokenId.Catalog:
                {
                  if (!ParseCreateFulltextCatalog(out RowSourceStatement catalog))
                    return false;

                  statement = catalog;
                  break;
                }

              case TokenId.Index:
                {
                  if (!ParseCreateFulltextIndex(out ExecuteStatement2 fulltextIndex))
                    return false;

                  statement = fulltextIndex;
                  break;
                }

              case TokenId.Stoplist:
                {
                  if (!ParseCreateFullTextStoplist(out ConditionalStatement5 stoplist))
                    return false;

                  statement = stoplist;
                  break;
                }

              default:
                return false;
            }

            break;
          }

        default:
          {
            // Index forms marked in IndexTokens are tested before the keyword switch, so those
            // tokens never reach the cases below.
            if (IndexTokens[(Int32)LookAheadToken.Id] != 0)
            {
              if (!ParseCreateIndex(out CreateIndexStatement4 index))
                return false;

              statement = index;
              break;
            }

            switch (GetLookAheadTokenKind())
            {
              case TokenId.Login:
                {
                  if (!ParseCreateLogin(out CreateStatementNode login))
                    return false;

                  statement = login;
                  break;
                }

              case TokenId.Master:
                {
                  if (!ParseCreateMasterKey(out ExpressionStatement2 masterKey))
                    return false;

                  statement = masterKey;
                  break;
                }

              case TokenId.Message:
                {
                  if (!ParseCreateMessageType(out ThreeOperandStatement messageType))
                    return false;

                  statement = messageType;
                  break;
                }

              case TokenId.Partition:
                {
                  // PARTITION is consumed, and FUNCTION or SCHEME chooses the parser.
                  Advance();

                  switch (GetLookAheadTokenKind())
                  {
                    case TokenId.Function:
                      {
                        if (!ParseCreatePartitionFunction(out CompoundStatement3 partitionFunction))
                          return false;

                        statement = partitionFunction;
                        break;
                      }

                    case TokenId.Scheme:
                      {
                        if (!ParseCreatePartitionScheme(out NameListNode partitionScheme))
                          return false;

                        statement = partitionScheme;
                        break;
                      }

                    default:
                      return false;
                  }

                  break;
                }

              case TokenId.Queue:
                {
                  if (!ParseCreateQueue(out CreateTableStatement8 queue))
                    return false;

                  statement = queue;
                  break;
                }

              case TokenId.Remote:
                {
                  if (!ParseCreateRemoteServiceBinding(out DeclarationStatement remoteServiceBinding))
                    return false;

                  statement = remoteServiceBinding;
                  break;
                }

              case TokenId.Resource:
                {
                  if (!ParseCreateResourcePool(out AlterResourcePoolAffinityStatement resourcePool))
                    return false;

                  statement = resourcePool;
                  break;
                }

              case TokenId.Role:
                {
                  if (!ParseCreateRole(out TwoBranchStatement role))
                    return false;

                  statement = role;
                  break;
                }

              case TokenId.Route:
                {
                  if (!ParseCreateRoute(out MergeStatement3 route))
                    return false;

                  statement = route;
                  break;
                }

              case TokenId.Rule:
                {
                  if (!ParseCreateRule(out AssignmentNode7 rule))
                    return false;

                  statement = rule;
                  break;
                }

              case TokenId.Schema:
                {
                  if (!ParseCreateSchema(out ValueListNode schema))
                    return false;

                  statement = schema;
                  break;
                }

              case TokenId.Search:
                {
                  if (!ParseCreateSearchPropertyList(out AssignmentStatement2 searchPropertyList))
                    return false;

                  statement = searchPropertyList;
                  break;
                }

              case TokenId.Security:
                {
                  if (!ParseCreateSecurityPolicy(out CompoundStatement securityPolicy))
                    return false;

                  statement = securityPolicy;
                  break;
                }

              case TokenId.Selective:
                {
                  if (!ParseCreateSelectiveXmlIndex(out CreateSelectiveXmlIndexStatement selectiveXmlIndex))
                    return false;

                  statement = selectiveXmlIndex;
                  break;
                }

              case TokenId.Sequence:
                {
                  if (!ParseCreateSequence(out CreateSequenceStatement2 sequence))
                    return false;

                  statement = sequence;
                  break;
                }

              case TokenId.Server:
                {
                  // SERVER is consumed, and AUDIT or ROLE follows.
                  Advance();

                  switch (GetLookAheadTokenKind())
                  {
                    case TokenId.Audit:
                      {
                        // AUDIT is consumed too, so the choice rests on the word after it.
                        // SPECIFICATION selects an audit specification, and an identifier selects
                        // a server audit with that name.
                        Advance();

                        if (AheadIsTokenSequence(TokenId.Specification))
                        {
                          if (!ParseCreateServerAuditSpecification(out MergeStatement6 auditSpecification))
                            return false;

                          statement = auditSpecification;
                        }
                        else if (AheadIsIdentifier())
                        {
                          if (!ParseCreateServerAuditStatement(out CreateServerAuditStatement serverAudit))
                            return false;

                          statement = serverAudit;
                        }
                        else
                        {
                          return false;
                        }

                        break;
                      }

                    case TokenId.Role:
                      {
                        if (!ParseCreateServerRole(out PairedExpressionNode serverRole))
                          return false;

                        statement = serverRole;
                        break;
                      }

                    default:
                      return false;
                  }

                  break;
                }

              case TokenId.Service:
                {
                  if (!ParseCreateService(out TsqlListStatement service))
                    return false;

                  statement = service;
                  break;
                }

              case TokenId.Create:
                {
                  if (!ParseCreateGenericStatement(out CreateGenericStatement genericStatement))
                    return false;

                  statement = genericStatement;
                  break;
                }

              case TokenId.Statistics:
                {
                  if (!ParseCreateStatisticsStatement(out TableDefinitionStatement2 statistics))
                    return false;

                  statement = statistics;
                  break;
                }

              case TokenId.Symmetric:
                {
                  if (!ParseCreateSymmetricKeyStatement(out CaseStatement symmetricKey))
                    return false;

                  statement = symmetricKey;
                  break;
                }

              case TokenId.Synonym:
                {
                  if (!ParseCreateSynonymStatement(out CreateSynonymStatement synonym))
                    return false;

                  statement = synonym;
                  break;
                }

              case TokenId.Type:
                {
                  if (!ParseCreateType(out CreateTypeNode type))
                    return false;

                  statement = type;
                  break;
                }

              case TokenId.User:
                {
                  if (!ParseCreateUserStatement(out CreateUserTypeStatement user))
                    return false;

                  statement = user;
                  break;
                }

              case TokenId.Workload:
                {
                  if (!ParseCreateWorkloadGroup(out MultiPartStatement3 workloadGroup))
                    return false;

                  statement = workloadGroup;
                  break;
                }

              default:
                {
                  // These are the last index forms tried: SPATIAL INDEX as a two-token sequence,
                  // or PRIMARY or XML for XML indexes. Anything else fails the whole CREATE.
                  if (AheadIsTokenSequence(TokenId.Spatial, TokenId.Index))
                  {
                    if (!ParseCreateSpatialIndex(out ControlStatement spatialIndex))
                      return false;

                    statement = spatialIndex;
                  }
                  else
                  {
                    TokenId indexTokenId = GetLookAheadTokenKind();

                    if (indexTokenId == TokenId.Primary || indexTokenId == TokenId.Xml)
                    {
                      if (!ParseCreateXmlIndex(out LoopStatement xmlIndex))
                        return false;

                      statement = xmlIndex;
                    }
                    else
                    {
                      return false;
                    }
                  }

                  break;
                }
            }

            break;
          }
      }
    }

    // The start is pulled back to CREATE and the end is taken from the last consumed token. This
    // makes the node cover the whole statement, including any words consumed in this method.
    statement.StartOffset = tokenStartOffset;
    statement.EndOffset = Token.EndOffset;

    return true;
  }

  private Boolean ParseVariableAssignment(out LikePredicate likePredicate)
  {
    likePredicate = new LikePredicate(LookAheadToken.TextRange);

    if (!ParseTextKeyword(out SimpleName variable))
      return false;

    likePredicate.Operand = variable;

    if (!ParseDataType(out DataTypeSpecifier dataType))
      return false;

    likePredicate.Pattern = dataType;

    likePredicate.EndOffset = Token.EndOffset;

    return true;
  }

  /// <summary>
  /// Consumes the token ahead without checking its kind, then parses a comma-separated list of at
  /// least one key value closed by a parenthesis. Each value becomes an entry in Statements, in
  /// source order.
  /// </summary>
  private Boolean ParseColumnEncryptionKeyValues(out StatementBlock4 statementBlock)
  {
    statementBlock = new StatementBlock4(LookAheadToken.TextRange);

    Advance();

    if (!ParseColumnEncryptionKeyValue(out ColumnEncryptionKeySubItem subItem))
      return false;

    statementBlock.Statements.Add(subItem);

    while (GetLookAheadTokenKind() == TokenId.Comma)
    {
      Advance();

      if (!ParseColumnEncryptionKeyValue(out ColumnEncryptionKeySubItem nextSubItem))
        return false;

      statementBlock.Statements.Add(nextSubItem);
    }

    if (!TryConsumeToken(TokenId.CloseParen))
      return false;

    statementBlock.EndOffset = Token.EndOffset;

    return true;
  }

  /// <summary>
  /// Parses one NAME = value pair, where the name decides both the sub-item type and which part is
  /// filled. The master key name goes to PrimaryPart, the algorithm string to SecondaryPart, and
  /// the encrypted value to TertiaryPart. Each item fills exactly one part, so a complete set
  /// spreads over several items. Any other leading token returns false without being consumed.
  /// </summary>
  private Boolean ParseColumnEncryptionKeyValue(out ColumnEncryptionKeySubItem subItem)
  {
    subItem = new ColumnEncryptionKeySubItem(LookAheadToken.TextRange);

    switch (GetLookAheadTokenKind())
    {
      case TokenId.Column_Master_Key:
        {
          Advance();

          subItem.SetSubItemType(CreateColumnEncryptionKeySubItemType.ColumnMasterKey);

          if (!TryConsumeToken(TokenId.Equality))
            return false;

          // The master key is named by an identifier, unlike the other two values, which are
          // literals.
          if (!ParseIdentifier2(out SimpleName masterKeyName))
            return false;

          subItem.PrimaryPart = masterKeyName;
          break;
        }

      case TokenId.Algorithm:
        {
          Advance();

          subItem.SetSubItemType(CreateColumnEncryptionKeySubItemType.ColumnMasterKeAlgorithm);

          if (!TryConsumeToken(TokenId.Equality))
            return false;

          if (!ParseStringLiteral(out QuotedStringLiteral algorithm))
            return false;

          subItem.SecondaryPart = algorithm;
          break;
        }

      case TokenId.Encrypted_Value:
        {
          Advance();

          subItem.SetSubItemType(CreateColumnEncryptionKeySubItemType.EncryptedValue);

          if (!TryConsumeToken(TokenId.Equality))
            return false;

          // The encrypted value uses the ParseStringLiteral form with a NamedNode3 result, the
          // same form ParseLiteralExpression uses for hex integers.
          if (!ParseStringLiteral(out NamedNode3 encryptedValue))
            return false;

          subItem.TertiaryPart = encryptedValue;
          break;
        }

      default:
        return false;
    }

    subItem.EndOffset = Token.EndOffset;

    return true;
  }

  /// <summary>
  /// Parses a contract after its keyword, which is consumed without checking its kind. It reads a
  /// name into LeftOperand, an optional AUTHORIZATION owner into RightOperand, and then a
  /// parenthesised list of at least one ParseContractItem result, kept in order in ListItems. A
  /// comma just before the closing parenthesis fails, because the loop always expects another item
  /// after a comma.
  /// </summary>
  private Boolean ParseCreateContractStatement(out TwoChildStatement contract)
  {
    contract = new TwoChildStatement(LookAheadToken.TextRange);

    Advance();

    if (!ParseIdentifier2(out SimpleName contractName))
      return false;

    contract.LeftOperand = contractName;

    if (GetLookAheadTokenKind() == TokenId.Authorization)
    {
      Advance();

      if (!ParseIdentifier2(out SimpleName ownerName))
        return false;

      contract.RightOperand = ownerName;
    }

    if (!TryConsumeToken(TokenId.OpenParen))
      return false;

    if (!ParseContractItem(out UnaryNode item))
      return false;

    contract.ListItems.Add(item);

    while (GetLookAheadTokenKind() == TokenId.Comma)
    {
      Advance();

      if (!ParseContractItem(out UnaryNode nextItem))
        return false;

      contract.ListItems.Add(nextItem);
    }

    if (!TryConsumeToken(TokenId.CloseParen))
      return false;

    contract.EndOffset = Token.EndOffset;

    return true;
  }
  #endregion
}
