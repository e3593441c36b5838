/*
 * Recursive-descent routines that read T-SQL constructs such as GROUP BY and grouping sets,
 * INSERT, set operators, joined tables, IF, KILL, JSON and ledger-view options, key-date options
 * and several fixed-shape function argument lists, building one syntax node per construct. Every
 * routine follows one protocol: it creates its node from the range of the current lookahead token,
 * consumes tokens through Advance or TryConsumeToken, calls sibling routines for nested parts, and
 * on success sets EndOffset from Token, the last token consumed. A false return means the input
 * does not match; the out node is then only partly filled and callers give up without rewinding.
 * Many routines call Advance before checking anything, so the caller must already have matched
 * that leading keyword.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using System;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    /// <summary>
    /// Reads an optional ALL or DISTINCT quantifier and then either DEFAULT or a full expression.
    /// ALL is consumed but leaves no mark on the node; DISTINCT is consumed and sets the negated
    /// flag. If the next token cannot begin an expression, the method fails without consuming
    /// anything beyond the quantifier.
    /// </summary>
    private bool ParseAggregateArgument(out WrappedNode6 node)
    {
        // The node starts at the quantifier when there is one, so its range covers "DISTINCT x"
        // and not just "x".
        node = new WrappedNode6(LookAheadToken.TextRange);

        TokenId quantifier = GetLookAheadTokenKind();
        if (quantifier == TokenId.All)
        {
            Advance();
        }
        else if (quantifier == TokenId.Distinct)
        {
            Advance();
            node.SetNegated(true);
        }

        // DEFAULT is tested before the expression-start check, so it is parsed through
        // ParseNullStatement and never as an expression.
        if (GetLookAheadTokenKind() == TokenId.Default)
        {
            if (!ParseNullStatement(out SimpleNode defaultNode))
            {
                return false;
            }
            node.Operand = defaultNode;
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            if (!ParseBooleanExpression(out SqlExpression expression))
            {
                return false;
            }
            node.Operand = expression;
        }
        else
        {
            return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a string literal, the keyword TO and a second string literal, for example 'a' TO 'b',
    /// into the node's left and right operands. All three parts are required.
    /// </summary>
    private bool ParseKeyValueOption(out DualOperandNode node)
    {
        node = new DualOperandNode(LookAheadToken.TextRange);
        if (!ParseStringLiteral(out QuotedStringLiteral left))
        {
            return false;
        }
        node.Left = left;
        if (!TryConsumeToken(TokenId.To))
        {
            return false;
        }
        if (!ParseStringLiteral(out QuotedStringLiteral right))
        {
            return false;
        }
        node.Right = right;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads exactly one date option per call: START_DATE = 'literal' fills the first option,
    /// EXPIRY_DATE = 'literal' fills the second. A caller that accepts both options must call this
    /// once for each. Any other leading token fails before anything is consumed.
    /// </summary>
    private bool ParseGenerateNewKeysDate(out GenerateKeysOptions options)
    {
        options = new GenerateKeysOptions(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Start_Date:
                Advance();
                options.SetGenerateNewKeysDateOptionsType(GenerateNewKeysDateOptionsType.StartDate);
                // After the keyword is consumed, the equals sign and the string literal are both
                // required; a bare START_DATE fails.
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseStringLiteral(out QuotedStringLiteral startDate))
                {
                    return false;
                }
                options.FirstOption = startDate;
                break;
            case TokenId.Expiry_Date:
                Advance();
                options.SetGenerateNewKeysDateOptionsType(GenerateNewKeysDateOptionsType.ExpiryDate);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseStringLiteral(out QuotedStringLiteral expiryDate))
                {
                    return false;
                }
                options.SecondOption = expiryDate;
                break;
            default:
                return false;
        }
        options.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the function keyword without checking it, then requires "(", two comma-separated
    /// expressions, an optional third and ")". For "(a, b)" only First and Second are set; for "(a,
    /// b, c)" Third holds c. A fourth argument fails, because the closing parenthesis is then
    /// required.
    /// </summary>
    private bool ParseConvertArguments(out TripleChildNode node)
    {
        node = new TripleChildNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        if (!ParseBooleanExpression(out SqlExpression first))
        {
            return false;
        }
        node.First = first;
        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }
        if (!ParseBooleanExpression(out SqlExpression second))
        {
            return false;
        }
        node.Second = second;
        // The third argument is optional, so a comma here is only peeked at; a missing second
        // comma is not an error.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseBooleanExpression(out SqlExpression third))
            {
                return false;
            }
            node.Third = third;
        }
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the keyword unchecked and then takes the collation name through ParseIdentifier2.
    /// That routine accepts any token, so this method only fails when the input runs out in ways
    /// the token stream itself reports.
    /// </summary>
    private bool ParseGotoStatement(out ExpressionStatement3 node)
    {
        node = new ExpressionStatement3(LookAheadToken.TextRange);
        Advance();
        if (!ParseIdentifier2(out SimpleName collation))
        {
            return false;
        }
        node.Value = collation;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes GROUP without checking it, requires BY, and then reads either the GROUPING SETS
    /// form or a comma-separated item list. The list form may start with ALL and may end with WITH
    /// CUBE or WITH ROLLUP; WITH followed by anything else fails.
    /// </summary>
    private bool ParseGroupByClause(out GroupByClause2 clause)
    {
        clause = new GroupByClause2(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.By))
        {
            return false;
        }

        // Only the single token GROUPING is checked here; ParseGroupingSetsClause must deal with
        // whatever follows it.
        if (GetLookAheadTokenKind() == TokenId.Grouping)
        {
            if (!ParseGroupingSetsClause(out OptionListNode groupingSets))
            {
                return false;
            }
            // The grouping-sets result is stored in the property named HavingClause, and the
            // clause type records which form was read.
            clause.HavingClause = groupingSets;
            clause.SetClauseType(GroupByClauseType.GroupingSets);
        }
        else if (GroupByStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            // ALL is only recognized right after BY. The GroupByStartTokens table has to admit
            // ALL, or a clause such as "GROUP BY ALL x" would fail the start test above.
            if (GetLookAheadTokenKind() == TokenId.All)
            {
                Advance();
                clause.SetAll(true);
            }
            if (!ParseGroupByItem(out GroupByItem firstItem))
            {
                return false;
            }
            clause.Items.Add(firstItem);
            // Every list-form clause is typed NonAnsi, whether or not ALL or WITH appears.
            clause.SetClauseType(GroupByClauseType.NonAnsi);
            // Items are collected as long as a comma follows. "a, b, c" yields three items; a
            // trailing comma fails because ParseGroupByItem is then called on a token that cannot
            // start an item.
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseGroupByItem(out GroupByItem item))
                {
                    return false;
                }
                clause.Items.Add(item);
            }
            if (GetLookAheadTokenKind() == TokenId.With)
            {
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Cube:
                        Advance();
                        clause.SetWithOption(GroupByWith.Cube);
                        break;
                    case TokenId.Rollup:
                        Advance();
                        clause.SetWithOption(GroupByWith.Rollup);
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

        clause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one GROUP BY element and records its kind. CUBE or ROLLUP goes to the cube/rollup
    /// group parser. The two-token sequence GROUPING SETS goes to the grouping-sets parser.
    /// Anything that can begin an expression is read as an expression. Each kind is stored in a
    /// different property of the item.
    /// </summary>
    private bool ParseGroupByItem(out GroupByItem item)
    {
        item = new GroupByItem(LookAheadToken.TextRange);
        TokenId kind = GetLookAheadTokenKind();
        if (kind == TokenId.Cube || kind == TokenId.Rollup)
        {
            if (!ParseCubeOrRollupGroup(out FlaggedChildListNode group))
            {
                return false;
            }
            item.Order = group;
            item.SetItemType(GroupByClauseItemType.RollupCube);
        }
        else if (AheadIsTokenSequence(TokenId.Grouping, TokenId.Sets))
        {
            if (!ParseGroupingSets(out CompositeNode groupingSets))
            {
                return false;
            }
            item.Filter = groupingSets;
            item.SetItemType(GroupByClauseItemType.GroupingSets);
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            if (!ParseBooleanExpression(out SqlExpression expression))
            {
                return false;
            }
            item.Expression = expression;
            item.SetItemType(GroupByClauseItemType.Expression);
        }
        else
        {
            return false;
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one or more grouping-set items separated by commas. At least one item is required,
    /// because the first call is unconditional.
    /// </summary>
    private bool ParseGroupingSetsList(out GroupingSetsList list)
    {
        list = new GroupingSetsList(LookAheadToken.TextRange);
        if (!ParseGroupingSetItem(out GroupingSetItem firstItem))
        {
            return false;
        }
        list.Items.Add(firstItem);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseGroupingSetItem(out GroupingSetItem item))
            {
                return false;
            }
            list.Items.Add(item);
        }
        list.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one grouping set: a parenthesized list of zero or more expressions, a single bare
    /// expression, or a CUBE or ROLLUP element. Both the parenthesized and the bare form are typed
    /// Simple.
    /// </summary>
    private bool ParseGroupingSetItem(out GroupingSetItem item)
    {
        item = new GroupingSetItem(LookAheadToken.TextRange);
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            item.SetItemType(GroupingSetItemType.Simple);
            // When the token after "(" cannot start an expression, the member list is skipped and
            // only ")" is needed, so "()" yields a Simple item with no members, the empty grouping
            // set.
            if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
            {
                if (!ParseBooleanExpression(out SqlExpression firstMember))
                {
                    return false;
                }
                item.Members.Add(firstMember);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseBooleanExpression(out SqlExpression member))
                    {
                        return false;
                    }
                    item.Members.Add(member);
                }
            }
            // The closing parenthesis is required even when members were read, so "(a, b" fails
            // here.
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            if (!ParseBooleanExpression(out SqlExpression member))
            {
                return false;
            }
            item.Members.Add(member);
            item.SetItemType(GroupingSetItemType.Simple);
        }
        else
        {
            // CUBE and ROLLUP are not consumed here; the token is left for ParseColumnList or
            // ParseExpressionListClause, and each result lands in a different property of the
            // item.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Cube:
                    if (!ParseColumnList(out ColumnList3 cube))
                    {
                        return false;
                    }
                    item.Alias = cube;
                    item.SetItemType(GroupingSetItemType.Cube);
                    break;
                case TokenId.Rollup:
                    if (!ParseExpressionListClause(out ItemListNode11 rollup))
                    {
                        return false;
                    }
                    item.Expression = rollup;
                    item.SetItemType(GroupingSetItemType.Rollup);
                    break;
                default:
                    return false;
            }
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads either a parenthesized, possibly empty, comma-separated expression list or a single
    /// bare expression as a one-item list. "(a, b)" gives two items, "()" gives none and "a" gives
    /// one.
    /// </summary>
    private bool ParseParenthesizedExprList(out ExpressionListNode6 list)
    {
        list = new ExpressionListNode6(LookAheadToken.TextRange);
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
            {
                if (!ParseBooleanExpression(out SqlExpression firstItem))
                {
                    return false;
                }
                list.Items.Add(firstItem);
                // Commas inside the parentheses are taken by this loop, so the enclosing
                // collection loop only sees commas that come after ")".
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseBooleanExpression(out SqlExpression item))
                    {
                        return false;
                    }
                    list.Items.Add(item);
                }
            }
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            if (!ParseBooleanExpression(out SqlExpression item))
            {
                return false;
            }
            list.Items.Add(item);
        }
        else
        {
            return false;
        }

        list.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one or more expression lists separated by commas. "(a, b), c" yields two lists, the
    /// first with two items and the second with one.
    /// </summary>
    private bool ParseParenthesizedExprCollection(out ItemListNode6 collection)
    {
        collection = new ItemListNode6(LookAheadToken.TextRange);
        if (!ParseParenthesizedExprList(out ExpressionListNode6 firstList))
        {
            return false;
        }
        collection.Items.Add(firstList);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseParenthesizedExprList(out ExpressionListNode6 list))
            {
                return false;
            }
            collection.Items.Add(list);
        }
        collection.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the current token unchecked and wraps its text and range in a node. It always
    /// returns true, so the caller must have checked the token kind first.
    /// </summary>
    private bool ParseTextLiteral(out NamedNode3 literal)
    {
        Advance();
        literal = new NamedNode3(TokenText, Token.TextRange);
        literal.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes any token as a name. A bracketed identifier loses its first and last characters, so
    /// "[Order Id]" becomes "Order Id", but its range still covers the brackets. Any other token's
    /// text is stored unchanged. It always returns true.
    /// </summary>
    private bool ParseIdentifier2(out SimpleName identifier)
    {
        identifier = new SimpleName(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.BracketedIdentifier:
                Advance();
                string text = TokenText;
                // The plain node built above is replaced, so a bracketed name comes back as a
                // BracketedIdentifier2 typed as SimpleName.
                identifier = new BracketedIdentifier2(text.Substring(1, text.Length - 2), Token.TextRange);
                break;
            default:
                Advance();
                identifier.Name = TokenText;
                break;
        }
        identifier.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts an identifier through ParseIdentifier2 or a LocalVar or TempVar token, whose text is
    /// kept verbatim. Anything else fails without consuming.
    /// </summary>
    private bool ParseVariableReference(out SimpleName variable)
    {
        variable = new SimpleName(LookAheadToken.TextRange);
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier2(out SimpleName identifier))
            {
                return false;
            }
            variable = identifier;
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                case TokenId.TempVar:
                    Advance();
                    variable = new SimpleName(TokenText, Token.TextRange);
                    break;
                default:
                    return false;
            }
        }
        variable.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the function keyword unchecked and requires "(" and a data type. The two operands
    /// are optional only as a pair: "(int)" and "(int, 1, 1)" succeed, while "(int, 1)" fails,
    /// because after the first operand a second comma is required.
    /// </summary>
    private bool ParseFunctionArgumentPair(out IdentityFunction2 function)
    {
        function = new IdentityFunction2(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        if (!TryParseDataType(out DataTypeSpec dataType))
        {
            return false;
        }
        function.Operand = dataType;
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseUnaryOperand2(out SqlExpression first))
            {
                return false;
            }
            function.First = first;
            if (!TryConsumeToken(TokenId.Comma))
            {
                return false;
            }
            if (!ParseUnaryOperand2(out SqlExpression second))
            {
                return false;
            }
            function.Second = second;
        }
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        function.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes IF unchecked, reads a condition and exactly one statement, then an optional ELSE
    /// with one statement. When the then-statement is itself an IF parsed here, that inner call
    /// sees the ELSE first, so an ELSE binds to the nearest IF.
    /// </summary>
    private bool ParseIfStatement(out IfElseStatement statement)
    {
        statement = new IfElseStatement(LookAheadToken.TextRange);
        Advance();
        if (!ParseBooleanExpression(out SqlExpression condition))
        {
            return false;
        }
        statement.Condition = condition;
        if (!ParseStmt(out Statement thenStatement))
        {
            return false;
        }
        statement.ThenStatement = thenStatement;
        if (GetLookAheadTokenKind() == TokenId.Else)
        {
            Advance();
            if (!ParseStmt(out Statement elseStatement))
            {
                return false;
            }
            statement.ElseStatement = elseStatement;
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one side of a join or set operation: a query starting with SELECT, a parenthesized
    /// operand, or a comparison operand. The out value is null until a branch succeeds, so on
    /// failure it may still be null.
    /// </summary>
    private bool ParseJoinOperand(out SqlExpression expression)
    {
        expression = null;
        // The start offset is saved before "(" is consumed, so the wrapper range runs from the
        // opening to the closing parenthesis.
        int startOffset = LookAheadToken.StartOffset;
        if (AheadIsTokenSequence(TokenId.Select))
        {
            if (!ParseQueryExpressionClauses(out QueryExpressionNode query))
            {
                return false;
            }
            expression = query;
        }
        else if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            // The recursion handles nesting: "((x))" gives two DelegatingExpression layers around
            // x, each with its own parenthesized range.
            if (!ParseJoinOperand(out SqlExpression inner))
            {
                return false;
            }
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
            expression = new DelegatingExpression(new TextRange(startOffset, Token.EndOffset))
            {
                Inner6 = inner
            };
        }
        else if (ComparisonOperandStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            if (!ParseComparisonOperand(out SqlExpression operand))
            {
                return false;
            }
            expression = operand;
        }
        else
        {
            return false;
        }

        // Every path that reaches this point has assigned the expression, so it is not null here.
        expression.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads an INSERT statement in a fixed order: optional TOP, optional INTO, a target, optional
    /// WITH table hints, optional column list, optional OUTPUT, optional FOR, a required source and
    /// optional OPTION. A clause that appears out of this order is not recognized, and the
    /// statement fails or ends early. The leading INSERT is consumed unchecked.
    /// </summary>
    private bool ParseInsertStatement(out InsertStatement statement)
    {
        statement = new InsertStatement(LookAheadToken.TextRange);
        Advance();

        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            if (!ParseTopClause(out ToggleOptionNode top))
            {
                return false;
            }
            statement.Source = top;
        }

        // INTO is optional and leaves no mark on the node, so "INSERT t" and "INSERT INTO t" give
        // the same tree.
        if (GetLookAheadTokenKind() == TokenId.Into)
        {
            Advance();
        }

        // Targets that can start a multipart name are tested first; rowset functions are only
        // tried when the name test fails, so a token admitted by both tables is read as a name.
        if (InsertTargetStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseMultipartName(out FullyQualifiedNameNode tableName))
            {
                return false;
            }
            statement.TableName = tableName;
            statement.SetInsertTargetType(InsertTargetType.Object);
        }
        else if (RowsetFunctionStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseRowsetFunction(out RowsetFunctionNode rowsetFunction))
            {
                return false;
            }
            statement.With = rowsetFunction;
            statement.SetInsertTargetType(InsertTargetType.RowsetFunction);
        }
        else
        {
            return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            if (!ParseTableHintList(out ElementListNode tableHints))
            {
                return false;
            }
            statement.Return = tableHints;
        }

        // The column list is entered only when the lookahead is an identifier alias and not a pair
        // start. One token is consumed before the first name, and a closing parenthesis is
        // required after the last one.
        if (AheadIsIdentifierAlias() && !AheadIsPairStart())
        {
            Advance();
            if (!ParseMultipartName(out FullyQualifiedNameNode firstColumn))
            {
                return false;
            }
            statement.Columns.Add(firstColumn);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseMultipartName(out FullyQualifiedNameNode column))
                {
                    return false;
                }
                statement.Columns.Add(column);
            }
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        if (GetLookAheadTokenKind() == TokenId.Output)
        {
            if (!ParseIntoTargetList(out MultiListNode output))
            {
                return false;
            }
            statement.Select = output;
        }

        if (GetLookAheadTokenKind() == TokenId.For)
        {
            if (!ParseForClause(out ForClauseNode forClause))
            {
                return false;
            }
            statement.Output = forClause;
        }

        // The source decides the remaining shape: VALUES with one or more row lists, a query
        // starting with "(" or SELECT, EXEC or EXECUTE, or DEFAULT VALUES. Any other token fails,
        // so a source is required.
        TokenId sourceKind = GetLookAheadTokenKind();
        if (sourceKind == TokenId.Values)
        {
            Advance();
            if (!ParseParenthesizedExpressionList(out OwnedEntriesNode firstRow))
            {
                return false;
            }
            statement.Values.Add(firstRow);
            // Each row is a separate list, so "VALUES (1, 2), (3, 4)" adds two rows.
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseParenthesizedExpressionList(out OwnedEntriesNode row))
                {
                    return false;
                }
                statement.Values.Add(row);
            }
        }
        else if (sourceKind == TokenId.OpenParen || sourceKind == TokenId.Select)
        {
            if (!ParseQueryExpressionWithOption(out SelectStatement select))
            {
                return false;
            }
            statement.Top = select;
        }
        else if (sourceKind == TokenId.Exec || sourceKind == TokenId.Execute)
        {
            if (!ParseExecuteStatement(out ExecuteAsStatement execute))
            {
                return false;
            }
            statement.Where = execute;
        }
        else if (sourceKind == TokenId.Default)
        {
            // DEFAULT must be followed by VALUES. This form stores no child node and records only
            // a flag through SetHasOutput.
            Advance();
            if (!TryConsumeToken(TokenId.Values))
            {
                return false;
            }
            statement.SetHasOutput(true);
        }
        else
        {
            return false;
        }

        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            if (!ParseOptionClause(out OptionClause option))
            {
                return false;
            }
            statement.OptionClause = option;
        }

        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the current token unchecked and wraps its text as a numeric literal. It always
    /// returns true, so the caller must have checked the token kind.
    /// </summary>
    private bool ParseTokenValue(out NumericLiteral literal)
    {
        Advance();
        literal = new NumericLiteral(TokenText, Token.TextRange);
        literal.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the keyword unchecked and requires "(", an expression and ")". An optional second
    /// argument after a comma must be a token listed in SizeOptionTokens. That token is consumed,
    /// but the node keeps only the expression.
    /// </summary>
    private bool ParseIsJsonFunction(out ParenthesizedNode5 node)
    {
        node = new ParenthesizedNode5(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        if (!ParseBooleanExpression(out SqlExpression inner))
        {
            return false;
        }
        node.Inner8 = inner;
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (SizeOptionTokens[(int)LookAheadToken.Id] != 0)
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
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads EXCEPT, INTERSECT, UNION or UNION ALL, followed by a required query expression. A set
    /// operator with nothing after it fails.
    /// </summary>
    private bool ParseSetOperator(out JoinClause2 clause)
    {
        clause = new JoinClause2(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Except:
                Advance();
                clause.SetJoinType(QueryJoinType.Except);
                break;
            case TokenId.Intersect:
                Advance();
                clause.SetJoinType(QueryJoinType.Intersect);
                break;
            case TokenId.Union:
                Advance();
                clause.SetJoinType(QueryJoinType.Union);
                // UNION is recorded first and then overwritten when ALL follows, so the node keeps
                // a single join type.
                if (GetLookAheadTokenKind() == TokenId.All)
                {
                    Advance();
                    clause.SetJoinType(QueryJoinType.UnionAll);
                }
                break;
            default:
                return false;
        }
        if (!ParseQueryExpressionClauses(out QueryExpressionNode source))
        {
            return false;
        }
        clause.Source = source;
        clause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a left table source, a join clause and a right table source, then an optional join
    /// condition depending on the join type. The node is rebuilt at the end, so on failure the out
    /// value is the empty placeholder created first.
    /// </summary>
    private bool ParseJoinedTable(out ContextMergeNode joined)
    {
        joined = new ContextMergeNode(LookAheadToken.TextRange);
        SqlExpression condition = null;
        if (!ParseTableSource(out TableSourceNode left))
        {
            return false;
        }
        if (!ParseJoinClause(out TableJoinNode2 join))
        {
            return false;
        }
        if (!ParseTableSource(out TableSourceNode right))
        {
            return false;
        }

        TableJoinType joinType = join.GetJoinType();
        // Only these four join types take a condition. One token is consumed unchecked before the
        // condition is read; other join types leave the condition null.
        if (joinType == TableJoinType.InnerJoin || joinType == TableJoinType.LeftOuterJoin
            || joinType == TableJoinType.FullOuterJoin || joinType == TableJoinType.RightOuterJoin)
        {
            Advance();
            if (!ParseBooleanExpression(out condition))
            {
                return false;
            }
        }

        // The final range spans from the start of the left source to the end of the right source.
        // The condition's end is covered afterwards through EndOffset.
        TextRange range = left.TextRange.MergeWith(right.TextRange);
        joined = new ContextMergeNode(range)
        {
            Left = left,
            Right = right,
            Modifier = join,
            Target = condition
        };
        joined.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a single JSON directive: ROOT with an optional parenthesized string name,
    /// INCLUDE_NULL_VALUES or WITHOUT_ARRAY_WRAPPER. ROOT with no parentheses leaves the directive
    /// value null.
    /// </summary>
    private bool ParseJsonDirective(out JsonDirectiveNode directive)
    {
        directive = new JsonDirectiveNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Root:
                Advance();
                directive.SetDirectiveType(JsonDirectiveType.Root);
                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                {
                    Advance();
                    if (!ParseStringLiteral(out QuotedStringLiteral rootName))
                    {
                        return false;
                    }
                    directive.DirectiveValue = rootName;
                    if (!TryConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                }
                break;
            case TokenId.Include_Null_Values:
                Advance();
                directive.SetDirectiveType(JsonDirectiveType.IncludeNullValues);
                break;
            case TokenId.Without_Array_Wrapper:
                Advance();
                directive.SetDirectiveType(JsonDirectiveType.WithoutArrayWrapper);
                break;
            default:
                return false;
        }
        directive.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a string key, a colon and an expression value, for example 'name' : expr. All three
    /// parts are required.
    /// </summary>
    private bool ParseJsonKeyValue(out PairedChildrenNode pair)
    {
        pair = new PairedChildrenNode(LookAheadToken.TextRange);
        if (!ParseStringLiteral(out QuotedStringLiteral key))
        {
            return false;
        }
        pair.FirstChild = key;
        if (!TryConsumeToken(TokenId.Colon))
        {
            return false;
        }
        if (!ParseBooleanExpression(out SqlExpression value))
        {
            return false;
        }
        pair.SecondChild = value;
        pair.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Does not consume a keyword. It starts straight at the target expression, so the caller must
    /// already have consumed the statement keyword, and the node's range starts at the target. WITH
    /// must be followed by COMMIT, ROLLBACK or STATUSONLY.
    /// </summary>
    private bool ParseKillStatement(out KillStatement statement)
    {
        statement = new KillStatement(LookAheadToken.TextRange);
        if (!ParseBooleanExpression(out SqlExpression target))
        {
            return false;
        }
        statement.Target = target;
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Commit:
                    Advance();
                    statement.SetKillWithType(KillWithType.Commit);
                    break;
                case TokenId.Rollback:
                    Advance();
                    statement.SetKillWithType(KillWithType.Rollback);
                    break;
                case TokenId.Statusonly:
                    Advance();
                    statement.SetKillWithType(KillWithType.StatusOnly);
                    break;
                default:
                    return false;
            }
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the keyword unchecked and requires OF followed by an expression, which becomes the
    /// single child.
    /// </summary>
    private bool ParseKillStatsStatement(out WrapperStatement statement)
    {
        statement = new WrapperStatement(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Of))
        {
            return false;
        }
        if (!ParseBooleanExpression(out SqlExpression child))
        {
            return false;
        }
        statement.Child = child;
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the current token unchecked and keeps its text without the last character. The
    /// range is shrunk by one on the right to match, so a token "abcd" gives the name "abc", whose
    /// range ends one character earlier. The text must be at least one character long, or Substring
    /// throws.
    /// </summary>
    private bool ParseLabelStatement(out SingleChildStatement4 statement)
    {
        statement = new SingleChildStatement4(LookAheadToken.TextRange);
        Advance();
        string text = TokenText;
        // EndOffset is then set from the full token, so the statement's end includes the dropped
        // character while the name's range does not.
        statement.Body = new SimpleName(text.Substring(0, text.Length - 1), Token.TextRange.ShrankRightBy(1));
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the function keyword unchecked and reads "(", one to three comma-separated
    /// arguments and ")", followed by a required OVER clause. Arguments go to FirstChild,
    /// ThirdChild and FourthChild in that order and the OVER clause to SecondChild; "(a, b)" leaves
    /// FourthChild null.
    /// </summary>
    private bool ParseLagFunction(out ChildQuadNode call)
    {
        call = new ChildQuadNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        if (!ParseBooleanExpression(out SqlExpression first))
        {
            return false;
        }
        call.FirstChild = first;
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseBooleanExpression(out SqlExpression third))
            {
                return false;
            }
            call.ThirdChild = third;
            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseBooleanExpression(out SqlExpression fourth))
                {
                    return false;
                }
                call.FourthChild = fourth;
            }
        }
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        // The OVER clause is not optional: if ParseOverClause fails, the whole call fails.
        if (!ParseOverClause(out FourPartNode over))
        {
            return false;
        }
        call.SecondChild = over;
        call.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the function keyword unchecked and reads "(", at most one argument and ")",
    /// followed by a required OVER clause. Empty parentheses are accepted and leave the argument
    /// null.
    /// </summary>
    private bool ParseLastValueFunction(out ColumnDefinitionNode5 function)
    {
        function = new ColumnDefinitionNode5(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
            || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            if (!ParseBooleanExpression(out SqlExpression argument))
            {
                return false;
            }
            function.DataType = argument;
        }
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        if (!ParseOverClause(out FourPartNode over))
        {
            return false;
        }
        function.ColumnName = over;
        function.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the function keyword unchecked, requires one argument, and accepts up to two more
    /// separated by commas, followed by ")" and a required OVER clause. Each extra argument is only
    /// tried when a comma follows the one before it.
    /// </summary>
    private bool ParseLeadFunction(out ScopedBlock function)
    {
        function = new ScopedBlock(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        if (!ParseBooleanExpression(out SqlExpression condition))
        {
            return false;
        }
        function.Condition = condition;
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseBooleanExpression(out SqlExpression elseBranch))
            {
                return false;
            }
            function.ElseBranch = elseBranch;
            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseBooleanExpression(out SqlExpression finalizer))
                {
                    return false;
                }
                function.Finalizer = finalizer;
            }
        }
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        if (!ParseOverClause(out FourPartNode over))
        {
            return false;
        }
        function.Body = over;
        function.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the keyword unchecked and requires "=" and a multipart view name. An optional
    /// parenthesized list of one or more ledger column mappings may follow; "()" fails, because the
    /// first mapping is required once "(" is consumed.
    /// </summary>
    private bool ParseLedgerViewClause(out BlockNode2 clause)
    {
        clause = new BlockNode2(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }
        if (!ParseMultipartName(out FullyQualifiedNameNode viewName))
        {
            return false;
        }
        clause.Head = viewName;
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            if (!ParseLedgerViewColumn(out LedgerViewNode firstColumn))
            {
                return false;
            }
            clause.Items.Add(firstColumn);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseLedgerViewColumn(out LedgerViewNode column))
                {
                    return false;
                }
                clause.Items.Add(column);
            }
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        clause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one mapping: one of four fixed column keywords, "=" and a multipart name. The keyword
    /// picks the view type, and any other leading token fails before anything is consumed.
    /// </summary>
    private bool ParseLedgerViewColumn(out LedgerViewNode column)
    {
        column = new LedgerViewNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Transaction_Id_Column_Name:
                Advance();
                column.SetViewType(LedgerViewType.TransactionId);
                break;
            case TokenId.Sequence_Number_Column_Name:
                Advance();
                column.SetViewType(LedgerViewType.SequenceNumber);
                break;
            case TokenId.Operation_Type_Column_Name:
                Advance();
                column.SetViewType(LedgerViewType.OperationType);
                break;
            case TokenId.Operation_Type_Desc_Column_Name:
                Advance();
                column.SetViewType(LedgerViewType.OperationTypeDesc);
                break;
            default:
                return false;
        }
        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }
        if (!ParseMultipartName(out FullyQualifiedNameNode columnName))
        {
            return false;
        }
        column.LedgerNode = columnName;
        column.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the function keyword unchecked and requires exactly two comma-separated expressions
    /// in parentheses. One argument or three arguments both fail.
    /// </summary>
    private bool ParseLeftFunction(out BinaryTypedNode function)
    {
        function = new BinaryTypedNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        if (!ParseBooleanExpression(out SqlExpression left))
        {
            return false;
        }
        function.LeftTyped = left;
        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }
        if (!ParseBooleanExpression(out SqlExpression right))
        {
            return false;
        }
        function.RightTyped = right;
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        function.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the current token unchecked and keeps its raw text as a name. Unlike
    /// ParseIdentifier2, it never strips brackets, and it always returns true.
    /// </summary>
    private bool ParseRawTokenText(out SimpleName name)
    {
        Advance();
        name = new SimpleName(TokenText, Token.TextRange);
        name.EndOffset = Token.EndOffset;
        return true;
    }
}
