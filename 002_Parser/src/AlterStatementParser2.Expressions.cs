/*
 * OR, the loosest operator, which the warehouse parser's precedence climbing (ParseExpression in
 * AlterStatementParser2.OperatorPrecedence.cs) leaves out: a chain of AND-level operands joined by OR, grouped to
 * the left, as the sibling parsers build it. "a = 1 AND b = 2 OR c = 3" gives
 * ((a = 1 AND b = 2) OR c = 3). ParseDefaultableExpression is a value that may also be the
 * keyword DEFAULT (INSERT ... VALUES, UPDATE ... SET, EXECUTE arguments), which the tree keeps as a
 * SimpleNode, the node AstConverter turns into Omni's DefaultExpression. ParseValuesClause reads
 * a table value constructor, VALUES (row), (row), ..., each row as ParseExpressionList reads the
 * rows of INSERT ... VALUES. The ranking functions ROW_NUMBER, RANK, DENSE_RANK, CUME_DIST and
 * PERCENT_RANK are NAME ( ) OVER ( ... ), each kept in the node AstConverter reads its OVER clause
 * from (AliasedNode, AstLeafNode, PlaceholderNode7 Body; SingleChildNode4 Child; ParenthesizedNode2
 * Inner3). RANK here hides the shared statement-text fallback, which would read to the end of the
 * statement. TryParsePrimary reads one operand of the precedence climbing: a literal, NULL, a
 * variable, *, a parenthesized expression or subquery, CASE, a built-in keyword function
 * (TryParseFunctionCall), an ODBC escape, a niladic user or time function, or a name, which is a
 * call (QueryOptionsNode: name and arguments, the shape AstConverter reads) when "(" follows.
 * ParseCastFunction reads CAST ( expression AS type ) into a TypedPairNode (Key, Value), the
 * node AstConverter turns into Omni's CastFunction.
 * ParseCharIndexFunction reads CHARINDEX ( expression [COLLATE c], expression [COLLATE c]
 * [, start] ) into ChildFiveNode (First, Second, their collations in Third and Fourth, the start in
 * Fifth), and ParseNextValueForFunction NEXT VALUE FOR sequence [OVER ( ORDER BY ... )] into
 * ExpressionPairNode (First, Second), the slots AstConverter reads.
 * ParseQueryOptions reads such a call on its own (name ( [DISTINCT] argument, ... )).
 * TryParseWithStatement reads WITH [XMLNAMESPACES (...),] name [(column, ...)] AS (query), ... (the
 * list through ParseXmlNamespaces, each common table expression through ParseKeyValue) and the
 * SELECT it prefixes, whose WithClause keeps them (ListNode of KeyValueNode: name in Key, query in
 * Value, column names in Extras, as AstConverter and the analyzers read them), or the INSERT,
 * UPDATE, DELETE or MERGE it prefixes, in the ListNode slot of each that the converter reads.
 * Also here, each written from the readers of its node: the named windows of the WINDOW clause,
 * WITH XMLNAMESPACES, GROUPING SETS (as the whole GROUP BY and as one item of it), BEGIN ATOMIC
 * WITH ( ... ) ... END and WITHIN GROUP ( ORDER BY ... ).
 */
using Parser.TSQL.Base;

