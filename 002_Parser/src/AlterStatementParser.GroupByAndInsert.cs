/*
 * Recognises pieces of T-SQL query and statement text by recursive descent over a token stream and
 * builds one syntax node per construct. Every method follows the same contract. It creates its
 * node from the lookahead token's range and consumes tokens with Advance or TryConsumeToken. It
 * returns false at the first unexpected token and, on success, sets EndOffset to the end of the
 * last consumed token. Methods call one another for sub-parts: the GROUP BY clause reaches items,
 * grouping sets and expression groups, and the insert statement reaches value rows, select bodies
 * and execute statements. Branches are chosen by peeking at the lookahead kind or at first-token
 * tables, and these methods never restore tokens they have already consumed.
 */
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Parses an optional ALL or DISTINCT followed by either DEFAULT or an expression. For
    /// "DISTINCT price" the DISTINCT token is consumed, SetNegated(true) is called and the
    /// expression for price becomes Operand. "ALL price" consumes ALL without setting any flag, so
    /// ALL and no quantifier produce the same node.
    /// </summary>
    private bool ParseSetQuantifier(out WrappedNode6 result)
    {
        // The node starts where the first token starts, including any quantifier keyword, and gets
        // its end only at the bottom, so its range covers the quantifier and the operand together.
        result = new WrappedNode6(LookAheadToken.TextRange);

        TokenId tokenId = GetLookAheadTokenKind();
        if (tokenId == TokenId.All)
        {
            Advance();
        }
        else if (tokenId == TokenId.Distinct)
        {
            Advance();
            result.SetNegated(true);
        }

        // DEFAULT is tested before the expression checks, so it is always handled by
        // ParseDefaultKeyword even if the expression tables would admit it.
        if (GetLookAheadTokenKind() == TokenId.Default)
        {
            SimpleNode defaultNode;
            if (!ParseDefaultKeyword(out defaultNode))
            {
                return false;
            }

            result.Operand = defaultNode;
        }
        else if (ExpressionFirstTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() ||
                 AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            // Reached when the lookahead has a nonzero entry in ExpressionFirstTokens or any
            // AheadIs check succeeds; the same admission test recurs throughout this class.
            SqlExpression expression;
            if (!ParseOrExpression(out expression))
            {
                return false;
            }

            result.Operand = expression;
        }
        else
        {
            // An operand is required, so a bare quantifier with nothing parsable after it fails,
            // with the quantifier token already consumed.
            return false;
        }

        // Token is the last consumed token, so EndOffset marks the end of the operand.
        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseSetQuantifier

    /// <summary>
    /// Parses two literals separated by AND into Left and Right, as in 'a' AND 'z'. Both sides and
    /// the AND are mandatory, and a missing AND returns false after the left literal has been
    /// consumed.
    /// </summary>
    private bool ParseBetweenRange(out DualOperandNode result)
    {
        result = new DualOperandNode(LookAheadToken.TextRange);

        QuotedStringLiteral left;
        if (!ParseStringLiteral(out left))
        {
            return false;
        }

        result.Left = left;

        if (!TryConsumeToken(TokenId.And))
        {
            return false;
        }

        QuotedStringLiteral right;
        if (!ParseStringLiteral(out right))
        {
            return false;
        }

        result.Right = right;
        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseBetweenRange

    /// <summary>
    /// Parses one of two date options, each written as keyword, equals sign, then literal.
    /// EXPIRY_DATE stores its literal in SecondOption and START_DATE stores it in FirstOption. A
    /// reader of the node must use the option type, which is set before the equals check, to know
    /// which slot is filled. Any other leading token fails without consuming input.
    /// </summary>
    private bool ParseGenerateNewKeysDateOptions(out GenerateKeysOptions result)
    {
        result = new GenerateKeysOptions(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Expiry_Date:
                {
                    Advance();
                    result.SetGenerateNewKeysDateOptionsType(GenerateNewKeysDateOptionsType.ExpiryDate);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    QuotedStringLiteral expiryDate;
                    if (!ParseStringLiteral(out expiryDate))
                    {
                        return false;
                    }

                    result.SecondOption = expiryDate;
                    break;
                }

            case TokenId.Start_Date:
                {
                    Advance();
                    result.SetGenerateNewKeysDateOptionsType(GenerateNewKeysDateOptionsType.StartDate);
                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    QuotedStringLiteral startDate;
                    if (!ParseStringLiteral(out startDate))
                    {
                        return false;
                    }

                    result.FirstOption = startDate;
                    break;
                }

            default:
                return false;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseGenerateNewKeysDateOptions

    /// <summary>
    /// Consumes a leading token without checking its kind, then parses a parenthesized list of two
    /// required expressions and an optional third, as in f(a, b) or f(a, b, c). A fourth argument
    /// fails because the close paren is expected right after the third.
    /// </summary>
    private bool ParseTwoArgumentFunction(out TripleChildNode result)
    {
        result = new TripleChildNode(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        SqlExpression first;
        if (!ParseOrExpression(out first))
        {
            return false;
        }

        result.First = first;

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        SqlExpression second;
        if (!ParseOrExpression(out second))
        {
            return false;
        }

        result.Second = second;

        // A comma here is the only signal for the optional third argument; without it the close
        // paren must follow directly.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            SqlExpression third;
            if (!ParseOrExpression(out third))
            {
                return false;
            }

            result.Third = third;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseTwoArgumentFunction

    /// <summary>
    /// Consumes one leading token without checking it, then a name through ParseIdentifier2 stored
    /// in Value. The node's range spans both the leading token and the name.
    /// </summary>
    private bool ParseGotoStatement(out ExpressionStatement3 result)
    {
        result = new ExpressionStatement3(LookAheadToken.TextRange);
        Advance();

        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }

        result.Value = name;
        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseGotoStatement

    /// <summary>
    /// Parses GROUP BY. The first token is consumed without a check and BY is required. A GROUPING
    /// lead sends the rest to ParseGroupingSetsClause. Otherwise comes an optional ALL, a comma
    /// list of items and an optional WITH CUBE or WITH ROLLUP. For "GROUP BY ALL a, b WITH ROLLUP"
    /// the node gets two items, SetAll(true), the type NonAnsi and the Rollup option.
    /// </summary>
    private bool ParseGroupByClause(out GroupByClause2 result)
    {
        result = new GroupByClause2(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.By))
        {
            return false;
        }

        if (GetLookAheadTokenKind() == TokenId.Grouping)
        {
            OptionListNode groupingSets;
            if (!ParseGroupingSetsClause(out groupingSets))
            {
                return false;
            }

            // The grouping sets result goes into HavingClause, and the clause type set next is
            // what tells this form apart from the item list.
            result.HavingClause = groupingSets;
            result.SetClauseType(GroupByClauseType.GroupingSets);
        }
        else if (GroupByFirstTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() ||
                 AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            // ALL is looked for only after the branch test above has already admitted the
            // lookahead token.
            if (GetLookAheadTokenKind() == TokenId.All)
            {
                Advance();
                result.SetAll(true);
            }

            GroupByItem item;
            if (!ParseGroupByItem(out item))
            {
                return false;
            }

            result.Items.Add(item);
            // NonAnsi is set for every item-list form, whether or not ALL or WITH appears.
            result.SetClauseType(GroupByClauseType.NonAnsi);

            // Each comma demands another item, so a trailing comma fails inside ParseGroupByItem.
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseGroupByItem(out item))
                {
                    return false;
                }

                result.Items.Add(item);
            }

            // Once WITH is consumed, only CUBE or ROLLUP may follow; any other token fails the
            // whole clause.
            if (GetLookAheadTokenKind() == TokenId.With)
            {
                Advance();

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Cube:
                        Advance();
                        result.SetWithOption(GroupByWith.Cube);
                        break;

                    case TokenId.Rollup:
                        Advance();
                        result.SetWithOption(GroupByWith.Rollup);
                        break;

                    default:
                        return false;
                }
            }
        }
        else
        {
            // Any other token after BY fails the clause after GROUP and BY have been consumed.
            return false;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseGroupByClause

    /// <summary>
    /// Classifies one GROUP BY item. CUBE and ROLLUP go to the FlaggedChildListNode overload of
    /// ParseGroupByClause and are stored in Order. GROUPING SETS goes to
    /// ParseGroupingSetsSpecification and is stored in Filter. Anything the expression test admits
    /// is stored in Expression. The keyword branches are tested first, so they are taken even if
    /// those keywords would also pass the expression test. SetItemType records which property holds
    /// the item.
    /// </summary>
    private bool ParseGroupByItem(out GroupByItem result)
    {
        result = new GroupByItem(LookAheadToken.TextRange);

        TokenId tokenId = GetLookAheadTokenKind();
        if (tokenId == TokenId.Cube || tokenId == TokenId.Rollup)
        {
            FlaggedChildListNode rollupCube;
            if (!ParseGroupByClause(out rollupCube))
            {
                return false;
            }

            result.Order = rollupCube;
            result.SetItemType(GroupByClauseItemType.RollupCube);
        }
        else if (AheadIsTokenSequence(TokenId.Grouping, TokenId.Sets))
        {
            // GROUPING is matched here only together with SETS, so a GROUPING not followed by SETS
            // falls through to the expression test.
            CompositeNode groupingSets;
            if (!ParseGroupingSetsSpecification(out groupingSets))
            {
                return false;
            }

            result.Filter = groupingSets;
            result.SetItemType(GroupByClauseItemType.GroupingSets);
        }
        else if (ExpressionFirstTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() ||
                 AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            SqlExpression expression;
            if (!ParseOrExpression(out expression))
            {
                return false;
            }

            result.Expression = expression;
            result.SetItemType(GroupByClauseItemType.Expression);
        }
        else
        {
            return false;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseGroupByItem

    /// <summary>
    /// Parses a comma-separated list of at least one grouping set item. For "(a, b), c" the list
    /// gets two items. Empty input, or input starting with a comma, fails at the first item.
    /// </summary>
    private bool ParseGroupingSetList(out GroupingSetsList result)
    {
        result = new GroupingSetsList(LookAheadToken.TextRange);

        GroupingSetItem item;
        if (!ParseGroupingSetItem(out item))
        {
            return false;
        }

        result.Items.Add(item);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseGroupingSetItem(out item))
            {
                return false;
            }

            result.Items.Add(item);
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseGroupingSetList

    /// <summary>
    /// Parses one grouping set element in one of four shapes. A parenthesized group (possibly
    /// empty, as in "()") and a bare expression both become type Simple, with their expressions in
    /// Members. CUBE goes through ParseCubeSpecification into Alias, and ROLLUP goes through
    /// ParsePivotClause into Expression. CUBE and ROLLUP are reached only when the expression test
    /// rejects the lookahead.
    /// </summary>
    private bool ParseGroupingSetItem(out GroupingSetItem result)
    {
        result = new GroupingSetItem(LookAheadToken.TextRange);

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            // The type is set right after the open paren, so an empty group "()" still reads as
            // Simple with zero members.
            result.SetItemType(GroupingSetItemType.Simple);

            // If the token after the paren cannot start an expression, the member list is skipped
            // and a close paren is required at once, which is how "()" is accepted.
            if (ExpressionFirstTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() ||
                AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
            {
                SqlExpression member;
                if (!ParseOrExpression(out member))
                {
                    return false;
                }

                result.Members.Add(member);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    if (!ParseOrExpression(out member))
                    {
                        return false;
                    }

                    result.Members.Add(member);
                }
            }

            // The close paren is mandatory for a parenthesized group, so "(a, b" fails here.
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (ExpressionFirstTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() ||
                 AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            SqlExpression member;
            if (!ParseOrExpression(out member))
            {
                return false;
            }

            result.Members.Add(member);
            result.SetItemType(GroupingSetItemType.Simple);
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Cube:
                    {
                        ColumnList3 cube;
                        if (!ParseColumnReferenceList(out cube))
                        {
                            return false;
                        }

                        result.Alias = cube;
                        result.SetItemType(GroupingSetItemType.Cube);
                        break;
                    }

                case TokenId.Rollup:
                    {
                        ItemListNode11 rollup;
                        if (!ParsePivotClause(out rollup))
                        {
                            return false;
                        }

                        result.Expression = rollup;
                        result.SetItemType(GroupingSetItemType.Rollup);
                        break;
                    }

                default:
                    return false;
            }
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseGroupingSetItem

    /// <summary>
    /// Parses either a parenthesized, possibly empty, comma list of expressions or a single bare
    /// expression into Items. "(a, b)" gives two items, "c" gives one and "()" gives none. Unlike a
    /// grouping set item there is no CUBE or ROLLUP form, so a token that cannot start an
    /// expression fails.
    /// </summary>
    private bool ParseExpressionGroup(out ExpressionListNode6 result)
    {
        result = new ExpressionListNode6(LookAheadToken.TextRange);

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (ExpressionFirstTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() ||
                AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
            {
                SqlExpression expression;
                if (!ParseOrExpression(out expression))
                {
                    return false;
                }

                result.Items.Add(expression);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    if (!ParseOrExpression(out expression))
                    {
                        return false;
                    }

                    result.Items.Add(expression);
                }
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (ExpressionFirstTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() ||
                 AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            SqlExpression expression;
            if (!ParseOrExpression(out expression))
            {
                return false;
            }

            result.Items.Add(expression);
        }
        else
        {
            return false;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseExpressionGroup

    /// <summary>
    /// Collects one or more expression groups separated by commas. "(a, b), c" produces two groups
    /// holding two expressions and one expression. The node's range runs from the start of the
    /// first group to the end of the last.
    /// </summary>
    private bool ParseExpressionGroupList(out ItemListNode6 result)
    {
        result = new ItemListNode6(LookAheadToken.TextRange);

        ExpressionListNode6 group;
        if (!ParseExpressionGroup(out group))
        {
            return false;
        }

        result.Items.Add(group);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseExpressionGroup(out group))
            {
                return false;
            }

            result.Items.Add(group);
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseExpressionGroupList

    /// <summary>
    /// Consumes the next token whatever its kind and wraps its text and range in a node, so it
    /// always returns true. The decision that a literal belongs here rests with the caller, and the
    /// node's range is exactly that one token's.
    /// </summary>
    private bool ParseStringLiteral(out NamedNode3 result)
    {
        Advance();
        result = new NamedNode3(TokenText, Token.TextRange);
        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseStringLiteral

    /// <summary>
    /// Reads one name token. A bracketed identifier loses its first and last characters: "[Order
    /// Id]" has length 10, so Substring(1, 8) gives "Order Id", and the node is replaced by a
    /// BracketedIdentifier2. Any other token is consumed and its text kept as is, so this method
    /// never fails.
    /// </summary>
    private bool ParseIdentifier2(out SimpleName result)
    {
        result = new SimpleName(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.BracketedIdentifier:
                {
                    Advance();
                    string text = TokenText;
                    // The replacement node takes its range from the consumed token, which is the
                    // same token whose range seeded the discarded node.
                    result = new BracketedIdentifier2(text.Substring(1, text.Length - 2), Token.TextRange);
                    break;
                }

            default:
                Advance();
                result.Name = TokenText;
                break;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseIdentifier2

    /// <summary>
    /// Accepts anything AheadIsIdentifier admits, through ParseIdentifier2, and otherwise only
    /// LocalVar or TempVar tokens, whose text is kept verbatim. The identifier check runs first, so
    /// a token passing both tests takes the identifier path. Any other token fails without
    /// consuming input.
    /// </summary>
    private bool ParseVariable(out SimpleName result)
    {
        result = new SimpleName(LookAheadToken.TextRange);

        if (AheadIsIdentifier())
        {
            SimpleName identifier;
            if (!ParseIdentifier2(out identifier))
            {
                return false;
            }

            result = identifier;
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                case TokenId.TempVar:
                    Advance();
                    result = new SimpleName(TokenText, Token.TextRange);
                    break;

                default:
                    return false;
            }
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseVariable

    /// <summary>
    /// After a leading token taken without a check, requires an open paren and a data type, then
    /// optionally a comma and two signed operands separated by a comma. "f(int, 1, -1)" fills
    /// Operand, First and Second. "f(int)" leaves First and Second unset. "f(int, 1)" fails,
    /// because the second comma is required once the first appears.
    /// </summary>
    private bool ParseIdentityFunction(out IdentityFunction2 result)
    {
        result = new IdentityFunction2(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        DataTypeSpecifier dataType;
        if (!ParseDataType(out dataType))
        {
            return false;
        }

        result.Operand = dataType;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            SqlExpression first;
            if (!ParseSignedOperand(out first))
            {
                return false;
            }

            result.First = first;

            if (!TryConsumeToken(TokenId.Comma))
            {
                return false;
            }

            SqlExpression second;
            if (!ParseSignedOperand(out second))
            {
                return false;
            }

            result.Second = second;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseIdentityFunction

    /// <summary>
    /// Consumes the leading keyword, then parses the condition with ParseExpression and one
    /// statement as the then-branch. ELSE is checked only after the then-statement is complete, and
    /// when present it requires another statement. The node ends where the last branch parsed ends.
    /// </summary>
    private bool ParseIfStatement(out IfElseStatement result)
    {
        result = new IfElseStatement(LookAheadToken.TextRange);
        Advance();

        SqlExpression condition;
        if (!ParseExpression(out condition))
        {
            return false;
        }

        result.Condition = condition;

        Statement thenStatement;
        if (!ParseStatement(out thenStatement))
        {
            return false;
        }

        result.ThenStatement = thenStatement;

        if (GetLookAheadTokenKind() == TokenId.Else)
        {
            Advance();

            Statement elseStatement;
            if (!ParseStatement(out elseStatement))
            {
                return false;
            }

            result.ElseStatement = elseStatement;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseIfStatement

    /// <summary>
    /// Tries three shapes in order: a query when SELECT leads, a parenthesized scalar expression
    /// parsed recursively, or a comparison expression. The open paren case is taken before the
    /// comparison test, whatever that test would say. result stays null on every path that fails
    /// before a branch succeeds.
    /// </summary>
    private bool ParseScalarExpression(out SqlExpression result)
    {
        result = null;
        int startOffset = LookAheadToken.StartOffset;

        if (AheadIsTokenSequence(TokenId.Select))
        {
            QueryExpressionNode query;
            if (!ParseQueryTail(out query))
            {
                return false;
            }

            result = query;
        }
        else if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            // Each paren level recurses once and wraps its inner result, so "((x))" yields two
            // nested wrappers.
            Advance();

            SqlExpression inner;
            if (!ParseScalarExpression(out inner))
            {
                return false;
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }

            // The wrapper's range runs from the open paren's start, saved before Advance, to the
            // close paren's end. If "(" sits at offset 10, the range starts at 10 rather than at
            // the inner expression.
            result = new DelegatingExpression(new Parser.Base.TextRange(startOffset, Token.EndOffset)) { Inner6 = inner };
        }
        else if (ComparisonFirstTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() ||
                 AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            SqlExpression comparison;
            if (!ParseComparisonExpression(out comparison))
            {
                return false;
            }

            result = comparison;
        }
        else
        {
            return false;
        }

        // In all three branches the end is the last consumed token: the query's end, the close
        // paren or the comparison's end.
        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseScalarExpression

    /// <summary>
    /// Parses a whole INSERT with a fixed order of parts: TOP, INTO, target, table hints, column
    /// list, OUTPUT, FOR, then exactly one source, then OPTION. A part written out of this order is
    /// never revisited, so it either matches a later check or fails. For "INSERT INTO t VALUES (1,
    /// 2), (3, 4)" the node gets TableName t and two Values rows.
    /// </summary>
    private bool ParseInsertStatement(out InsertStatement result)
    {
        result = new InsertStatement(LookAheadToken.TextRange);
        Advance();

        // The TOP node is stored in Source. Each part below likewise has one fixed property, and
        // readers of the node must use the same ones.
        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            ToggleOptionNode top;
            if (!ParseTopExpression(out top))
            {
                return false;
            }

            result.Source = top;
        }

        // INTO is optional and leaves no trace on the node.
        if (GetLookAheadTokenKind() == TokenId.Into)
        {
            Advance();
        }

        // An object name is tried first. The rowset function table is consulted only when neither
        // InsertTargetFirstTokens nor AheadIsIdentifier admits the token.
        if (InsertTargetFirstTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            FullyQualifiedNameNode tableName;
            if (!ParseMultiPartIdentifier(out tableName))
            {
                return false;
            }

            result.TableName = tableName;
            result.SetInsertTargetType(InsertTargetType.Object);
        }
        else if (RowsetFunctionFirstTokens[(int)LookAheadToken.Id] != 0)
        {
            RowsetFunctionNode rowsetFunction;
            if (!ParseRowsetFunction(out rowsetFunction))
            {
                return false;
            }

            // InsertTargetType tells whether TableName or With holds the target.
            result.With = rowsetFunction;
            result.SetInsertTargetType(InsertTargetType.RowsetFunction);
        }
        else
        {
            return false;
        }

        // A WITH right after the target is read as table hints and stored in Return.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            ElementListNode tableHints;
            if (!ParseTableHintWithList(out tableHints))
            {
                return false;
            }

            result.Return = tableHints;
        }

        // The column list is entered when AheadIsIdentifierAlias holds and AheadIsPairStart does
        // not. One token is consumed without a check before the first name, and the list must end
        // with CloseParen.
        if (AheadIsIdentifierAlias() && !AheadIsPairStart())
        {
            Advance();

            FullyQualifiedNameNode column;
            if (!ParseMultiPartIdentifier(out column))
            {
                return false;
            }

            result.Columns.Add(column);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseMultiPartIdentifier(out column))
                {
                    return false;
                }

                result.Columns.Add(column);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        // The OUTPUT clause is parsed by ParseIntoClause and stored in Select.
        if (GetLookAheadTokenKind() == TokenId.Output)
        {
            MultiListNode output;
            if (!ParseIntoClause(out output))
            {
                return false;
            }

            result.Select = output;
        }

        // A FOR clause is parsed by ParseForClause and stored in Output.
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            ForClauseNode forClause;
            if (!ParseForClause(out forClause))
            {
                return false;
            }

            result.Output = forClause;
        }

        // Exactly one source must follow. If none of VALUES, an open paren, SELECT, EXEC, EXECUTE
        // or DEFAULT leads, the whole insert fails.
        TokenId tokenId = GetLookAheadTokenKind();
        if (tokenId == TokenId.Values)
        {
            Advance();

            // Each row comes from ParseValueList, and a comma after a row requires another row.
            OwnedEntriesNode row;
            if (!ParseValueList(out row))
            {
                return false;
            }

            result.Values.Add(row);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseValueList(out row))
                {
                    return false;
                }

                result.Values.Add(row);
            }
        }
        else if (tokenId == TokenId.OpenParen || tokenId == TokenId.Select)
        {
            // Both an open paren and SELECT go to ParseSelectStatementBody, and the result is
            // stored in Top.
            SelectStatement select;
            if (!ParseSelectStatementBody(out select))
            {
                return false;
            }

            result.Top = select;
        }
        else if (tokenId == TokenId.Exec || tokenId == TokenId.Execute)
        {
            // EXEC and EXECUTE take the same path, and the result is stored in Where.
            ExecuteAsStatement execute;
            if (!ParseExecuteStatement(out execute))
            {
                return false;
            }

            result.Where = execute;
        }
        else if (tokenId == TokenId.Default)
        {
            // DEFAULT must be followed by VALUES. This form records only SetHasOutput(true) and
            // stores no source node.
            Advance();

            if (!TryConsumeToken(TokenId.Values))
            {
                return false;
            }

            result.SetHasOutput(true);
        }
        else
        {
            return false;
        }

        // OPTION is the last part considered, and its clause goes into OptionClause.
        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            OptionClause option;
            if (!ParseOptionClause(out option))
            {
                return false;
            }

            result.OptionClause = option;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseInsertStatement

    /// <summary>
    /// Consumes any next token and wraps its text and range in a NumericLiteral. It never fails, so
    /// the kind check belongs to the caller.
    /// </summary>
    private bool ParseKeyword(out NumericLiteral result)
    {
        Advance();
        result = new NumericLiteral(TokenText, Token.TextRange);
        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseKeyword

    /// <summary>
    /// After a leading token taken without a check, requires an open paren, an expression and a
    /// close paren. Between the expression and the close paren it allows an optional comma followed
    /// by one token whose ArgumentPairOptionTokens entry is nonzero. That token is checked and
    /// consumed, and the node keeps only the expression in Inner8. A comma followed by a token
    /// outside the table fails.
    /// </summary>
    private bool ParseIsJsonFunction(out ParenthesizedNode5 result)
    {
        result = new ParenthesizedNode5(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        SqlExpression expression;
        if (!ParseOrExpression(out expression))
        {
            return false;
        }

        result.Inner8 = expression;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (ArgumentPairOptionTokens[(int)LookAheadToken.Id] != 0)
            {
                Advance();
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

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseIsJsonFunction

    /// <summary>
    /// Parses EXCEPT, INTERSECT, UNION or UNION ALL, then the query that follows into Source. UNION
    /// first records Union and switches to UnionAll only when ALL follows, so "UNION ALL SELECT
    /// ..." ends as UnionAll. Any other lead fails before a token is consumed.
    /// </summary>
    private bool ParseSetOperator(out JoinClause2 result)
    {
        result = new JoinClause2(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Except:
                Advance();
                result.SetJoinType(QueryJoinType.Except);
                break;

            case TokenId.Intersect:
                Advance();
                result.SetJoinType(QueryJoinType.Intersect);
                break;

            case TokenId.Union:
                Advance();
                result.SetJoinType(QueryJoinType.Union);
                if (GetLookAheadTokenKind() == TokenId.All)
                {
                    Advance();
                    result.SetJoinType(QueryJoinType.UnionAll);
                }
                break;

            default:
                return false;
        }

        QueryExpressionNode query;
        if (!ParseQueryTail(out query))
        {
            return false;
        }

        result.Source = query;
        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseSetOperator

    /// <summary>
    /// Parses a left source, a join operator and a right source. For inner, left outer, right outer
    /// and full outer joins it then reads a condition. Join types outside those four get no
    /// condition, so Target stays null. The node is rebuilt at the end so that its range starts at
    /// the left source rather than at the initial lookahead.
    /// </summary>
    private bool ParseJoin(out ContextMergeNode result)
    {
        result = new ContextMergeNode(LookAheadToken.TextRange);
        SqlExpression condition = null;

        TableSourceNode left;
        if (!ParseTableSource(out left))
        {
            return false;
        }

        TableJoinNode2 join;
        // The join operator comes from the ParseJoin overload that yields a TableJoinNode2, and
        // its join type decides below whether a condition is read.
        if (!ParseJoin(out join))
        {
            return false;
        }

        TableSourceNode right;
        if (!ParseTableSource(out right))
        {
            return false;
        }

        TableJoinType joinType = join.GetJoinType();
        if (joinType == TableJoinType.InnerJoin || joinType == TableJoinType.LeftOuterJoin ||
            joinType == TableJoinType.FullOuterJoin || joinType == TableJoinType.RightOuterJoin)
        {
            // One token between the right source and the condition is consumed without checking
            // its kind.
            Advance();

            if (!ParseExpression(out condition))
            {
                return false;
            }
        }

        // MergeWith combines the left and right source ranges. EndOffset is then moved to the last
        // consumed token, which covers the condition when one was parsed.
        result = new ContextMergeNode(left.TextRange.MergeWith(right.TextRange))
        {
            Left = left,
            Right = right,
            Modifier = join,
            Target = condition
        };
        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseJoin

    /// <summary>
    /// Parses one FOR JSON directive: ROOT with an optional parenthesized name literal,
    /// INCLUDE_NULL_VALUES, or WITHOUT_ARRAY_WRAPPER. "ROOT('data')" stores the literal in
    /// DirectiveValue, while a bare ROOT leaves it unset. Any other token fails without consuming
    /// input.
    /// </summary>
    private bool ParseJsonDirective(out JsonDirectiveNode result)
    {
        result = new JsonDirectiveNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Root:
                Advance();
                result.SetDirectiveType(JsonDirectiveType.Root);
                // Once the open paren is seen, both the literal and the close paren are required.
                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                {
                    Advance();

                    QuotedStringLiteral rootName;
                    if (!ParseStringLiteral(out rootName))
                    {
                        return false;
                    }

                    result.DirectiveValue = rootName;

                    if (!TryConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                }
                break;

            case TokenId.Include_Null_Values:
                Advance();
                result.SetDirectiveType(JsonDirectiveType.IncludeNullValues);
                break;

            case TokenId.Without_Array_Wrapper:
                Advance();
                result.SetDirectiveType(JsonDirectiveType.WithoutArrayWrapper);
                break;

            default:
                return false;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseJsonDirective

    /// <summary>
    /// Parses a key literal, a colon and an expression, such as 'name' : col, into Target and
    /// Value. The key is read by ParseStringLiteral, which accepts any token, so a missing colon is
    /// the first point where this can fail.
    /// </summary>
    private bool ParseAssignment(out TwoPartNode result)
    {
        result = new TwoPartNode(LookAheadToken.TextRange);

        QuotedStringLiteral key;
        if (!ParseStringLiteral(out key))
        {
            return false;
        }

        result.Target = key;

        if (!TryConsumeToken(TokenId.Colon))
        {
            return false;
        }

        SqlExpression value;
        if (!ParseOrExpression(out value))
        {
            return false;
        }

        result.Value = value;
        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseAssignment

    /// <summary>
    /// Parses the target expression straight from the current position, so the node's range starts
    /// at the target. An optional WITH follows, which must be followed by COMMIT, ROLLBACK or
    /// STATUSONLY; any other token after WITH fails. Without WITH, no kill option is set.
    /// </summary>
    private bool ParseKillStatement(out KillStatement result)
    {
        result = new KillStatement(LookAheadToken.TextRange);

        SqlExpression target;
        if (!ParseOrExpression(out target))
        {
            return false;
        }

        result.Target = target;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();

            switch (GetLookAheadTokenKind())
            {
                case TokenId.Commit:
                    Advance();
                    result.SetKillWithType(KillWithType.Commit);
                    break;

                case TokenId.Rollback:
                    Advance();
                    result.SetKillWithType(KillWithType.Rollback);
                    break;

                case TokenId.Statusonly:
                    Advance();
                    result.SetKillWithType(KillWithType.StatusOnly);
                    break;

                default:
                    return false;
            }
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseKillStatement

    /// <summary>
    /// After a leading token taken without a check, requires AS and an expression stored in Child.
    /// The range covers the leading token, AS and the expression.
    /// </summary>
    private bool ParseKillStatsStatement(out WrapperStatement result)
    {
        result = new WrapperStatement(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.As))
        {
            return false;
        }

        SqlExpression child;
        if (!ParseOrExpression(out child))
        {
            return false;
        }

        result.Child = child;
        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseKillStatsStatement

    /// <summary>
    /// Consumes one token and keeps all of its text except the last character, shrinking the range
    /// by one to match. A token "abcd" of length 4 yields the name "abc", with a range one
    /// character shorter than the token's.
    /// </summary>
    private bool ParseLabelStatement(out SingleChildStatement4 result)
    {
        result = new SingleChildStatement4(LookAheadToken.TextRange);
        Advance();

        string text = TokenText;
        result.Body = new SimpleName(text.Substring(0, text.Length - 1), Token.TextRange.ShrankRightBy(1));
        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseLabelStatement

    /// <summary>
    /// After a leading token taken without a check, parses an open paren, one to three expressions
    /// and a close paren, then a required OVER clause through ParseOverClause. The slot order is
    /// uneven. The first argument goes to FirstChild, the second to ThirdChild, the third to
    /// FourthChild, and the OVER clause to SecondChild. "f(a, b)" followed by an OVER clause leaves
    /// FourthChild unset.
    /// </summary>
    private bool ParseLagCall(out ChildQuadNode result)
    {
        result = new ChildQuadNode(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        SqlExpression first;
        if (!ParseOrExpression(out first))
        {
            return false;
        }

        result.FirstChild = first;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            SqlExpression third;
            if (!ParseOrExpression(out third))
            {
                return false;
            }

            result.ThirdChild = third;

            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                SqlExpression fourth;
                if (!ParseOrExpression(out fourth))
                {
                    return false;
                }

                result.FourthChild = fourth;
            }
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // A failing OVER clause fails the whole call, even though the close paren has already been
        // consumed.
        FourPartNode overClause;
        if (!ParseOverClause(out overClause))
        {
            return false;
        }

        result.SecondChild = overClause;
        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseLagCall

    /// <summary>
    /// Follows the same pattern with zero or one argument. The parentheses are required, the single
    /// expression is optional and stored in DataType, and the OVER clause goes to ColumnName. "f()"
    /// and "f(x)" both get past the parentheses, while "f(x, y)" fails at the close paren.
    /// </summary>
    private bool ParseLastValueCall(out ColumnDefinitionNode5 result)
    {
        result = new ColumnDefinitionNode5(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (ExpressionFirstTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() ||
            AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            SqlExpression expression;
            if (!ParseOrExpression(out expression))
            {
                return false;
            }

            result.DataType = expression;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        FourPartNode overClause;
        if (!ParseOverClause(out overClause))
        {
            return false;
        }

        result.ColumnName = overClause;
        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseLastValueCall

    /// <summary>
    /// Parses one required argument and up to two more, stored in Condition, ElseBranch and
    /// Finalizer in that order, followed by the OVER clause in Body. "f(a)", "f(a, b)" and "f(a, b,
    /// c)" are accepted, and a fourth argument fails at the close paren.
    /// </summary>
    private bool ParseLeadCall(out ScopedBlock result)
    {
        result = new ScopedBlock(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        SqlExpression condition;
        if (!ParseOrExpression(out condition))
        {
            return false;
        }

        result.Condition = condition;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            SqlExpression elseBranch;
            if (!ParseOrExpression(out elseBranch))
            {
                return false;
            }

            result.ElseBranch = elseBranch;

            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                SqlExpression finalizer;
                if (!ParseOrExpression(out finalizer))
                {
                    return false;
                }

                result.Finalizer = finalizer;
            }
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        FourPartNode overClause;
        if (!ParseOverClause(out overClause))
        {
            return false;
        }

        result.Body = overClause;
        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseLeadCall

    /// <summary>
    /// After a leading token taken without a check, requires an equals sign and a multipart view
    /// name stored in Head, then an optional parenthesized list of ledger column options. Once the
    /// open paren is seen, at least one column is required, so "()" fails, and each comma demands
    /// another column.
    /// </summary>
    private bool ParseLedgerView(out BlockNode2 result)
    {
        result = new BlockNode2(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }

        FullyQualifiedNameNode viewName;
        if (!ParseMultiPartIdentifier(out viewName))
        {
            return false;
        }

        result.Head = viewName;

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            LedgerViewNode column;
            if (!ParseLedgerColumn(out column))
            {
                return false;
            }

            result.Items.Add(column);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseLedgerColumn(out column))
                {
                    return false;
                }

                result.Items.Add(column);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseLedgerView

    /// <summary>
    /// Parses one ledger column option: one of four column-name keywords, an equals sign and a
    /// multipart name stored in LedgerNode. The keyword chooses the view type, which is recorded
    /// before the equals sign is checked. Any other lead fails without consuming input.
    /// </summary>
    private bool ParseLedgerColumn(out LedgerViewNode result)
    {
        result = new LedgerViewNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Transaction_Id_Column_Name:
                Advance();
                result.SetViewType(LedgerViewType.TransactionId);
                break;

            case TokenId.Sequence_Number_Column_Name:
                Advance();
                result.SetViewType(LedgerViewType.SequenceNumber);
                break;

            case TokenId.Operation_Type_Column_Name:
                Advance();
                result.SetViewType(LedgerViewType.OperationType);
                break;

            case TokenId.Operation_Type_Desc_Column_Name:
                Advance();
                result.SetViewType(LedgerViewType.OperationTypeDesc);
                break;

            default:
                return false;
        }

        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }

        FullyQualifiedNameNode columnName;
        if (!ParseMultiPartIdentifier(out columnName))
        {
            return false;
        }

        result.LedgerNode = columnName;
        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseLedgerColumn

    /// <summary>
    /// After a leading token taken without a check, requires exactly two comma-separated
    /// expressions in parentheses, stored in LeftTyped and RightTyped. Unlike
    /// ParseTwoArgumentFunction there is no optional third, so "f(a, b, c)" fails at the close
    /// paren.
    /// </summary>
    private bool ParseLeftFunction(out BinaryTypedNode result)
    {
        result = new BinaryTypedNode(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        SqlExpression left;
        if (!ParseOrExpression(out left))
        {
            return false;
        }

        result.LeftTyped = left;

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        SqlExpression right;
        if (!ParseOrExpression(out right))
        {
            return false;
        }

        result.RightTyped = right;

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        result.EndOffset = Token.EndOffset;

        return true;
    }  // method ParseLeftFunction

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
    }  // method ParseTextKeyword
}  // class AlterStatementParser
