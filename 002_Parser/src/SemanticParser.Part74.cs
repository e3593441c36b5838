/*
 * Turns token sequences for many clauses of one SQL dialect into syntax tree nodes, one
 * recursive-descent method per clause. Each method builds its node from the range of the next
 * unconsumed token, moves forward with Advance or ConsumeToken, fills the node, and sets EndOffset
 * from the last consumed token. On any mismatch a method returns false and leaves its out node
 * partly filled; none of these methods rewinds the tokens it has already passed. Methods call one
 * another: joins, IN predicates, merge statements and set operators reach into full selects,
 * expressions and table references. Lookup tables indexed by token id decide whether some optional
 * branches are taken.
 */
using Parser;
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

using System;
using System.Linq;
using System.Text;

internal sealed partial class Db2SemanticParser : BaseSemantic
{
    /// <summary>
    /// Skips the leading token the caller has already matched, then expects either BY DEFAULT or
    /// ALWAYS. For example, the tokens "BY DEFAULT" consume two tokens and record
    /// GeneratedByDefault, while "ALWAYS" consumes one and records GeneratedAlways. Any other token
    /// returns false before EndOffset is set.
    /// </summary>
    private bool ParseIdentityGeneration(
        out GenerationAlterationNode generationClause)
    {
        var generationClauseToken = LookAheadToken;
        generationClause = new GenerationAlterationNode(generationClauseToken.TextRange);
        Advance();

        var currentToken = CurrentTokenId();
        switch (currentToken)
        {
            // BY alone is not enough: DEFAULT must follow immediately, otherwise the method fails
            // with BY already consumed.
            case TokenId.By:
                Advance();
                if (!ConsumeToken(TokenId.Default))
                    return false;
                generationClause.SetAlterationType(GenerationAlterationType.GeneratedByDefault);
                break;
            case TokenId.Always:
                Advance();
                generationClause.SetAlterationType(GenerationAlterationType.GeneratedAlways);
                break;
            default:
                return false;
        }
        // Token now refers to the last keyword consumed, so the node's range runs from the leading
        // token through DEFAULT or ALWAYS.
        generationClause.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses one "name = identifier" pair for a diagnostics item list. The left side comes from
    /// ParseQualifiedName and is stored in Name, and the right side is a plain identifier stored in
    /// Column. The equals sign is required, and there is no fallback when it is missing. The node's
    /// start comes from the token before the name is parsed, so the range covers the whole pair.
    /// </summary>
    private bool ParseNamedValue(
        out ReferencePairNode getDiagnosticsStatementItem)
    {
        getDiagnosticsStatementItem = new ReferencePairNode(LookAheadToken.TextRange);

        if (!ParseQualifiedName(
            out QualifiedName2 targetSpecification))
            return false;
        getDiagnosticsStatementItem.Name = targetSpecification;

        if (!ConsumeToken(TokenId.Equality))
            return false;

        if (!ParseIdentifier(
            out IdentifierExpression targetIdentifier))
            return false;
        getDiagnosticsStatementItem.Column = targetIdentifier;

        getDiagnosticsStatementItem.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword, then reads an optional scope, a required exception keyword and an
    /// optional second exception keyword with an expression. After that come one or more name/value
    /// pairs from ParseNamedValue. For example, CURRENT followed by the keyword and the items "x =
    /// a, y = b" sets the Current scope and leaves two entries in Items. If no scope keyword is
    /// present, SetScope is never called and the node keeps whatever default it starts with.
    /// </summary>
    private bool ParseGetDiagnostics(
        out GetDiagnosticsStatement getDiagnosticsStatement)
    {
        var startToken = LookAheadToken;
        getDiagnosticsStatement = new GetDiagnosticsStatement(startToken.TextRange);

        Advance();

        var currentToken = CurrentTokenId();
        // The outer test makes the scope optional: only these two keywords enter the switch, and
        // any other token falls straight through to the required keyword.
        if (currentToken == TokenId.Current ||
            currentToken == TokenId.Stacked)
        {
            currentToken = CurrentTokenId();
            switch (currentToken)
            {
                case TokenId.Current:
                    Advance();
                    getDiagnosticsStatement.SetScope(GetDiagnosticsScope.Current);
                    break;
                case TokenId.Stacked:
                    Advance();
                    getDiagnosticsStatement.SetScope(GetDiagnosticsScope.Stacked);
                    break;
                default:
                    return false;
            }
        }

        if (!ConsumeToken(TokenId.Exception))
            return false;

        // A second exception keyword right after the first marks the detailed form, which carries
        // an expression stored in Target.
        currentToken = CurrentTokenId();
        if (currentToken == TokenId.Exception)
        {
            Advance();
            getDiagnosticsStatement.SetDetailed(true);

            if (!ParseOrExpression(
                out Expression exceptionNumberExpression))
                return false;

            getDiagnosticsStatement.Target = exceptionNumberExpression;
        }

        // At least one item is mandatory; an empty item list makes the whole statement fail.
        if (!ParseNamedValue(
            out ReferencePairNode getDiagnosticsStatementItemOne))
            return false;

        getDiagnosticsStatement.Items.Add(getDiagnosticsStatementItemOne);

        // Comma-separated items are gathered until the next token is not a comma, so a trailing
        // comma fails inside ParseNamedValue.
        while (CurrentTokenId() == TokenId.Comma)
        {
            Advance();

            if (!ParseNamedValue(
                out ReferencePairNode getDiagnosticsStatementItem))
                return false;

            getDiagnosticsStatement.Items.Add(getDiagnosticsStatementItem);
        }

        getDiagnosticsStatement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword and reads a single identifier into the Label of a GotoNode. No
    /// other tokens are consumed, so anything after the label is left for the caller.
    /// </summary>
    private bool ParseLeaveStatement(
         out GotoNode goToStatement)
    {
        var iterateStatementToken = LookAheadToken;
        goToStatement = new GotoNode(iterateStatementToken.TextRange);
        Advance();

        if (!ParseIdentifier(out IdentifierExpression labelName))
            return false;
        goToStatement.Label = labelName;

        goToStatement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one grantee. If the next token is marked in GrantAuthorizationTokens, one of GROUP,
    /// ROLE or USER must follow, together with a qualified name. If it is not marked, only PUBLIC
    /// is accepted, and PUBLIC has no name attached. For example, "ROLE a.b" records the Role type
    /// with Principal set to a.b, while "PUBLIC" records only the Public type.
    /// </summary>
    private bool ParseGrantAuthorization(
        out GrantItem grantAuthorization)
    {
        grantAuthorization = new GrantItem(LookAheadToken.TextRange);

        var nextTokenId = LookAheadToken.Id;
        // A nonzero entry in the table means the token belongs to the set of grantee kinds. A
        // token that is in the table but is none of the three keywords still reaches the default
        // branch and fails.
        if (GrantAuthorizationTokens[(int)nextTokenId] != 0)
        {
            var currentToken = CurrentTokenId();
            switch (currentToken)
            {
                case TokenId.Group:
                    Advance();
                    grantAuthorization.SetAuthorizationType(GrantAuthorizationItemType.Group);
                    break;
                case TokenId.Role:
                    Advance();
                    grantAuthorization.SetAuthorizationType(GrantAuthorizationItemType.Role);
                    break;
                case TokenId.User:
                    Advance();
                    grantAuthorization.SetAuthorizationType(GrantAuthorizationItemType.User);
                    break;
                default:
                    return false;
            }

            if (!ParseQualifiedName2(
                out QualifiedName2 authorizationName))
                return false;
            grantAuthorization.Principal = authorizationName;
        }
        else if (CurrentTokenId() == TokenId.Public)
        {
            // The check just above guarantees PUBLIC is next, so this consume only advances past
            // it.
            if (!ConsumeToken(TokenId.Public))
                return false;
            grantAuthorization.SetAuthorizationType(GrantAuthorizationItemType.Public);
        }
        else
            return false;
        grantAuthorization.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one privilege keyword and records it with SetItemType. Only REFERENCES and UPDATE may
    /// be followed by a parenthesised, comma-separated column list. Any other token returns false
    /// without advancing.
    /// </summary>
    private bool ParseGrantPrivilege(
        out GrantStatement2 grantPrivilegeClause)
    {
        grantPrivilegeClause = new GrantStatement2(LookAheadToken.TextRange);

        var currentToken = CurrentTokenId();
        switch (currentToken)
        {
            case TokenId.Alter:
                Advance();
                grantPrivilegeClause.SetItemType(GrantItemType.Alter);
                break;
            case TokenId.Control:
                Advance();
                grantPrivilegeClause.SetItemType(GrantItemType.Control);
                break;
            case TokenId.Delete:
                Advance();
                grantPrivilegeClause.SetItemType(GrantItemType.Delete);
                break;
            case TokenId.Index:
                Advance();
                grantPrivilegeClause.SetItemType(GrantItemType.Index);
                break;
            case TokenId.Insert:
                Advance();
                grantPrivilegeClause.SetItemType(GrantItemType.Insert);
                break;
            case TokenId.References:
                Advance();
                grantPrivilegeClause.SetItemType(GrantItemType.References);
                // The column list is optional. When present it needs at least one identifier and a
                // closing parenthesis, and the names are collected in Grantees.
                if (CurrentTokenId() == TokenId.OpenParen)
                {
                    Advance();

                    if (!ParseIdentifier(
                        out IdentifierExpression columnName))
                        return false;
                    grantPrivilegeClause.Grantees.Add(columnName);

                    while (CurrentTokenId() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseIdentifier(
                            out IdentifierExpression columnName2))
                            return false;
                        grantPrivilegeClause.Grantees.Add(columnName2);
                    }

                    if (!ConsumeToken(TokenId.CloseParen))
                        return false;
                }
                break;
            case TokenId.Select:
                Advance();
                grantPrivilegeClause.SetItemType(GrantItemType.Select);
                break;
            case TokenId.Update:
                Advance();
                grantPrivilegeClause.SetItemType(GrantItemType.Update);
                // The UPDATE column list follows the same shape as the REFERENCES one, but its
                // names go into Objects rather than Grantees.
                if (CurrentTokenId() == TokenId.OpenParen)
                {
                    Advance();

                    if (!ParseIdentifier(
                        out IdentifierExpression columnName3))
                        return false;
                    grantPrivilegeClause.Objects.Add(columnName3);

                    while (CurrentTokenId() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseIdentifier(
                            out IdentifierExpression columnName4))
                            return false;
                        grantPrivilegeClause.Objects.Add(columnName4);
                    }

                    if (!ConsumeToken(TokenId.CloseParen))
                        return false;
                }
                break;
            default:
                return false;
        }
        grantPrivilegeClause.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword, requires BY, then collects one or more comma-separated
    /// expressions as GROUP BY items. For example, "x BY a, b + 1" consumes all six tokens and
    /// yields two items. The node's range starts at the skipped keyword.
    /// </summary>
    private bool ParseValueList(
        out GroupByStatement grantStatement)
    {
        grantStatement = new GroupByStatement(LookAheadToken.TextRange);
        Advance();

        if (!ConsumeToken(TokenId.By))
            return false;

        if (!ParseExpressionItem(
            out GroupByItemNode grantOptionFor))
            return false;
        grantStatement.GroupByItemList.Add(grantOptionFor);

        while (CurrentTokenId() == TokenId.Comma)
        {
            Advance();

            if (!ParseExpressionItem(
                out GroupByItemNode grantOptionFor2))
                return false;
            grantStatement.GroupByItemList.Add(grantOptionFor2);
        }
        grantStatement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Wraps one full expression from ParseOrExpression in a GroupByItemNode. The item has no
    /// ordering or modifier part; its range covers only the expression.
    /// </summary>
    private bool ParseExpressionItem(
        out GroupByItemNode grantPrivilegeOption)
    {
        grantPrivilegeOption = new GroupByItemNode(LookAheadToken.TextRange);

        if (!ParseOrExpression(
            out Expression expression))
            return false;
        grantPrivilegeOption.Expression = expression;

        grantPrivilegeOption.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// handlerCondition
    ///   : SQLEXCEPTION 
    /// 	| SQLWARNING
    /// 	| NOT FOUND 
    /// 	| SQLSTATE VALUE? sqlState 
    /// 	| conditionName
    /// </summary>
    /// <returns></returns>
    private bool ParseHandlerCondition(
        out HandlerConditionNode handlerCondition)
    {
        // The node is created before the switch, so its range starts at the first condition token.
        // This holds even for the two-word forms and for forms with an optional VALUE keyword.
        handlerCondition = new HandlerConditionNode(LookAheadToken.TextRange);

        var currentToken = CurrentTokenId();
        switch (currentToken)
        {
            case TokenId.Sqlexception:
                Advance();
                handlerCondition.SetConditionType(HandlerConditionType.SqlException);
                break;
            case TokenId.Sqlwarning:
                Advance();
                handlerCondition.SetConditionType(HandlerConditionType.SqlWarning);
                break;
            case TokenId.Not:
                Advance();

                if (!ConsumeToken(TokenId.Found))
                    return false;
                handlerCondition.SetConditionType(HandlerConditionType.NotFound);
                break;
            case TokenId.Sqlstate:
                Advance();
                // VALUE is optional noise here; skipping it lets "SQLSTATE VALUE x" and "SQLSTATE
                // x" produce the same node.
                if (CurrentTokenId() == TokenId.Value)
                {
                    Advance();
                }

                if (!ParseOrExpression(
                    out Expression expression))
                    return false;
                handlerCondition.Condition = expression;   //sqlState

                handlerCondition.SetConditionType(HandlerConditionType.SqlState);
                break;
            default:
                // A condition name is accepted only when the token is a non-reserved word. This
                // keeps reserved keywords from being read as names, and any other token fails
                // without advancing.
                if (IsNonReservedWord())
                {
                    if (!ParseIdentifier(
                        out IdentifierExpression conditionName))
                        return false;
                    handlerCondition.Body = conditionName;

                    handlerCondition.SetConditionType(HandlerConditionType.Named);
                }
                else
                    return false;
                break;
        }
        handlerCondition.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads a name in one of three forms: a plain identifier, a quoted identifier, or a colon
    /// followed by an identifier. Each form yields a different result object. The plain form
    /// replaces the node with IdentifierExpression.ParseCurrent, and the quoted form builds a
    /// BracketedIdentifier3 from the token text. The colon form keeps the node created at the start
    /// and sets its name with SetName. Any other first token returns false without consuming
    /// anything.
    /// </summary>
    private bool ParseName(
        out IdentifierExpression iteratorName)
    {
        var startToken = LookAheadToken;
        iteratorName = new IdentifierExpression(startToken.TextRange);

        var currentToken = CurrentTokenId();
        switch (currentToken)
        {
            case TokenId.Identifier:
                Advance();
                // Advance comes first so that ParseCurrent sees the identifier as the current
                // token.
                iteratorName = IdentifierExpression.ParseCurrent(this);
                break;
            case TokenId.QuotedIdentifier:
                Advance();
                iteratorName = new BracketedIdentifier3(TokenText, Token.TextRange);
                break;
            case TokenId.Colon:
                Advance();
                if (!ConsumeToken(TokenId.Identifier))
                    return false;

                // The stored name is a resolved prefix string followed by the identifier's text.
                // The node's range starts at the colon because this node was created before
                // Advance.
                iteratorName.SetName(StringResolver.GetString(-322521102) + TokenText);
                break;
            default:
                return false;
        }
        iteratorName.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Fails without consuming anything when IsExpressionEnd reports that no name can start here.
    /// Otherwise it tries ParseName first and, if that fails, falls back to
    /// IdentifierExpression.ParseNext. It returns true whenever the expression-end check passes,
    /// whichever path produced the name.
    /// </summary>
    private bool ParseOptionalName(
        out IdentifierExpression labelName)
    {
        var iteratorNameClauseToken = LookAheadToken;
        labelName = new IdentifierExpression(iteratorNameClauseToken.TextRange);

        if (IsExpressionEnd())
            return false;

        if (!ParseName(out IdentifierExpression labelNameTemp))
        {
            labelName = IdentifierExpression.ParseNext(this);
        }
        else
        {
            labelName = labelNameTemp;
        }
        labelName.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// restartOption
    /// 	: RESTART ( WITH numericConstant )? 
    /// 	| SET (
    /// 		INCREMENT BY numericConstant 
    /// 		| MINVALUE numericConstant 
    /// 		| NO MINVALUE 
    /// 		| MAXVALUE numericConstant 
    /// 		| NO MAXVALUE 
    /// 		| ( NO CYCLE | CYCLE ) 
    /// 		| ( NO CACHE | CACHE numericConstant ) 
    /// 		| ( NO ORDER | ORDER )
    /// 	)
    /// </summary>
    /// <returns></returns>
    private bool ParseIdentityAlteration(out IdentityAlterationNode restartOption)
    {
        // The node's range starts at SET or RESTART, so one alteration spans its whole keyword
        // group.
        var startToken = LookAheadToken;
        restartOption = new IdentityAlterationNode(startToken.TextRange);

        var currentToken = CurrentTokenId();
        switch (currentToken)
        {
            // After SET exactly one sub-option is read, so each call records a single alteration
            // type. Options that take a value read it as a full expression rather than only a
            // numeric literal.
            case TokenId.Set:
                Advance();

                currentToken = CurrentTokenId();
                switch (currentToken)
                {
                    case TokenId.Increment:
                        Advance();

                        if (!ConsumeToken(TokenId.By))
                            return false;

                        if (!ParseOrExpression(
                            out Expression numericConstant))
                            return false;
                        restartOption.IncrementValue = numericConstant;
                        restartOption.SetAlterationType(IdentityAlterationType.SetIncrementBy);
                        break;
                    case TokenId.Minvalue:
                        Advance();

                        if (!ParseOrExpression(
                            out Expression numericConstant2))
                            return false;
                        restartOption.MinValue = numericConstant2;
                        restartOption.SetAlterationType(IdentityAlterationType.SetMinValue);
                        break;
                    case TokenId.Maxvalue:
                        Advance();

                        if (!ParseOrExpression(
                            out Expression numericConstant3))
                            return false;
                        restartOption.MaxValue = numericConstant3;
                        restartOption.SetAlterationType(IdentityAlterationType.SetMaxValue);
                        break;
                    case TokenId.Cycle:
                        Advance();
                        restartOption.SetAlterationType(IdentityAlterationType.SetCycle);
                        break;
                    case TokenId.Cache:
                        Advance();

                        if (!ParseOrExpression(
                            out Expression numericConstant4))
                            return false;
                        restartOption.CacheValue = numericConstant4;
                        restartOption.SetAlterationType(IdentityAlterationType.SetCache);
                        break;
                    case TokenId.Order:
                        Advance();
                        restartOption.SetAlterationType(IdentityAlterationType.SetOrder);
                        break;
                    // After NO, one of five keywords must follow. Each one selects the matching
                    // negated alteration type and carries no value.
                    case TokenId.No:
                        Advance();

                        currentToken = CurrentTokenId();
                        switch (currentToken)
                        {
                            case TokenId.Maxvalue:
                                Advance();
                                restartOption.SetAlterationType(IdentityAlterationType.SetNoMaxValue);
                                break;
                            case TokenId.Minvalue:
                                Advance();
                                restartOption.SetAlterationType(IdentityAlterationType.SetNoMinValue);
                                break;
                            case TokenId.Cycle:
                                Advance();
                                restartOption.SetAlterationType(IdentityAlterationType.SetNoCycle);
                                break;
                            case TokenId.Cache:
                                Advance();
                                restartOption.SetAlterationType(IdentityAlterationType.SetNoCache);
                                break;
                            case TokenId.Order:
                                Advance();
                                restartOption.SetAlterationType(IdentityAlterationType.SetNoOrder);
                                break;
                            default:
                                return false;
                        }
                        break;
                    default:
                        return false;
                }
                break;
            // Restart is recorded first and is replaced by RestartWith only if WITH and an
            // expression follow. For example, "RESTART" ends as Restart, while "RESTART WITH 100"
            // ends as RestartWith with 100 stored on the node.
            case TokenId.Restart:
                Advance();

                restartOption.SetAlterationType(IdentityAlterationType.Restart);
                if (CurrentTokenId() == TokenId.With)
                {
                    Advance();

                    if (!ParseOrExpression(
                        out Expression restartNumericConstant))
                        return false;
                    restartOption.StartValue = restartNumericConstant;
                    restartOption.SetAlterationType(IdentityAlterationType.RestartWith);
                }
                break;
            default:
                return false;
        }
        restartOption.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword and wraps the host variable that follows in a WrappedNode through
    /// Inner. It fails if ParseHostVariable does not accept the next tokens.
    /// </summary>
    private bool ParseDataTypeClause(
        out WrappedNode lockCommandClause)
    {
        lockCommandClause = new WrappedNode(LookAheadToken.TextRange);
        Advance();

        if (!ParseHostVariable(
            out StringLiteralNode tableViewName))
            return false;
        lockCommandClause.Inner = tableViewName;

        lockCommandClause.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads the operand, an optional NOT that sets the negated flag, and the required IN. What
    /// follows is either a subquery or a comma-separated list of expressions. For example, "a NOT
    /// IN x, y" records negation and two values, while "a IN (SELECT ...)" stores a full select in
    /// Subquery and sets the Query pattern type.
    /// </summary>
    private bool ParseInPredicate(
        out InExpression2 inPredicateTest)
    {
        inPredicateTest = new InExpression2(LookAheadToken.TextRange);

        if (!ParseOrExpression(out Expression expression))
            return false;
        inPredicateTest.Operand = expression;

        if (CurrentTokenId() == TokenId.Not)
        {
            Advance();
            inPredicateTest.SetNegated(true);
        }

        if (!ConsumeToken(TokenId.In))
            return false;

        // Two tokens of lookahead are needed here: an open parenthesis alone could also start a
        // parenthesised expression, so only "(" followed by SELECT is routed to ParseFullSelect.
        if (LookAheadSequence(new[] { TokenId.OpenParen, TokenId.Select }))
        {
            if (!ParseFullSelect(
                out FullSelectNode queryExpression))
                return false;
            inPredicateTest.Subquery = queryExpression;
            inPredicateTest.SetPatternType(InPatternType.Query);
        }
        else
        {
            var nextTokenId = LookAheadToken.Id;
            // The list branch starts only on a token that can begin an expression. That means a
            // token marked in FirstTokenBitsC, EXISTS followed by "(", a non-reserved word, or the
            // start of a type. Anything else fails after IN has been consumed.
            if (FirstTokenBitsC[(int)nextTokenId] != 0 ||
                LookAheadSequence(new[] {
                    TokenId.Exists,
                    TokenId.OpenParen }) ||
                IsNonReservedWord() ||
                IsTypeStart())
            {
                if (!ParseOrExpression(
                    out Expression expressionOne))
                    return false;
                inPredicateTest.Values.Add(
                    expressionOne);
                inPredicateTest.SetPatternType(InPatternType.ExpressionList);

                while (CurrentTokenId() == TokenId.Comma)
                {
                    Advance();

                    if (!ParseOrExpression(
                        out Expression expressionTwo))
                        return false;
                    inPredicateTest.Values.Add(
                        expressionTwo);
                }
            }
            else
                return false;
        }
        inPredicateTest.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Advances once and wraps whatever token it lands on as an IntegerLiteralNode2. It does not
    /// check the token kind and always returns true, so the caller must have confirmed that an
    /// integer literal is next.
    /// </summary>
    private bool ParseTokenLiteral(
        out IntegerLiteralNode2 integer)
    {
        integer = null;
        Advance();
        integer = new IntegerLiteralNode2(TokenText, Token.TextRange);
        integer.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword and requires one of the four isolation abbreviations, which map to
    /// cursor stability, uncommitted read, read stability and repeatable read. Only the last two
    /// may carry a locking clause.
    /// </summary>
    private bool ParseIsolationClause(
        out TransactionIsolationNode isolationLevel)
    {
        isolationLevel = new TransactionIsolationNode(LookAheadToken.TextRange);
        Advance();

        var currentToken = CurrentTokenId();
        switch (currentToken)
        {
            case TokenId.Cs:
                Advance();
                isolationLevel.SetIsolationType(IsolationType.CursorStability);
                break;
            case TokenId.Ur:
                Advance();
                isolationLevel.SetIsolationType(IsolationType.UncommittedRead);
                break;
            case TokenId.Rs:
                Advance();
                isolationLevel.SetIsolationType(IsolationType.ReadStability);
                // USE is checked but not consumed here, so ParseUseAndKeepLocksClause reads the
                // clause from its first keyword. Its result is stored in Target.
                if (CurrentTokenId() == TokenId.Use)
                {
                    if (!ParseUseAndKeepLocksClause(
                        out LockTableNode useAndKeepLocksClause))
                        return false;

                    isolationLevel.Target = useAndKeepLocksClause;
                }
                break;
            case TokenId.Rr:
                Advance();
                isolationLevel.SetIsolationType(IsolationType.RepeatableRead);
                if (CurrentTokenId() == TokenId.Use)
                {
                    if (!ParseUseAndKeepLocksClause(
                        out LockTableNode useAndKeepLocksClauseTemp))
                        return false;

                    isolationLevel.Target = useAndKeepLocksClauseTemp;
                }
                break;
            default:
                return false;
        }
        isolationLevel.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword and stores the following identifier in the Label of a
    /// Db2GotoStatement. It fails if no identifier follows.
    /// </summary>
    private bool ParseOwnerClause(
        out Db2GotoStatement lockClause)
    {
        lockClause = new Db2GotoStatement(LookAheadToken.TextRange);
        Advance();

        if (!ParseIdentifier(
            out IdentifierExpression lockToken))
            return false;
        lockClause.Label = lockToken;

        lockClause.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads UNION, INTERSECT or EXCEPT, with ALL optionally upgrading the type, then parses the
    /// right-hand full select. For example, "UNION ALL SELECT ..." first records Union, switches to
    /// UnionAll when ALL is seen, and stores the select in Subquery. The left operand is not part
    /// of this node.
    /// </summary>
    private bool ParseSetOperator(
        out SetOperationNode2 queryJoin)
    {
        var startOfQueryJoin = LookAheadToken;
        queryJoin = new SetOperationNode2(startOfQueryJoin.TextRange);

        var currentToken = CurrentTokenId();
        switch (currentToken)
        {
            case TokenId.Union:
                Advance();
                queryJoin.SetJoinType(QueryJoinType.Union);
                if (CurrentTokenId() == TokenId.All)
                {
                    Advance();
                    queryJoin.SetJoinType(QueryJoinType.UnionAll);
                }
                break;
            case TokenId.Intersect:
                Advance();
                queryJoin.SetJoinType(QueryJoinType.Intersect);
                if (CurrentTokenId() == TokenId.All)
                {
                    Advance();
                    queryJoin.SetJoinType(QueryJoinType.IntersectAll);
                }
                break;
            case TokenId.Except:
                Advance();
                queryJoin.SetJoinType(QueryJoinType.Except);
                if (CurrentTokenId() == TokenId.All)
                {
                    Advance();
                    queryJoin.SetJoinType(QueryJoinType.ExceptAll);
                }
                break;
            default:
                return false;
        }

        // The right operand is required, so a set operator with nothing after it fails even though
        // its keyword has already been consumed.
        if (!ParseFullSelect(out FullSelectNode nonJoinQueryTerm))
            return false;
        queryJoin.Subquery = nonJoinQueryTerm;

        queryJoin.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Starts with type Inner and always parses a left table reference through the
    /// TableReferenceNode3 overload. Then exactly one of three shapes must follow: a qualified join
    /// with ON or USING, a parenthesised join parsed by recursing into this overload, or CROSS JOIN
    /// with a right table. If none of these starts next, the method fails after the left table has
    /// been consumed.
    /// </summary>
    private bool ParseJoinedTable(
        out TableJoinNode fromTableJoin)
    {
        var startToken = LookAheadToken;
        fromTableJoin = new TableJoinNode(startToken.TextRange);

        fromTableJoin.SetJoinType(TableJoinType.Inner);
        if (!ParseJoinedTable(
            out TableReferenceNode3 fromTableOne))
            return false;
        fromTableJoin.LeftTable = fromTableOne;

        var nextTokenId = LookAheadToken.Id;
        // A nonzero entry in JoinTypeTokens means the next token can open a qualified join. After
        // an optional INNER, either JOIN or one of LEFT, RIGHT or FULL follows, and OUTER is
        // optional after the latter.
        if (JoinTypeTokens[(int)nextTokenId] != 0)
        {
            if (CurrentTokenId() == TokenId.Inner)
            {
                Advance();
            }

            var currentToken = CurrentTokenId();
            switch (currentToken)
            {
                case TokenId.Left:
                    Advance();
                    fromTableJoin.SetJoinType(TableJoinType.LeftOuter);
                    break;
                case TokenId.Right:
                    Advance();
                    fromTableJoin.SetJoinType(TableJoinType.RightOuter);
                    break;
                case TokenId.Full:
                    Advance();
                    fromTableJoin.SetJoinType(TableJoinType.FullOuter);
                    break;
                case TokenId.Join:
                    break;
                default:
                    return false;
            }

            if (CurrentTokenId() == TokenId.Outer)
            {
                Advance();
            }

            if (!ConsumeToken(TokenId.Join))
                return false;

            if (!ParseJoinedTable(
                 out TableReferenceNode3 fromTableTwo))
                return false;
            fromTableJoin.RightTable = fromTableTwo;

            // A qualified join must end with a condition. ON takes a full expression, and USING
            // takes a parenthesised, comma-separated list of names from ParseName. Any other token
            // fails.
            currentToken = CurrentTokenId();
            switch (currentToken)
            {
                case TokenId.On:
                    Advance();
                    if (!ParseOrExpression(
                        out Expression searchCondition))
                        return false;
                    fromTableJoin.Condition = searchCondition;
                    break;
                case TokenId.Using:
                    Advance();

                    if (!ConsumeToken(TokenId.OpenParen))
                        return false;

                    if (!ParseName(
                        out IdentifierExpression joinColName))
                        return false;
                    fromTableJoin.UsingColumns.Add(joinColName);

                    while (CurrentTokenId() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseName(
                            out IdentifierExpression joinColNameTemp))
                            return false;
                        fromTableJoin.UsingColumns.Add(joinColNameTemp);
                    }

                    if (!ConsumeToken(TokenId.CloseParen))
                        return false;
                    break;
                default:
                    return false;
            }
        }
        else if (CurrentTokenId() == TokenId.OpenParen)
        {
            Advance();

            // This recursion nests a whole join inside the parentheses and links it through
            // NextJoin. The closing parenthesis is consumed only after the nested join returns.
            if (!ParseJoinedTable(
                out TableJoinNode parenthesizedJoinedTable))
                return false;
            fromTableJoin.NextJoin = parenthesizedJoinedTable;
            fromTableJoin.SetJoinType(TableJoinType.ParenthesizedJoinedTable);

            if (!ConsumeToken(TokenId.CloseParen))
                return false;
        }
        else if (CurrentTokenId() == TokenId.Cross)
        {
            Advance();

            if (!ConsumeToken(TokenId.Join))
                return false;
            fromTableJoin.SetJoinType(TableJoinType.Cross);

            if (!ParseJoinedTable(
                out TableReferenceNode3 fromTable))
                return false;
            fromTableJoin.RightTable = fromTable;
        }
        else
            return false;
        fromTableJoin.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// compoundStatement
    ///   : iterateStatementName ':' iterateStatementType
    /// </summary>
    /// <param name="compoundStatement"></param>
    /// <returns></returns>
    private bool ParseLabeledStatement(
        out Statement compoundStatement)
    {
        // Reads a label, a colon and one labelled block, then attaches the label. The block
        // parsers are called without advancing, so each one consumes its own starting keyword. For
        // example, "L1: WHILE ..." hands control to ParseWhileStatement at WHILE and labels the
        // result with L1.
        compoundStatement = null;
        ILabelableStatement decorator = null;

        if (!ParseIdentifier(
            out IdentifierExpression labelName))
            return false;

        if (!ConsumeToken(TokenId.Colon))
            return false;

        var currentToken = CurrentTokenId();
        switch (currentToken)
        {
            case TokenId.Begin:
                if (!ParseCompoundStatement(out CompoundStatement9 beginAtomicStatement))
                    return false;
                compoundStatement = beginAtomicStatement;
                break;
            case TokenId.While:
                if (!ParseWhileStatement(out WhileNode whileStatement))
                    return false;
                compoundStatement = whileStatement;
                break;
            case TokenId.Loop:
                if (!ParseLoopStatement(out LoopNode loopStatement))
                    return false;
                compoundStatement = loopStatement;
                break;
            case TokenId.Repeat:
                if (!ParseRepeatStatement(out RepeatStatement repeatStatement))
                    return false;
                compoundStatement = repeatStatement;
                break;
            case TokenId.For:
                if (!ParseForStatement(out ForLoopStatement2 forStatement))
                    return false;
                compoundStatement = forStatement;
                break;
            default:
                return false;
        }

        // The label is attached only if the parsed statement implements ILabelableStatement;
        // otherwise the label is parsed and dropped. EndOffset is set afterwards so the range also
        // covers the block's end.
        decorator = compoundStatement as ILabelableStatement;
        if (decorator != null)
        {
            decorator.SetLabel(labelName);
        }
        compoundStatement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword and stores the identifier that follows in the Label of a
    /// LeaveStatement. It fails if no identifier follows.
    /// </summary>
    private bool ParseNameTarget(out LeaveStatement returnToClause)
    {
        returnToClause = new LeaveStatement(LookAheadToken.TextRange);
        Advance();

        if (!ParseIdentifier(
            out IdentifierExpression target))
            return false;
        returnToClause.Label = target;

        returnToClause.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one large-object option per call. LOGGED and NOT LOGGED set only the logging type, and
    /// COMPACT and NOT COMPACT set only the compacting type. A caller that accepts several options
    /// must call this repeatedly and gets one node for each.
    /// </summary>
    private bool ParseLobCompactOption(
        out LobStorageOptionsNode lobOptions)
    {
        var startToken = LookAheadToken;
        lobOptions = new LobStorageOptionsNode(startToken.TextRange);

        var currentToken = CurrentTokenId();
        switch (currentToken)
        {
            case TokenId.Logged:
                Advance();
                lobOptions.SetLoggingType(LobOptionsLoggingType.Logged);
                break;
            // NOT must be followed by LOGGED or COMPACT; any other token fails with NOT already
            // consumed.
            case TokenId.Not:
                Advance();

                currentToken = CurrentTokenId();
                switch (currentToken)
                {
                    case TokenId.Logged:
                        Advance();
                        lobOptions.SetLoggingType(LobOptionsLoggingType.NotLogged);
                        break;
                    case TokenId.Compact:
                        Advance();
                        lobOptions.SetCompactingType(LobOptionsCompactingType.NotCompact);
                        break;
                    default:
                        return false;
                }
                break;
            case TokenId.Compact:
                Advance();
                lobOptions.SetCompactingType(LobOptionsCompactingType.Compact);
                break;
            default:
                return false;
        }
        lobOptions.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword, then requires INTO, a target, USING, a source, ON and a
    /// condition, in that order. At least one WHEN clause must follow, and an optional ELSE IGNORE
    /// may close the statement. A missing piece at any step returns false with the earlier parts
    /// already stored.
    /// </summary>
    private bool ParseMergeStatement(
        out MergeStatement4 searchedCaseExpression)
    {
        var startToken = LookAheadToken;
        searchedCaseExpression = new MergeStatement4(startToken.TextRange);

        Advance();

        if (!ConsumeToken(TokenId.Into))
            return false;

        if (!ParseFromItem(out TableNameAliasNode searchCondition))
            return false;
        searchedCaseExpression.TargetTable = searchCondition;

        if (!ConsumeToken(TokenId.Using))
            return false;

        // The source is read through the TableReferenceNode3 overload of ParseJoinedTable, which
        // reads a single table reference rather than a full join.
        if (!ParseJoinedTable(
            out TableReferenceNode3 resultExpression))
            return false;
        searchedCaseExpression.SourceTable = resultExpression;

        if (!ConsumeToken(TokenId.On))
            return false;

        if (!ParseOrExpression(
            out Expression defaultResultValue))
            return false;
        searchedCaseExpression.MergeCondition = defaultResultValue;

        if (!ParseMergeWhenClause(out MergeWhenNode searchedWhenClause))
            return false;
        searchedCaseExpression.MatchClauses.Add(searchedWhenClause);

        // WHEN is only peeked at here, so ParseMergeWhenClause consumes it. The loop ends at the
        // first token that is not WHEN.
        while (LookAheadIs2(TokenId.When))
        {
            if (!ParseMergeWhenClause(out MergeWhenNode searchedWhenClauseTemp))
                return false;
            searchedCaseExpression.MatchClauses.Add(searchedWhenClauseTemp);
        }
        // ELSE must be followed by IGNORE. Only that pair calls SetOutputRequested(true); without
        // ELSE the flag is never set here.
        if (CurrentTokenId() == TokenId.Else)
        {
            Advance();

            if (!ConsumeToken(TokenId.Ignore))
                return false;
            searchedCaseExpression.SetOutputRequested(true);
        }
        searchedCaseExpression.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses a data type into Right. If the next token is not a closing parenthesis, the first
    /// type's LengthSpec moves into Left and a second data type replaces Right. An optional AS
    /// LOCATOR then calls SetEnabled(true), and AS without LOCATOR fails.
    /// </summary>
    private bool ParseCorrelationClause(
        out ChildPairNode subpackageMethodDeclaration)
    {
        subpackageMethodDeclaration = new ChildPairNode(
            LookAheadToken.TextRange);

        if (!ParseDataType(
            out DataTypeNode bindParameterMode))
            return false;
        subpackageMethodDeclaration.Right = bindParameterMode;

        if (!LookAheadIs2(TokenId.CloseParen))
        {
            subpackageMethodDeclaration.Left = subpackageMethodDeclaration.Right.LengthSpec;

            if (!ParseDataType(
                out DataTypeNode bindParameterModeTemp))
                return false;
            subpackageMethodDeclaration.Right = bindParameterModeTemp;
        }

        if (CurrentTokenId() == TokenId.As)
        {
            Advance();

            if (!ConsumeToken(TokenId.Locator))
                return false;
            subpackageMethodDeclaration.SetEnabled(true);
        }
        subpackageMethodDeclaration.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Handles an optional LATERAL prefix, which may carry a RETURN data option followed by WITHIN.
    /// Then a parenthesised body follows, optionally preceded by a WITH clause, and after it an
    /// optional alias with column names. The body goes into First, the data option into Second and
    /// the alias into Third.
    /// </summary>
    private bool ParseLateralTable(
        out TripleChildNode2 tableCorrelationForSubquery)
    {
        var startToken = LookAheadToken;
        tableCorrelationForSubquery = new TripleChildNode2(startToken.TextRange);

        var currentToken = CurrentTokenId();
        WithClauseNode2 WithDataOption = null;
        SubquerySelectStatement2 derivedExpression;
        if (currentToken == TokenId.Lateral)
        {
            Advance();
            // RETURN is peeked at but not consumed, so ParseReturnDataOption starts from that
            // keyword. WITHIN is then required.
            if (CurrentTokenId() == TokenId.Return)
            {
                if (!ParseReturnDataOption(
                    out ItemListNode9 processingOption))
                    return false;
                tableCorrelationForSubquery.Second = processingOption;

                if (!ConsumeToken(TokenId.Within))
                    return false;
            }
        }

        if (!ConsumeToken(TokenId.OpenParen))
            return false;

        // The WITH clause is read before the body exists, so it is held in a local. It is attached
        // to the body only after the whole construct has been parsed.
        if (CurrentTokenId() == TokenId.With)
        {
            if (!ParseFieldList(out WithDataOption))
                return false;
        }

        if (!ParseExpressionStatement(out derivedExpression))
            return false;
        tableCorrelationForSubquery.First = derivedExpression;

        if (!ConsumeToken(TokenId.CloseParen))
            return false;

        currentToken = CurrentTokenId();
        // An alias is taken when AS or a non-reserved word follows the closing parenthesis. A
        // reserved word ends the construct with no alias.
        if (currentToken == TokenId.As ||
            IsNonReservedWord())
        {
            if (!ParseAliasWithColumns(
                out ArgumentListNode2 correlationName))
                return false;
            tableCorrelationForSubquery.Third = correlationName;
        }

        if (WithDataOption != null)
        {
            ((ICteScope)derivedExpression).SetWithClause(WithDataOption);
        }
        tableCorrelationForSubquery.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Maps the three numeric literal token kinds to their node types: integer, real and hex. For
    /// any other token, the out value stays null and nothing is consumed. EndOffset is set only
    /// after a match, so no null node is ever touched.
    /// </summary>
    private bool ParseNumericLiteral(
        out TextExpression unsignedNumericLiteral)
    {
        unsignedNumericLiteral = null;

        var currentToken = CurrentTokenId();
        switch (currentToken)
        {
            case TokenId.IntegerLiteral:
                Advance();
                unsignedNumericLiteral = new IntegerLiteralNode2(TokenText, Token.TextRange);
                break;
            case TokenId.RealLiteral:
                Advance();
                unsignedNumericLiteral = new DoubleLiteral(TokenText, Token.TextRange);
                break;
            case TokenId.HexIntegerLiteral:
                Advance();
                unsignedNumericLiteral = new HexStringNode(TokenText, Token.TextRange);
                break;
            default:
                return false;
        }

        unsignedNumericLiteral.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword, reads an expression into Operand, and then requires one closing
    /// token from the FetchOptionEndTokens set. That token is consumed but not recorded, so nodes
    /// ending in different set members look the same apart from their ranges.
    /// </summary>
    private bool ParseFetchOption(
        out Db2ExpressionWrapper safeChar)
    {
        safeChar = new Db2ExpressionWrapper(LookAheadToken.TextRange);
        Advance();

        if (!ParseOrExpression(
            out Expression charStringConst))
            return false;
        safeChar.Operand = charStringConst;

        var nextTokenId = LookAheadToken.Id;
        if (FetchOptionEndTokens[(int)nextTokenId] != 0)
        {
            Advance();
        }
        else
            return false;
        safeChar.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword, reads a qualified name into First and, when AS or a non-reserved
    /// word follows, an alias with columns into Second. Without an alias, Second stays unset.
    /// </summary>
    private bool ParseTableAlias(
        out PairedClauseNode2 tableFunctionAsNameRule)
    {
        tableFunctionAsNameRule = new PairedClauseNode2(LookAheadToken.TextRange);
        Advance();

        if (!ParseQualifiedName2(
            out QualifiedName2 tableFunctionName))
            return false;
        tableFunctionAsNameRule.First = tableFunctionName;

        if (CurrentTokenId() == TokenId.As ||
            IsNonReservedWord())
        {
            if (!ParseAliasWithColumns(
                out ArgumentListNode2 correlationName))
                return false;
            tableFunctionAsNameRule.Second = correlationName;
        }
        tableFunctionAsNameRule.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword and stores a qualified name in CursorName. An optional USING
    /// clause adds one or more comma-separated expressions to Parameters in source order. USING
    /// without at least one expression fails.
    /// </summary>
    private bool ParseProcedureCall(
        out OpenCursorStatement tableMethodInvocation)
    {
        tableMethodInvocation = new OpenCursorStatement(
            LookAheadToken.TextRange);
        Advance();

        if (!ParseQualifiedName(
            out QualifiedName2 methodTypeName))
            return false;
        tableMethodInvocation.CursorName = methodTypeName;

        if (CurrentTokenId() == TokenId.Using)
        {
            Advance();

            if (!ParseOrExpression(
                out Expression methodParameter))
                return false;
            tableMethodInvocation.Parameters.Add(methodParameter);

            while (CurrentTokenId() == TokenId.Comma)
            {
                Advance();

                if (!ParseOrExpression(
                    out Expression methodParameter2))
                    return false;
                tableMethodInvocation.Parameters.Add(methodParameter2);
            }
        }
        tableMethodInvocation.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads an identifier into First and a host variable into Second. No separator between them is
    /// consumed. The range runs from the identifier through the end of the host variable.
    /// </summary>
    private bool ParseColumnTypeDefinition(
        out PairNode4 transition)
    {
        transition = new PairNode4(LookAheadToken.TextRange);

        if (!ParseIdentifier(out IdentifierExpression oldName))
            return false;
        transition.First = oldName;

        if (!ParseHostVariable(out StringLiteralNode tableViewName))
            return false;
        transition.Second = tableViewName;
        transition.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword, requires BY, then collects one or more comma-separated sort
    /// items. For example, "x BY a DESC, b" yields two items, the first of them descending.
    /// </summary>
    private bool ParseOrderByClause(
        out OrderByNode orderByClause)
    {
        orderByClause = new OrderByNode(LookAheadToken.TextRange);
        Advance();

        if (!ConsumeToken(TokenId.By))
            return false;

        if (!ParseSortItem(out OrderByItem sortKeyExpression))
            return false;
        orderByClause.Items.Add(sortKeyExpression);

        while (CurrentTokenId() == TokenId.Comma)
        {
            Advance();

            if (!ParseSortItem(out OrderByItem sortKeyExpressionTemp))
                return false;
            orderByClause.Items.Add(sortKeyExpressionTemp);
        }
        orderByClause.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// sortKeyExpression
      /// 	: expression (ASC|DESC)?
    /// </summary>
    /// <returns></returns>
    private bool ParseSortItem(out OrderByItem sortKeyExpression)
    {
        var startSortKeyExpression = LookAheadToken;
        sortKeyExpression = new OrderByItem(
            startSortKeyExpression.TextRange);

        if (!ParseOrExpression(
            out Expression expression))
            return false;
        sortKeyExpression.Expression = expression;

        // ASC is consumed but sets nothing, so "a ASC" and "a" produce the same item. Only DESC
        // calls SetDescending(true).
        var currentToken = CurrentTokenId();
        if (currentToken == TokenId.Asc ||
            currentToken == TokenId.Desc)
        {
            currentToken = CurrentTokenId();
            switch (currentToken)
            {
                case TokenId.Asc:
                    Advance();
                    break;
                case TokenId.Desc:
                    Advance();
                    sortKeyExpression.SetDescending(true);
                    break;
                default:
                    return false;
            }
        }
        sortKeyExpression.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// The first token must be an identifier token, and its text is not checked; BY is then
    /// required. After that either ROW follows, optionally with a USING list of row specs, or
    /// COLUMN must follow. ROW on its own, without USING, is accepted.
    /// </summary>
    private bool ParsePartitionClause(
        out OrganizeByClause2 selectForUpdateClause)
    {
        selectForUpdateClause = new OrganizeByClause2(
            LookAheadToken.TextRange);

        if (!ConsumeToken(TokenId.Identifier))
            return false;

        if (!ConsumeToken(TokenId.By))
            return false;

        if (LookAheadIs2(TokenId.Row))
        {
            if (!ConsumeToken(TokenId.Row))
                return false;

            if (LookAheadIs2(TokenId.Using))
            {
                if (!ConsumeToken(TokenId.Using))
                    return false;

                // An optional identifier is consumed here only when the next token's text matches
                // the resolved string. Either way, an opening parenthesis must follow.
                if (LookAheadIs(StringResolver.GetString(-322521110)))
                {
                    if (!ConsumeToken(TokenId.Identifier))
                        return false;
                }

                if (!ConsumeToken(TokenId.OpenParen))
                    return false;

                if (!ParseRowSpec(out ColumnListNode selectForUpdateClauseColumn))
                    return false;
                selectForUpdateClause.GetColumns().Add(selectForUpdateClauseColumn);

                // Comma-separated row specs are collected until no comma follows, and then the
                // closing parenthesis is required.
                while (LookAheadIs2(TokenId.Comma))
                {
                    if (!ConsumeToken(TokenId.Comma))
                        return false;

                    if (!ParseRowSpec(out ColumnListNode selectForUpdateClauseColumnTemp))
                        return false;

                    selectForUpdateClause.GetColumns().Add(selectForUpdateClauseColumnTemp);
                }

                if (!ConsumeToken(TokenId.CloseParen))
                    return false;
            }
        }
        else if (!TryConsumeToken(TokenId.Column))
            return false;
        selectForUpdateClause.EndOffset = Token.EndOffset;

        return true;
    }
}