internal partial class AlterStatementParser2
{
    private bool ParseOrExpression(out SqlExpression result)
    {
        result = null;
        int start = LookAheadToken.StartOffset;
        if (!ParseExpressionPrecedence1(out SqlExpression left))
        {
            return false;
        }

        result = left;
        while (GetLookAheadTokenKind() == TokenId.Or)
        {
            var node = new BinaryExpression2(RangeFrom(start));
            node.SetOperatorType(OperatorType.Or);
            node.Left = result;
            Advance();
            if (!ParseExpressionPrecedence1(out SqlExpression right))
            {
                return false;
            }

            node.Right = right;
            result = node;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseDefaultableExpression(out SqlExpression result)
    {
        if (GetLookAheadTokenKind() == TokenId.Default)
        {
            Advance();
            result = new SimpleNode(Token.TextRange);
            return true;
        }

        return ParseOrExpression(out result);
    }

    private bool ParseValuesClause(out EntryListNode3 values)
    {
        values = new EntryListNode3(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Values))
        {
            return false;
        }

        do
        {
            if (GetLookAheadTokenKind() != TokenId.OpenParen || !ParseExpressionList(out OwnedEntriesNode row))
            {
                return false;
            }

            values.Entries.Add(row);
        }
        while (TryConsumeToken(TokenId.Comma));

        values.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The function name is the look-ahead; after the empty argument list, OVER is required.
    /// </summary>
    private bool ParseEmptyCallOver(out FourPartNode over)
    {
        over = null;
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen) || !TryConsumeToken(TokenId.CloseParen) || GetLookAheadTokenKind() != TokenId.Over)
        {
            return false;
        }

        return ParseOverClause(out over);
    }

