/*
 * Recursive-descent routines that each read one T-SQL construct from the token stream, build one
 * syntax-tree node and return false as soon as an expected token or sub-construct is missing.
 * Every routine creates its node from the lookahead token's range before consuming anything. On
 * success it sets EndOffset to the end of the last consumed token, so the node spans exactly the
 * text it read. Optional parts are detected by peeking with GetLookAheadTokenKind, then consumed
 * with Advance or TryConsumeToken, and routines call each other and shared helpers such as
 * ParseOrExpression, ParseMultiPartIdentifier and ParseOverClause in a fixed grammar order. A
 * false result does not rewind the stream, so tokens consumed before the failure stay consumed and
 * the out node may be partly filled.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    /// <summary>
    /// Parses an optional ALL or DISTINCT followed by one operand. DISTINCT is recorded by
    /// SetNegated(true). ALL is consumed with no flag, so ALL and no quantifier give the same node.
    /// The operand is what ParseNullOption reads when DEFAULT is next, or an OR-level expression;
    /// any other token fails.
    /// </summary>
    private bool ParseSetQuantifier(out WrappedNode6 e)
    {
        e = new WrappedNode6(LookAheadToken.TextRange);
        var token = GetLookAheadTokenKind();
        bool p4;

        // p4 only records whether a quantifier keyword is present; the branch below reads the
        // lookahead again to tell ALL from DISTINCT.
        if (token == TokenId.All || token == TokenId.Distinct)
        {
            p4 = true;
        }
        else
        {
            p4 = false;
        }

        if (p4)
        {
            token = GetLookAheadTokenKind();
            if (token != TokenId.All)
            {
                if (token != TokenId.Distinct)
                {
                    return false;
                }

                Advance();
                e.SetNegated(true);
            }
            else
            {
                Advance();
            }
        }

        // DEFAULT is tested before the expression-start test, so a DEFAULT token always goes to
        // ParseNullOption and never to ParseOrExpression here.
        if (GetLookAheadTokenKind() == TokenId.Default)
        {
            SimpleNode nullOption;
            if (! ParseNullOption(out nullOption))
                return false;

            e.Operand = nullOption;
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0
                 || AheadIsIdentifier()
                 || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart()
                 || AheadIsStatementKeyword()
                 || AheadIsRankingFunctionCall())
        {
            // Reached when the next token can start an expression, either because
            // ExpressionStartTokens marks its id or because one of the AheadIs checks accepts it.
            // The same six-way test gates expression parsing throughout this class.
            SqlExpression se;
            if (! ParseOrExpression(out se))
                return false;
            e.Operand = se;
        }
        else
        {
            return false;
        }

        // Token is the last consumed token at this point, so the node ends where its operand ends.
        e.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads the 'literal AND literal' pair of a range; the keyword that introduces it is not
    /// consumed here. Both bounds must be quoted string literals and the AND between them is
    /// required, so 'a' AND 'z' succeeds while 'a', 'z' fails at the comma.
    /// </summary>
    private bool ParseBetweenPredicate(out DualOperandNode bp)
    {
        bp = new DualOperandNode(LookAheadToken.TextRange);
        QuotedStringLiteral left;

        if (! ParseStringLiteralOperand(out left))
        {
            return false;
        }
        bp.Left = left;

        if (! TryConsumeToken(TokenId.And))
        {
            return false;
        }

        if (! ParseStringLiteralOperand(out QuotedStringLiteral right))
        {
            return false;
        }
        bp.Right = right;

        bp.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads either START_DATE = literal or EXPIRY_DATE = literal. The kind is set right after the
    /// keyword. The literal goes to FirstOption for a start date and to SecondOption for an expiry
    /// date, so exactly one of the two is filled on success. Any other leading token fails before
    /// anything is consumed.
    /// </summary>
    private bool ParseGenerateNewKeysDate(out GenerateKeysOptions gdeo)
    {
        gdeo = new GenerateKeysOptions(LookAheadToken.TextRange);
        QuotedStringLiteral ve;
        TokenId tokenId = GetLookAheadTokenKind();
        if (tokenId != TokenId.Expiry_Date)
        {
            if (tokenId != TokenId.Start_Date)
            {
                return false;
            }

            Advance();
            gdeo.SetGenerateNewKeysDateOptionsType(GenerateNewKeysDateOptionsType.StartDate);
            if (! TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            if (! ParseStringLiteralOperand(out ve))
            {
                return false;
            }

            gdeo.FirstOption = ve;
        }
        else
        {
            Advance();
            gdeo.SetGenerateNewKeysDateOptionsType(GenerateNewKeysDateOptionsType.ExpiryDate);
            if (! TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            if (! ParseStringLiteralOperand(out var ve2))
            {
                return false;
            }

            gdeo.SecondOption = ve2;
        }

        gdeo.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a call with two required arguments and an optional third. The name token is consumed
    /// without checking its kind, then (a, b) or (a, b, c) follows, and the arguments land in
    /// First, Second and Third. With two arguments Third stays unset.
    /// </summary>
    private bool ParseThreeArgumentFunction(out TripleChildNode tcn)
    {
        tcn = new TripleChildNode(LookAheadToken.TextRange);
        Advance();

        if (! TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (! ParseOrExpression(out SqlExpression first))
        {
            return false;
        }
        tcn.First = first;

        if (! TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        if (! ParseOrExpression(out SqlExpression second))
        {
            return false;
        }
        tcn.Second = second;

        // A comma after the second argument commits to a third argument, so (a, b,) fails inside
        // ParseOrExpression.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (! ParseOrExpression(out SqlExpression third))
            {
                return false;
            }
            tcn.Third = third;
        }

        if (! TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        tcn.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes one leading keyword without checking its kind and stores the identifier that
    /// follows in Value. ParseIdentifier always returns true, so this method always succeeds, and
    /// whatever token comes next becomes the name.
    /// </summary>
    private bool ParseNamedFunction(out ExpressionStatement3 nf)
    {
        nf = new ExpressionStatement3(LookAheadToken.TextRange);
        Advance();

        if (! ParseIdentifier(out SimpleName id))
        {
            return false;
        }
        nf.Value = id;

        nf.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads GROUP BY in one of two forms; the leading keyword is consumed without checking its
    /// kind and BY is required. If GROUPING is next, the rest goes to ParseGroupingSetsClause, is
    /// stored in HavingClause and typed GroupingSets. Otherwise the method reads an optional ALL, a
    /// comma-separated list of items and an optional WITH CUBE or WITH ROLLUP, and the clause is
    /// typed NonAnsi.
    /// </summary>
    private bool ParseGroupByClause(out GroupByClause2 gbc)
    {
        gbc = new GroupByClause2(LookAheadToken.TextRange);
        Advance();

        if (! TryConsumeToken(TokenId.By))
        {
            return false;
        }

        // Only the single GROUPING token is checked here, whereas ParseGroupByItem asks
        // AheadIsTokenSequence about GROUPING followed by SETS.
        if (GetLookAheadTokenKind() == TokenId.Grouping)
        {
            if (! ParseGroupingSetsClause(out OptionListNode groupingSets))
            {
                return false;
            }
            gbc.HavingClause = groupingSets;
            gbc.SetClauseType(GroupByClauseType.GroupingSets);
        }
        else if (GroupByStartTokens[(int)LookAheadToken.Id] != 0
                 || AheadIsIdentifier()
                 || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart()
                 || AheadIsStatementKeyword()
                 || AheadIsRankingFunctionCall())
        {
            // ALL is examined only after the start-token test has passed, so it is consumed here
            // only when GroupByStartTokens or one of the AheadIs checks accepts it.
            if (GetLookAheadTokenKind() == TokenId.All)
            {
                Advance();
                gbc.SetAll(true);
            }

            if (! ParseGroupByItem(out GroupByItem gi))
            {
                return false;
            }
            gbc.Items.Add(gi);
            // The type is set once, after the first item, so a clause read on this path always
            // reports NonAnsi, even when its items are CUBE, ROLLUP or GROUPING SETS forms.
            gbc.SetClauseType(GroupByClauseType.NonAnsi);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (! ParseGroupByItem(out gi))
                {
                    return false;
                }
                gbc.Items.Add(gi);
            }

            // Once WITH is consumed only CUBE or ROLLUP may follow. Any other token fails the
            // whole clause, with WITH already consumed.
            if (GetLookAheadTokenKind() == TokenId.With)
            {
                Advance();

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Cube:
                        Advance();
                        gbc.SetWithOption(GroupByWith.Cube);
                        break;
                    case TokenId.Rollup:
                        Advance();
                        gbc.SetWithOption(GroupByWith.Rollup);
                        break;
                    default:
                        return false;
                }
            }
        }
        else
        {
            return false;
        }

        gbc.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one GROUP BY item and records its kind. CUBE or ROLLUP goes through
    /// ParseGroupingSpecification into Order, GROUPING SETS through ParseGroupingSetsItem into
    /// Filter, and anything that can start an expression into Expression. The CUBE and ROLLUP
    /// tokens are matched first, so they never reach the expression branch here.
    /// </summary>
    private bool ParseGroupByItem(out GroupByItem gi)
    {
        gi = new GroupByItem(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Cube:
            case TokenId.Rollup:
                {
                    if (! ParseGroupingSpecification(out FlaggedChildListNode gs))
                    {
                        return false;
                    }
                    gi.Order = gs;
                    gi.SetItemType(GroupByClauseItemType.RollupCube);
                    break;
                }

            default:
                {
                    if (AheadIsTokenSequence(TokenId.Grouping, TokenId.Sets))
                    {
                        if (! ParseGroupingSetsItem(out CompositeNode item))
                        {
                            return false;
                        }
                        gi.Filter = item;
                        gi.SetItemType(GroupByClauseItemType.GroupingSets);
                    }
                    else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0
                             || AheadIsIdentifier()
                             || AheadIsTableFunctionCall()
                             || AheadIsExpressionStart()
                             || AheadIsStatementKeyword()
                             || AheadIsRankingFunctionCall())
                    {
                        if (! ParseOrExpression(out SqlExpression ve))
                        {
                            return false;
                        }
                        gi.Expression = ve;
                        gi.SetItemType(GroupByClauseItemType.Expression);
                    }
                    else
                    {
                        return false;
                    }

                    break;
                }
        }

        gi.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one or more grouping-set items separated by commas; the first item is required, so an
    /// empty list fails. For example 'a, (b, c)' gives two items: a bare expression with one member
    /// and a parenthesised set with two.
    /// </summary>
    private bool ParseGroupingSetsList(out GroupingSetsList gs)
    {
        gs = new GroupingSetsList(LookAheadToken.TextRange);

        if (! ParseGroupingSetItem(out GroupingSetItem gsip))
        {
            return false;
        }
        gs.Items.Add(gsip);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (! ParseGroupingSetItem(out gsip))
            {
                return false;
            }
            gs.Items.Add(gsip);
        }

        gs.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one grouping-set element. A parenthesised list becomes a Simple item whose Members are
    /// the expressions inside, and a bare expression becomes a Simple item with one member. CUBE
    /// and ROLLUP are reached only when the token cannot start an expression: CUBE's list is stored
    /// in Alias via ParseColumnNameList and ROLLUP's in Expression via
    /// ParseParenthesizedExpressionList.
    /// </summary>
    private bool ParseGroupingSetItem(out GroupingSetItem gsip)
    {
        gsip = new GroupingSetItem(LookAheadToken.TextRange);

        // The open parenthesis is checked before the expression test, so '(a, b)' is read as a
        // two-member set, not as a parenthesised expression.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            gsip.SetItemType(GroupingSetItemType.Simple);

            // The expressions inside the parentheses are optional. If the first token cannot start
            // an expression, the item goes straight to the closing parenthesis with no members.
            if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0
                || AheadIsIdentifier()
                || AheadIsTableFunctionCall()
                || AheadIsExpressionStart()
                || AheadIsStatementKeyword()
                || AheadIsRankingFunctionCall())
            {
                if (! ParseOrExpression(out SqlExpression ve))
                {
                    return false;
                }
                gsip.Members.Add(ve);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    if (! ParseOrExpression(out ve))
                    {
                        return false;
                    }
                    gsip.Members.Add(ve);
                }
            }

            if (! TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0
                 || AheadIsIdentifier()
                 || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart()
                 || AheadIsStatementKeyword()
                 || AheadIsRankingFunctionCall())
        {
            if (! ParseOrExpression(out SqlExpression ve))
            {
                return false;
            }
            gsip.Members.Add(ve);
            gsip.SetItemType(GroupingSetItemType.Simple);
        }
        else
        {
            // This method does not consume the CUBE or ROLLUP keyword before calling the list
            // routine for it.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Cube:
                    {
                        if (! ParseColumnNameList(out ColumnList3 cu))
                        {
                            return false;
                        }
                        gsip.Alias = cu;
                        gsip.SetItemType(GroupingSetItemType.Cube);
                        break;
                    }
                case TokenId.Rollup:
                    {
                        if (! ParseParenthesizedExpressionList(out ItemListNode11 ru))
                        {
                            return false;
                        }
                        gsip.Expression = ru;
                        gsip.SetItemType(GroupingSetItemType.Rollup);
                        break;
                    }
                default:
                    return false;

            }
        }

        gsip.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads either a parenthesised, possibly empty, comma-separated expression list or one bare
    /// expression, collecting every expression in Items. A token that is neither an open
    /// parenthesis nor an expression start fails before anything is consumed.
    /// </summary>
    private bool ParseExpressionGroup(out ExpressionListNode6 eg)
    {
        eg = new ExpressionListNode6(LookAheadToken.TextRange);

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0
                || AheadIsIdentifier()
                || AheadIsTableFunctionCall()
                || AheadIsExpressionStart()
                || AheadIsStatementKeyword()
                || AheadIsRankingFunctionCall())
            {
                if (! ParseOrExpression(out SqlExpression ve))
                {
                    return false;
                }
                eg.Items.Add(ve);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    if (! ParseOrExpression(out ve))
                    {
                        return false;
                    }
                    eg.Items.Add(ve);
                }
            }

            if (! TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0
                 || AheadIsIdentifier()
                 || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart()
                 || AheadIsStatementKeyword()
                 || AheadIsRankingFunctionCall())
        {
            if (! ParseOrExpression(out SqlExpression ve))
            {
                return false;
            }
            eg.Items.Add(ve);
        }
        else
        {
            return false;
        }

        eg.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one or more expression groups separated by commas. For example '(a, b), c' gives two
    /// groups, holding two expressions and one expression.
    /// </summary>
    private bool ParseExpressionGroupList(out ItemListNode6 egl)
    {
        egl = new ItemListNode6(LookAheadToken.TextRange);

        if (! ParseExpressionGroup(out ExpressionListNode6 eg))
        {
            return false;
        }
        egl.Items.Add(eg);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (! ParseExpressionGroup(out eg))
            {
                return false;
            }
            egl.Items.Add(eg);
        }

        egl.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the next token whatever its kind and wraps its text. No check is made and the
    /// result is always true, so choosing when a literal is next rests with the caller.
    /// </summary>
    private bool ParseLiteral(out NamedNode3 ef)
    {
        ef = null;
        Advance();
        ef = new NamedNode3(TokenText, Token.TextRange);
        ef.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the next token as a name and never fails; the caller decides when this applies. A
    /// bracketed identifier is rebuilt as BracketedIdentifier2 with its first and last characters
    /// stripped. Dollar identifiers and every other token keep their text unchanged.
    /// </summary>
    private bool ParseIdentifier(out SimpleName id)
    {
        id = new SimpleName(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.BracketedIdentifier:
                {
                    Advance();
                    string tokenText2 = TokenText;
                    // Substring(1, Length - 2) drops the enclosing pair, so '[Order Details]', 15
                    // characters, yields the 13-character 'Order Details'. This node replaces the
                    // one made before the switch.
                    id = new BracketedIdentifier2(tokenText2.Substring(1, tokenText2.Length - 1 - 1), Token.TextRange);
                    break;
                }

            // A dollar identifier gets the same handling as the default case: its full token text
            // becomes the name.
            case TokenId.DollarIdentifier:
                {
                    Advance();
                    id.Name = TokenText;
                    break;
                }

            default:
                {
                    Advance();
                    id.Name = TokenText;
                    break;
                }
        }

        id.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Accepts an identifier or a local or temporary variable token. Identifiers go through
    /// ParseIdentifier, while LocalVar and TempVar tokens become a SimpleName holding the raw token
    /// text. Any other token fails before anything is consumed.
    /// </summary>
    private bool ParseIdentifierOrVariable(out SimpleName ve)
    {
        ve = new SimpleName(LookAheadToken.TextRange);

        if (!AheadIsIdentifier())
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                    {
                        Advance();
                        ve = new SimpleName(TokenText, Token.TextRange);
                        break;
                    }
                case TokenId.TempVar:
                    {
                        Advance();
                        ve = new SimpleName(TokenText, Token.TextRange);
                        break;
                    }
                default:
                    return false;

            }
        }
        else
        {

            if (! ParseIdentifier(out SimpleName ve2))
            {
                return false;
            }
            ve = ve2;

        }

        ve.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a call whose first argument is a data type, optionally followed by two signed simple
    /// values, as in (type) or (type, x, y). Once a comma follows the type both values are
    /// required, so (type, x) fails at the missing second comma.
    /// </summary>
    private bool ParsePatternFunction(out IdentityFunction2 pf)
    {
        pf = new IdentityFunction2(LookAheadToken.TextRange);
        Advance();

        if (! TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (! ParseDataType(out DataTypeReference dt))
        {
            return false;
        }
        pf.Operand = dt;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (! TryParseSignedSimple(out SqlExpression first))
            {
                return false;
            }
            pf.First = first;

            if (! TryConsumeToken(TokenId.Comma))
            {
                return false;
            }

            if (! TryParseSignedSimple(out SqlExpression second))
            {
                return false;
            }
            pf.Second = second;
        }

        if (! TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        pf.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads IF condition statement, with an optional ELSE statement. The leading token is consumed
    /// without checking it is IF, and the condition is read with ParseScalarExpression.
    /// </summary>
    private bool ParseIfStatement(out IfElseStatement ies)
    {
        ies = new IfElseStatement(LookAheadToken.TextRange);
        Advance();

        if (! ParseScalarExpression(out SqlExpression condition))
        {
            return false;
        }
        ies.Condition = condition;

        if (! ParseStatement(out Statement thenStatement))
        {
            return false;
        }
        ies.ThenStatement = thenStatement;

        // If the then-statement is itself an IF read by this method, that inner call reaches the
        // ELSE first and keeps it.
        if (GetLookAheadTokenKind() == TokenId.Else)
        {
            Advance();

            if (! ParseStatement(out Statement elseStatement))
            {
                return false;
            }
            ies.ElseStatement = elseStatement;
        }

        ies.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads the same shape as ParseIfStatement, but it requires the IF token rather than assuming
    /// it and reads the condition at OR-expression level with ParseOrExpression.
    /// </summary>
    private bool ParseConditionalStatement(out IfElseStatement ies)
    {
        ies = new IfElseStatement(LookAheadToken.TextRange);

        if (! TryConsumeToken(TokenId.If))
        {
            return false;
        }

        if (! ParseOrExpression(out SqlExpression condition))
        {
            return false;
        }
        ies.Condition = condition;

        if (! ParseStatement(out Statement thenStatement))
        {
            return false;
        }
        ies.ThenStatement = thenStatement;

        // The sequence check confirms ELSE is next, and TryConsumeToken then consumes it.
        if (AheadIsTokenSequence(TokenId.Else))
        {
            if (! TryConsumeToken(TokenId.Else))
            {
                return false;
            }

            if (! ParseStatement(out Statement elseStatement))
            {
                return false;
            }
            ies.ElseStatement = elseStatement;
        }

        ies.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one operand of a scalar expression. SELECT starts a query tail, and an open
    /// parenthesis starts a nested operand that is parsed recursively and wrapped in a
    /// DelegatingExpression. Any other operand-start token goes to ParseExpressionPrecedence4.
    /// </summary>
    private bool ParseScalarOperand(out SqlExpression operand)
    {
        operand = null;
        SqlExpression inner = null;
        // Captured before any token is consumed, so the wrapper's range includes the opening
        // parenthesis.
        int startOffset = LookAheadToken.StartOffset;

        if (AheadIsTokenSequence(TokenId.Select))
        {
            if (! ParseQuerySpecificationTail(out QueryExpressionNode query))
            {
                return false;
            }
            operand = query;
        }
        else if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (! ParseScalarOperand(out inner))
            {
                return false;
            }

            if (! TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }

            // The wrapper spans from the opening parenthesis to the closing one. For '((x))' two
            // wrappers are built: the outer covers all five characters and the inner covers the
            // three-character '(x)'.
            DelegatingExpression delegatingExpression = new DelegatingExpression(new TextRange(startOffset, Token.EndOffset))
            {
                Inner6 = inner
            };
            operand = delegatingExpression;
        }
        else if (TermStartTokens[(int)LookAheadToken.Id] != 0
                 || AheadIsIdentifier()
                 || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart()
                 || AheadIsStatementKeyword()
                 || AheadIsRankingFunctionCall())
        {
            if (! ParseExpressionPrecedence4(out SqlExpression expression))
            {
                return false;
            }
            operand = expression;
        }
        else
        {
            return false;
        }

        // Whichever branch ran, the end is reset to the last consumed token; for the wrapper that
        // is its closing parenthesis.
        operand.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads INSERT in a fixed order: optional TOP, optional INTO, the target, optional WITH hints,
    /// optional column list, optional OUTPUT, optional FOR, a required source and an optional
    /// OPTION clause. Each part is accepted only in that position. TOP is kept in Source, WITH
    /// hints in Return, OUTPUT in Select, FOR in Output, a query source in Top and an EXEC source
    /// in Where.
    /// </summary>
    private bool ParseInsertStatement(out InsertStatement ins)
    {
        ins = new InsertStatement(LookAheadToken.TextRange);
        // The INSERT keyword itself is consumed without checking its kind.
        Advance();
        bool isQuery;
        TokenId tokenId;

        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            if (! ParsePercentStatement(out ToggleOptionNode top))
            {
                return false;
            }
            ins.Source = top;
        }

        if (GetLookAheadTokenKind() == TokenId.Into)
        {
            Advance();
        }

        // The target is required. It is a multi-part name when ObjectNameStartTokens marks the token
        // or the token is an identifier, or else a rowset function, which is stored in With.
        if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (! ParseMultiPartIdentifier(out FullyQualifiedNameNode target))
            {
                return false;
            }
            ins.TableName = target;
            ins.SetInsertTargetType(InsertTargetType.Object);
        }
        else if (RowsetFunctionTokens[(int)LookAheadToken.Id] != 0)
        {
            if (! ParseRowsetFunctionLimited(out RowsetFunctionNode rowset))
            {
                return false;
            }
            ins.With = rowset;
            ins.SetInsertTargetType(InsertTargetType.RowsetFunction);
        }
        else
        {
            return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            if (! ParseTableHintList(out ElementListNode hints))
            {
                return false;
            }
            ins.Return = hints;
        }

        // The column list is tried only when AheadIsIdentifierAlias holds and AheadIsPairStart
        // does not. One token is consumed before the names, at least one name follows, and a
        // closing parenthesis is required after them.
        if (AheadIsIdentifierAlias() && !AheadIsPairStart())
        {
            Advance();

            if (! ParseMultiPartIdentifier(out FullyQualifiedNameNode column))
            {
                return false;
            }
            ins.Columns.Add(column);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (! ParseMultiPartIdentifier(out column))
                {
                    return false;
                }
                ins.Columns.Add(column);
            }

            if (! TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        if (GetLookAheadTokenKind() == TokenId.Output)
        {
            if (! ParseIntoClause(out MultiListNode output))
            {
                return false;
            }
            ins.Select = output;
        }

        if (GetLookAheadTokenKind() == TokenId.For)
        {
            if (! ParseForClause(out ForClauseNode forClause))
            {
                return false;
            }
            ins.Output = forClause;
        }

        // Exactly one source form is required: VALUES rows, a query starting with an open
        // parenthesis or SELECT, EXEC or EXECUTE, or DEFAULT VALUES.
        if (GetLookAheadTokenKind() == TokenId.Values)
        {
            Advance();

            if (! ParseExpressionList(out OwnedEntriesNode row))
            {
                return false;
            }
            // Each comma-separated row is read by ParseExpressionList and appended in order, so
            // two rows give two entries in Values.
            ins.Values.Add(row);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (! ParseExpressionList(out row))
                {
                    return false;
                }
                ins.Values.Add(row);
            }
        }
        else
        {
            tokenId = GetLookAheadTokenKind();
            if (tokenId == TokenId.OpenParen || tokenId == TokenId.Select)
            {
                isQuery = true;
            }
            else
            {
                isQuery = false;
            }

            if (isQuery)
            {
                if (! ParseQueryStatement(out SelectStatement query))
                {
                    return false;
                }
                ins.Top = query;
            }
            else
            {
                tokenId = GetLookAheadTokenKind();
                if (tokenId == TokenId.Exec || tokenId == TokenId.Execute)
                {
                    if (! ParseExecuteStatement(out ExecuteAsStatement execute))
                    {
                        return false;
                    }
                    ins.Where = execute;
                }
                else if (GetLookAheadTokenKind() == TokenId.Default)
                {
                    Advance();

                    if (! TryConsumeToken(TokenId.Values))
                    {
                        return false;
                    }
                    // DEFAULT VALUES stores no child and is recorded only through
                    // SetHasOutput(true).
                    ins.SetHasOutput(true);
                }
                else
                {
                    return false;
                }
            }
        }

        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            if (! ParseOptionClause(out OptionClause optionClause))
            {
                return false;
            }
            ins.OptionClause = optionClause;
        }

        ins.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the next token without checking its kind, wraps its text in a NumericLiteral and
    /// always succeeds.
    /// </summary>
    private bool ParseNameLiteral(out NumericLiteral nl)
    {
        nl = null;
        Advance();
        nl = new NumericLiteral(TokenText, Token.TextRange);
        nl.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads name(expression), or name(expression, keyword) where the keyword must be a token
    /// marked in OptionalArgumentTokens. That keyword is consumed but not stored, so only the first
    /// argument appears in the node, as Inner8.
    /// </summary>
    private bool ParseOptionalArgFunction(out ParenthesizedNode5 kvpe)
    {
        kvpe = new ParenthesizedNode5(LookAheadToken.TextRange);
        Advance();

        if (! TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (! ParseOrExpression(out var ie))
        {
            return false;
        }
        kvpe.Inner8 = ie;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (OptionalArgumentTokens[(int)LookAheadToken.Id] == 0)
            {
                return false;
            }

            // The keyword is consumed after the table check: name(x, k) succeeds only if k's token
            // id has a non-zero entry in OptionalArgumentTokens.
            Advance();
        }

        if (! TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        kvpe.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads a set operator and the query that follows it. EXCEPT and INTERSECT map directly, and
    /// any other token except UNION fails without consuming anything. The right-hand query is read
    /// by ParseQuerySpecificationTail into Source.
    /// </summary>
    private bool ParseSetOperation(out JoinClause2 xi)
    {
        QueryExpressionNode operand;

        xi = new JoinClause2(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Except:
                Advance();
                xi.SetJoinType(QueryJoinType.Except);
                break;
            case TokenId.Intersect:
                Advance();
                xi.SetJoinType(QueryJoinType.Intersect);
                break;
            default:
                if (GetLookAheadTokenKind() != TokenId.Union)
                {
                    return false;
                }

                Advance();
                xi.SetJoinType(QueryJoinType.Union);
                // UNION is recorded first and then overwritten with UnionAll when ALL follows.
                if (GetLookAheadTokenKind() == TokenId.All)
                {
                    Advance();
                    xi.SetJoinType(QueryJoinType.UnionAll);
                }
                break;
        }

        if (! ParseQuerySpecificationTail(out operand))
        {
            return false;
        }
        xi.Source = operand;

        xi.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads source, join type, source and, for some join kinds, a condition. Both table sources
    /// and the join type are required, and the node returned by ParseJoinType decides whether a
    /// condition is read.
    /// </summary>
    private bool ParseJoinClause(out ContextMergeNode jp)
    {
        jp = new ContextMergeNode(LookAheadToken.TextRange);
        TableSourceNode left = null;
        TableSourceNode right = null;
        TableJoinNode2 joinNode = null;
        TableJoinType joinType;
        bool needsCondition;
        SqlExpression condition = null;

        if (! ParseJoinedTableSource(out left))
        {
            return false;
        }

        if (! ParseJoinOperator(out joinNode))
        {
            return false;
        }

        if (! ParseJoinedTableSource(out right))
        {
            return false;
        }

        joinType = joinNode.GetJoinType();
        // Inner joins and the three outer joins take a condition; every other join kind leaves the
        // condition, and therefore Target, null.
        if (joinType == TableJoinType.InnerJoin
            || joinType == TableJoinType.LeftOuterJoin
            || joinType == TableJoinType.FullOuterJoin
            || joinType == TableJoinType.RightOuterJoin)
        {
            needsCondition = true;
        }
        else
        {
            needsCondition = false;
        }

        if (needsCondition)
        {
            // The token before the condition is consumed without inspecting its kind.
            Advance();

            if (! ParseScalarExpression(out condition))
            {
                return false;
            }
        }

        // The node made at entry is discarded and a new one is built whose range runs from the
        // left source through the right source. EndOffset then extends it to cover the condition
        // when one was read.
        TextRange range = left.TextRange.MergeWith(right.TextRange);
        jp = new ContextMergeNode(range)
        {
            Left = left,
            Right = right,
            Modifier = joinNode,
            Target = condition
        };
        jp.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one FOR JSON directive. ROOT takes an optional ('name') literal kept in
    /// DirectiveValue; INCLUDE_NULL_VALUES and WITHOUT_ARRAY_WRAPPER take nothing. An unknown token
    /// fails without consuming anything.
    /// </summary>
    private bool ParseJsonDirective(out JsonDirectiveNode jfo)
    {
        jfo = new JsonDirectiveNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Root:
                Advance();
                jfo.SetDirectiveType(JsonDirectiveType.Root);

                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                {
                    Advance();

                    if (! ParseStringLiteralOperand(out QuotedStringLiteral sl))
                    {
                        return false;
                    }
                    jfo.DirectiveValue = sl;

                    if (! TryConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                }

                break;

            case TokenId.Include_Null_Values:
                Advance();
                jfo.SetDirectiveType(JsonDirectiveType.IncludeNullValues);

                break;

            case TokenId.Without_Array_Wrapper:
                Advance();
                jfo.SetDirectiveType(JsonDirectiveType.WithoutArrayWrapper);
                break;

            default:
                return false;

        }

        jfo.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads the target and optional WITH option of a KILL statement; the KILL keyword is not
    /// consumed here. The target is any OR-level expression. After WITH only COMMIT, ROLLBACK or
    /// STATUSONLY is accepted, each mapped to its KillWithType.
    /// </summary>
    private bool ParseKillStatement(out KillStatement ksjs)
    {
        ksjs = new KillStatement(LookAheadToken.TextRange);
        SqlExpression ve;

        if (! ParseOrExpression(out ve))
        {
            return false;
        }
        ksjs.Target = ve;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();

            switch (GetLookAheadTokenKind())
            {
                case TokenId.Commit:
                    Advance();
                    ksjs.SetKillWithType(KillWithType.Commit);
                    break;
                case TokenId.Rollback:
                    Advance();
                    ksjs.SetKillWithType(KillWithType.Rollback);
                    break;
                default:
                    if (GetLookAheadTokenKind() != TokenId.Statusonly)
                    {
                        return false;
                    }

                    Advance();
                    ksjs.SetKillWithType(KillWithType.StatusOnly);
                    break;
            }
        }

        ksjs.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes a leading token without checking its kind, requires KEY, then stores one OR-level
    /// expression as Child.
    /// </summary>
    private bool ParseOptionAssignment(out WrapperStatement ws)
    {
        ws = new WrapperStatement(LookAheadToken.TextRange);
        Advance();

        if (! TryConsumeToken(TokenId.Key))
        {
            return false;
        }

        if (! ParseOrExpression(out SqlExpression ve))
        {
            return false;
        }
        ws.Child = ve;

        ws.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes one token and keeps all but its last character as the name, shrinking the range by
    /// one to match, so a five-character token gives a four-character name. This never fails.
    /// </summary>
    private bool ParseSuffixedName(out SingleChildStatement4 sn)
    {
        sn = new SingleChildStatement4(LookAheadToken.TextRange);
        Advance();

        string tokenText = TokenText;
        sn.Body = new SimpleName(tokenText.Substring(0, tokenText.Length - 1), Token.TextRange.ShrankRightBy(1));

        sn.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads name(a [, b [, c]]) and then an OVER clause, which ParseOverClause must read or the
    /// whole call fails. The first argument goes to FirstChild, the second to ThirdChild, the third
    /// to FourthChild and the OVER clause to SecondChild.
    /// </summary>
    private bool ParseRankFunction(out ChildQuadNode rf)
    {
        rf = new ChildQuadNode(LookAheadToken.TextRange);
        Advance();

        if (! TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (! ParseOrExpression(out SqlExpression first))
        {
            return false;
        }
        rf.FirstChild = first;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (! ParseOrExpression(out SqlExpression third))
            {
                return false;
            }
            rf.ThirdChild = third;

            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                // A third argument is looked for only after a second one has been read.
                if (! ParseOrExpression(out SqlExpression fourth))
                {
                    return false;
                }
                rf.FourthChild = fourth;
            }
        }

        if (! TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (! ParseOverClause(out FourPartNode over))
        {
            return false;
        }
        rf.SecondChild = over;

        rf.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads name([argument]) followed by an OVER clause. The single argument is optional, so empty
    /// parentheses are accepted. The argument is stored in DataType and the OVER clause in
    /// ColumnName.
    /// </summary>
    private bool ParseWindowedCall(out ColumnDefinitionNode5 wc)
    {
        wc = new ColumnDefinitionNode5(LookAheadToken.TextRange);
        Advance();

        if (! TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0
            || AheadIsIdentifier()
            || AheadIsTableFunctionCall()
            || AheadIsExpressionStart()
            || AheadIsStatementKeyword()
            || AheadIsRankingFunctionCall())
        {
            if (! ParseOrExpression(out SqlExpression argument))
            {
                return false;
            }
            wc.DataType = argument;
        }

        if (! TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (! ParseOverClause(out FourPartNode over))
        {
            return false;
        }
        wc.ColumnName = over;

        wc.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Same shape as ParseRankFunction with different slots: up to three arguments go to Condition,
    /// ElseBranch and Finalizer, and the OVER clause read by ParseOverClause goes to Body.
    /// </summary>
    private bool ParseWindowFunction(out ScopedBlock wf)
    {
        wf = new ScopedBlock(LookAheadToken.TextRange);
        Advance();

        if (! TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (! ParseOrExpression(out SqlExpression first))
        {
            return false;
        }
        wf.Condition = first;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (! ParseOrExpression(out SqlExpression second))
            {
                return false;
            }
            wf.ElseBranch = second;

            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (! ParseOrExpression(out SqlExpression third))
                {
                    return false;
                }
                wf.Finalizer = third;
            }
        }

        if (! TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (! ParseOverClause(out FourPartNode over))
        {
            return false;
        }
        wf.Body = over;

        wf.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// After consuming a leading keyword without checking it, reads = view name, optionally
    /// followed by a parenthesised list of column options. The view name goes to Head. When an open
    /// parenthesis follows, at least one column option is required, and each is added to Items in
    /// order.
    /// </summary>
    private bool ParseLedgerViewOption(out BlockNode2 lvo)
    {
        lvo = new BlockNode2(LookAheadToken.TextRange);
        Advance();

        if (! TryConsumeToken(TokenId.Equality))
        {
            return false;
        }

        if (! ParseMultiPartIdentifier(out FullyQualifiedNameNode viewName))
        {
            return false;
        }
        lvo.Head = viewName;

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (! ParseLedgerViewColumn(out LedgerViewNode column))
            {
                return false;
            }
            lvo.Items.Add(column);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (! ParseLedgerViewColumn(out column))
                {
                    return false;
                }
                lvo.Items.Add(column);
            }

            if (! TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        lvo.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one ledger-view column option: one of four keywords selects the LedgerViewType, then =
    /// and a multi-part column name stored in LedgerNode. An unknown keyword fails before anything
    /// is consumed.
    /// </summary>
    private bool ParseLedgerViewColumn(out LedgerViewNode gafv)
    {
        gafv = new LedgerViewNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Transaction_Id_Column_Name:
                Advance();
                gafv.SetViewType(LedgerViewType.TransactionId);
                break;
            case TokenId.Sequence_Number_Column_Name:
                Advance();
                gafv.SetViewType(LedgerViewType.SequenceNumber);
                break;
            case TokenId.Operation_Type_Column_Name:
                Advance();
                gafv.SetViewType(LedgerViewType.OperationType);
                break;
            case TokenId.Operation_Type_Desc_Column_Name:
                Advance();
                gafv.SetViewType(LedgerViewType.OperationTypeDesc);
                break;
            default:
                return false;

        }

        if (! TryConsumeToken(TokenId.Equality))
        {
            return false;
        }

        if (! ParseMultiPartIdentifier(out FullyQualifiedNameNode columnName))
        {
            return false;
        }
        gafv.LedgerNode = columnName;

        gafv.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads name(a, b) with both arguments required, storing them in LeftTyped and RightTyped. A
    /// third argument fails at the expected close parenthesis.
    /// </summary>
    private bool ParseTwoArgumentFunction(out BinaryTypedNode tf)
    {
        tf = new BinaryTypedNode(LookAheadToken.TextRange);
        Advance();

        if (! TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (! ParseOrExpression(out SqlExpression left))
        {
            return false;
        }
        tf.LeftTyped = left;

        if (! TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        if (! ParseOrExpression(out SqlExpression right))
        {
            return false;
        }
        tf.RightTyped = right;

        if (! TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        tf.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes the next token without checking its kind and keeps its full text as a SimpleName.
    /// Unlike ParseIdentifier, a bracketed token keeps its brackets here.
    /// </summary>
    private bool ParseStringIdentifier(out SimpleName nf)
    {
        nf = null;
        Advance();
        nf = new SimpleName(TokenText, Token.TextRange);
        nf.EndOffset = Token.EndOffset;
        return true;
    }
}