    private bool ParseRowNumberFunction(out AliasedNode node)
    {
        node = new AliasedNode(LookAheadToken.TextRange);
        if (!ParseEmptyCallOver(out FourPartNode over)) return false;
        node.Body = over;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private new bool ParseRankCall(out AstLeafNode node)
    {
        node = new AstLeafNode(LookAheadToken.TextRange);
        if (!ParseEmptyCallOver(out FourPartNode over)) return false;
        node.Body = over;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseDenseRankFunction(out PlaceholderNode7 node)
    {
        node = new PlaceholderNode7(LookAheadToken.TextRange);
        if (!ParseEmptyCallOver(out FourPartNode over)) return false;
        node.Body = over;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCumeDistFunction(out SingleChildNode4 node)
    {
        node = new SingleChildNode4(LookAheadToken.TextRange);
        if (!ParseEmptyCallOver(out FourPartNode over)) return false;
        node.Child = over;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParsePercentRankFunction(out ParenthesizedNode2 node)
    {
        node = new ParenthesizedNode2(LookAheadToken.TextRange);
        if (!ParseEmptyCallOver(out FourPartNode over)) return false;
        node.Inner3 = over;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private bool TryParsePrimary(out SqlExpression expr)
    {
        expr = null;
        int start = LookAheadToken.StartOffset;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            case TokenId.HexIntegerLiteral:
            case TokenId.StringLiteral:
                if (!ParseConstantLiteral(out expr)) return false;
                break;
            case TokenId.MoneyLiteral:
                if (!ParseMoneyLiteral(out NamedLiteral money)) return false;
                expr = money;
                break;
            case TokenId.Null:
                Advance();
                expr = new EmptyTypedNode(Token.TextRange);
                break;
            case TokenId.LocalVar:
                if (!ParseStringIdentifier(out SimpleName variable)) return false;
                expr = variable;
                break;
            case TokenId.Multiplication:
                Advance();
                expr = FullyQualifiedNameNode.CreateFromObject("*");
                expr.StartOffset = start;
                break;
            case TokenId.OpenBrace:
                if (!ParseOdbcLiteral(out OdbcExpressionNode odbc)) return false;
                expr = odbc;
                break;
            case TokenId.Case when !AheadIsTokenSequence(TokenId.Case, TokenId.When):
                if (!TryParseCaseExpression(out CaseExpression2 simpleCase)) return false;
                expr = simpleCase;
                break;
            case TokenId.Case:
                if (!ParseCaseExpression(out ClauseListNode4 caseExpression)) return false;
                expr = caseExpression;
                break;
            case TokenId.OpenParen:
                if (AheadIsTokenSequence(TokenId.OpenParen, TokenId.Select) || AheadIsTokenSequence(TokenId.OpenParen, TokenId.With))
                {
                    Advance();
                    if (!ParseQuerySpecificationTail(out QueryExpressionNode subquery) || !TryConsumeToken(TokenId.CloseParen)) return false;
                    expr = subquery;
                }
                else
                {
                    Advance();
                    if (!ParseOrExpression(out SqlExpression inner) || !TryConsumeToken(TokenId.CloseParen)) return false;
                    expr = new DelegatingExpression(RangeFrom(start)) { Inner6 = inner };
                }
                break;
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
                Advance();
                expr = new FullyQualifiedNameNode(Token.TextRange) { ObjectIdentifier = new SimpleName(TokenText, Token.TextRange) };
                break;
            default:
                // A built-in keyword function is tried first; a failure that consumed nothing
                // leaves the token to the name branch, any other failure is the call's own.
                int mark = Offset;
                if (TryParseFunctionCall(out TypedNodeBase call))
                {
                    expr = call;
                    break;
                }

                if (Offset != mark)
                {
                    return false;
                }

                FullyQualifiedNameNode name;
                if (GetLookAheadTokenKind() is TokenId.Coalesce or TokenId.Nullif && AheadTwoIs(TokenId.OpenParen))
                {
                    // COALESCE and NULLIF are reserved words called as plain functions by name.
                    Advance();
                    name = new FullyQualifiedNameNode(Token.TextRange) { ObjectIdentifier = new SimpleName(TokenText, Token.TextRange) };
                }
                else if (!AheadIsIdentifier() && GetLookAheadTokenKind() is not (TokenId.Dot or TokenId.TempVar))
                {
                    return false;
                }
                else if (!ParseMultiPartIdentifier(out name)) return false;
                if (GetLookAheadTokenKind() != TokenId.OpenParen)
                {
                    expr = name;
                    break;
                }

                var function = new QueryOptionsNode(RangeFrom(start)) { Name = name };
                if (!ParseFunctionArguments(function)) return false;
                expr = function;
                break;
        }

        expr.EndOffset = Token.EndOffset;
        return true;
    }

    private bool TryParseWithStatement(out Parser.TSQL.Base.Ast.Statement statement)
    {
        statement = null;
        // ParseXmlNamespaces consumes the WITH itself.
        if (GetLookAheadTokenKind() != TokenId.With || !ParseXmlNamespaces(out ListNode? ctes)) return false;
        // The WITH list goes to the slot each statement's printer and AstConverter read it from.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Insert:
                if (!ParseInsertStatement(out InsertStatement insert)) return false;
                insert.Target = ctes;
                statement = insert;
                return true;
            case TokenId.Update:
                if (!ParseUpdateStatement(out UpdateStatement2? update)) return false;
                update!.Sources = ctes;
                statement = update;
                return true;
            case TokenId.Delete:
                if (!ParseDelete(out DeleteStatement delete)) return false;
                delete.Target = ctes;
                statement = delete;
                return true;
            case TokenId.Merge:
                if (!ParseMergeStatement(out MergeStatement8 merge)) return false;
                merge.Target = ctes;
                statement = merge;
                return true;
        }
        if (!ParseQueryStatement(out SelectStatement select)) return false;
        select.WithClause = ctes;
        statement = select;
        return true;
    }

    /// <summary>
    /// One common table expression: name [(column, ...)] AS ( query ).
    /// </summary>
    private bool ParseKeyValue(out KeyValueNode cte)
    {
        cte = new KeyValueNode(LookAheadToken.TextRange);
        if (!ParseIdentifier(out SimpleName name)) return false;
        cte.Key = name;
        if (TryConsumeToken(TokenId.OpenParen))
        {
            do
            {
                if (!ParseIdentifier(out SimpleName column)) return false;
                cte.Extras.Add(column);
            }
            while (TryConsumeToken(TokenId.Comma));

            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        if (!TryConsumeToken(TokenId.As) || !TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseQuerySpecificationTail(out QueryExpressionNode query) || !TryConsumeToken(TokenId.CloseParen)) return false;
        cte.Value = query;
        cte.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCastFunction(out TypedPairNode cast)
    {
        cast = new TypedPairNode(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Cast) || !TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseOrExpression(out SqlExpression value)) return false;
        cast.Key = value;
        if (!TryConsumeToken(TokenId.As) || !ParseDataType(out DataTypeReference type)) return false;
        cast.Value = type;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        cast.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCharIndexFunction(out ChildFiveNode call)
    {
        call = new ChildFiveNode(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Charindex) || !TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseOrExpression(out SqlExpression first)) return false;
        call.First = first;
        if (TryConsumeToken(TokenId.Collate))
        {
            if (!ParseIdentifier(out SimpleName collation)) return false;
            call.Third = collation;
        }

        if (!TryConsumeToken(TokenId.Comma) || !ParseOrExpression(out SqlExpression second)) return false;
        call.Second = second;
        if (TryConsumeToken(TokenId.Collate))
        {
            if (!ParseIdentifier(out SimpleName collation)) return false;
            call.Fourth = collation;
        }

        if (TryConsumeToken(TokenId.Comma))
        {
            if (!ParseOrExpression(out SqlExpression startLocation)) return false;
            call.Fifth = startLocation;
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        call.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseNextValueForFunction(out ExpressionPairNode call)
    {
        call = new ExpressionPairNode(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Next) || !TryConsumeToken(TokenId.Value) || !TryConsumeToken(TokenId.For)) return false;
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode sequence)) return false;
        call.First = sequence;
        if (TryConsumeToken(TokenId.Over))
        {
            if (!TryConsumeToken(TokenId.OpenParen) || GetLookAheadTokenKind() != TokenId.Order || !ParseOrderByClause(out SetClauseNode2 order)) return false;
            call.Second = order;
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        call.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseQueryOptions(out QueryOptionsNode function)
    {
        function = new QueryOptionsNode(LookAheadToken.TextRange);
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode name)) return false;
        function.Name = name;
        return GetLookAheadTokenKind() == TokenId.OpenParen && ParseFunctionArguments(function);
    }

    /// <summary>
    /// The argument list of a call, from its "(" to its ")"; each argument may carry DISTINCT.
    /// </summary>
    private bool ParseFunctionArguments(QueryOptionsNode function)
    {
        Advance();
        if (GetLookAheadTokenKind() != TokenId.CloseParen)
        {
            do
            {
                var argument = new WrappedNode6(LookAheadToken.TextRange);
                if (TryConsumeToken(TokenId.Distinct))
                {
                    argument.SetNegated(true);
                }

                if (!ParseOrExpression(out SqlExpression operand)) return false;
                argument.Operand = operand;
                argument.EndOffset = Token.EndOffset;
                function.Options.Add(argument);
            }
            while (TryConsumeToken(TokenId.Comma));
        }

        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        function.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// One named window of the WINDOW clause: name AS ( [PARTITION BY ...] [ORDER BY ...] [ROWS|RANGE
    /// frame] ), in the slots AstConverter reads for it: the name in ColumnName, PARTITION BY in
    /// DataType, ORDER BY in Collation and the frame in DefaultValue (the parts of ParseOverClause).
    /// </summary>
    private bool ParseWindowDefinition(out ColumnDefinitionNode window)
    {
        window = new ColumnDefinitionNode(LookAheadToken.TextRange);
        if (!ParseIdentifier(out SimpleName name)) return false;
        window.ColumnName = name;
        if (!TryConsumeToken(TokenId.As) || !TryConsumeToken(TokenId.OpenParen)) return false;
        if (GetLookAheadTokenKind() == TokenId.Partition)
        {
            if (!ParsePartitionByClause(out ExpressionList2 partition)) return false;
            window.DataType = partition;
        }
        if (GetLookAheadTokenKind() == TokenId.Order)
        {
            if (!ParseOrderByClause(out SetClauseNode2 order)) return false;
            window.Collation = order;
        }
        if (GetLookAheadTokenKind() is TokenId.Rows or TokenId.Range)
        {
            if (!ParseWindowFrame(out RowRangeClause frame)) return false;
            window.DefaultValue = frame;
        }
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        window.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// XMLNAMESPACES ( 'uri' AS prefix | DEFAULT 'uri' , ... ) of a WITH clause: each declaration a
    /// FlaggedPairNode3 with the URI in Left, the prefix in Right and DEFAULT as the negated flag,
    /// as the printer and AstConverter read them.
    /// </summary>
    private bool ParseXmlNamespaceList(out ColumnListNode3 list)
    {
        list = new ColumnListNode3(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            var item = new FlaggedPairNode3(LookAheadToken.TextRange);
            if (TryConsumeToken(TokenId.Default))
            {
                item.SetNegated(true);
            }
            if (GetLookAheadTokenKind() != TokenId.StringLiteral) return false;
            if (!ParseStringLiteralOperand(out QuotedStringLiteral uri)) return false;
            item.Left = uri;
            if (!item.IsNegated())
            {
                if (!TryConsumeToken(TokenId.As)) return false;
                if (!ParseIdentifier(out SimpleName prefix)) return false;
                item.Right = prefix;
            }
            item.EndOffset = Token.EndOffset;
            list.Columns.Add(item);
        }
        while (TryConsumeToken(TokenId.Comma));
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        list.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// GROUP BY GROUPING SETS ( set, ... ) as the whole clause: one GroupingSetsList per set, each
    /// holding the set's GroupingSetItem ( (a, b), a, (), CUBE (...) or ROLLUP (...) ), as the
    /// printer and AstConverter read them. The look-ahead is GROUPING.
    /// </summary>
    private bool ParseGroupingSetsClause(out OptionListNode clause)
    {
        clause = new OptionListNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Sets) || !TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            var set = new GroupingSetsList(LookAheadToken.TextRange);
            if (!ParseGroupingSetItem(out GroupingSetItem item)) return false;
            set.Items.Add(item);
            set.EndOffset = Token.EndOffset;
            clause.Items.Add(set);
        }
        while (TryConsumeToken(TokenId.Comma));
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        clause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// GROUPING SETS ( set, ... ) as one item of a GROUP BY list: one ItemListNode6 per set with
    /// the set's columns as one ExpressionListNode6 ( (a, b) gives a and b, a gives a, () none),
    /// the shape AstConverter maps to Omni grouping sets. The look-ahead is GROUPING.
    /// </summary>
    private bool ParseGroupingSetsItem(out CompositeNode node)
    {
        node = new CompositeNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Sets) || !TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            var set = new ItemListNode6(LookAheadToken.TextRange);
            var columns = new ExpressionListNode6(LookAheadToken.TextRange);
            if (TryConsumeToken(TokenId.OpenParen))
            {
                if (GetLookAheadTokenKind() != TokenId.CloseParen)
                {
                    do
                    {
                        if (!ParseOrExpression(out SqlExpression column)) return false;
                        columns.Items.Add(column);
                    }
                    while (TryConsumeToken(TokenId.Comma));
                }
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
            }
            else
            {
                if (!ParseOrExpression(out SqlExpression column)) return false;
                columns.Items.Add(column);
            }
            columns.EndOffset = Token.EndOffset;
            set.Items.Add(columns);
            set.EndOffset = Token.EndOffset;
            node.Items.Add(set);
        }
        while (TryConsumeToken(TokenId.Comma));
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// BEGIN ATOMIC WITH ( option, ... ) statements END, the body of a natively compiled routine:
    /// each option a SetOptionsStatement in Blocks (kind in the atomic option type; LANGUAGE's value
    /// in Name, DATEFIRST's in Language, DELAYED_DURABILITY's ON/OFF in Options, as the binders
    /// read them), the statements in Statements, which AstConverter turns into Omni BeginAtomic.
    /// </summary>
    private bool ParseAtomicBlock(out StatementAndBlockNode block)
    {
        block = new StatementAndBlockNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Atomic)) return false;
        if (!TryConsumeToken(TokenId.With) || !TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            if (!ParseAtomicBlockOption(out SetOptionsStatement option)) return false;
            block.Blocks.Add(option);
        }
        while (TryConsumeToken(TokenId.Comma));
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        TryConsumeToken(TokenId.Semicolon);
        if (!ParseStatementList(out System.Collections.Generic.List<Parser.TSQL.Base.Ast.Statement> statements)) return false;
        block.Statements.AddRange(statements);
        if (!TryConsumeToken(TokenId.End)) return false;
        block.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// One option of BEGIN ATOMIC WITH ( ... ): TRANSACTION ISOLATION LEVEL = SNAPSHOT | REPEATABLE
    /// READ | SERIALIZABLE, LANGUAGE = value, DATEFIRST = value, DATEFORMAT = dmy|mdy|..., or
    /// DELAYED_DURABILITY = ON | OFF.
    /// </summary>
    private bool ParseAtomicBlockOption(out SetOptionsStatement option)
    {
        option = new SetOptionsStatement(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Transaction:
                Advance();
                if (!TryConsumeToken(TokenId.Isolation) || !TryConsumeToken(TokenId.Level) || !TryConsumeToken(TokenId.Equality)) return false;
                option.SetAtomicSetOption(AtomicSetOptionType.TransactionIsolationLevel);
                if (TryConsumeToken(TokenId.Snapshot))
                    option.SetTransactionIsolation(Parser.TSQL.Base.TransactionIsolation.Snapshot);
                else if (TryConsumeToken(TokenId.Serializable))
                    option.SetTransactionIsolation(Parser.TSQL.Base.TransactionIsolation.Serializable);
                else if (TryConsumeToken(TokenId.Repeatable) && TryConsumeToken(TokenId.Read))
                    option.SetTransactionIsolation(Parser.TSQL.Base.TransactionIsolation.RepeatableRead);
                else
                    return false;
                break;
            case TokenId.Language:
                Advance();
                if (!TryConsumeToken(TokenId.Equality) || !ParseOrExpression(out SqlExpression language)) return false;
                option.SetAtomicSetOption(AtomicSetOptionType.Language);
                option.Name = language;
                break;
            case TokenId.Datefirst:
                Advance();
                if (!TryConsumeToken(TokenId.Equality) || !ParseOrExpression(out SqlExpression dateFirst)) return false;
                option.SetAtomicSetOption(AtomicSetOptionType.DateFirst);
                option.Language = dateFirst;
                break;
            case TokenId.Dateformat:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                // The format is a bare word named as the DateFormatType member (dmy, mdy, ...).
                if (!System.Enum.TryParse(LookAheadTokenText, true, out DateFormatType format) || format == DateFormatType.Invalid) return false;
                Advance();
                option.SetAtomicSetOption(AtomicSetOptionType.DateFormat);
                option.SetDateFormat(format);
                break;
            case TokenId.Delayed_Durability:
                Advance();
                if (!TryConsumeToken(TokenId.Equality) || !ParseOnOffOption(out OnOffOptionNode onOff)) return false;
                option.SetAtomicSetOption(AtomicSetOptionType.DelayedDurability);
                option.Options = onOff;
                break;
            default:
                return false;
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// WITHIN GROUP ( ORDER BY expression [ASC | DESC], ... ) after an ordered-set call such as
    /// STRING_AGG: the expressions in Items and DESC as the one flag of the list (the node keeps a
    /// single direction, as AstConverter reads and writes it).
    /// </summary>
    private bool TryParseWithinGroupClause(out FlaggedListNode node)
    {
        node = new FlaggedListNode(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Within) || !TryConsumeToken(TokenId.Group)) return false;
        if (!TryConsumeToken(TokenId.OpenParen) || !TryConsumeToken(TokenId.Order) || !TryConsumeToken(TokenId.By)) return false;
        do
        {
            if (!ParseOrExpression(out SqlExpression item)) return false;
            node.Items.Add(item);
            if (TryConsumeToken(TokenId.Desc))
                node.SetFlag(true);
            else
                TryConsumeToken(TokenId.Asc);
        }
        while (TryConsumeToken(TokenId.Comma));
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }
}
