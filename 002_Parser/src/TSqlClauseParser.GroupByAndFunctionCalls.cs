/*
 * Recursive-descent routines that turn T-SQL clause tokens into syntax-tree nodes. Each method
 * creates its node at the lookahead token's range and consumes tokens with Advance and
 * TryConsumeToken. Nested constructs go to other Parse methods, and the method returns false at
 * the first mismatch; on success EndOffset is set to the end of the last consumed token. All
 * methods share the token stream: LookAheadToken and GetLookAheadTokenKind peek at the next token,
 * while Token and TokenText describe the one just consumed. A false return leaves tokens consumed
 * and the out node partly filled, because nothing here rewinds the stream. Many methods begin with
 * an unchecked Advance, so callers must dispatch on the leading keyword before calling them.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    #region set quantifier and predicates

    /// <summary>
    /// Parses an optional ALL or DISTINCT and then a required operand. DISTINCT is recorded through
    /// SetNegated(true), and ALL leaves the default. The operand must follow even when no
    /// quantifier was present, so a lone DISTINCT fails.
    /// </summary>
    private bool ParseSetQuantifierClause(out WrappedNode6 clause)
    {
        clause = new WrappedNode6(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.All:
                Advance();
                break;
            case TokenId.Distinct:
                Advance();
                clause.SetNegated(true);
                break;
        }

        // DEFAULT is checked before the expression test, so it is parsed as an empty statement and
        // never reaches ParseOrExpression.
        if (GetLookAheadTokenKind() == TokenId.Default)
        {
            SimpleNode emptyStatement;
            if (!ParseEmptyStatement(out emptyStatement))
                return false;
            clause.Operand = emptyStatement;
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            // The start-token table lookup is indexed by the token id, and it is combined with the
            // AheadIs predicates. This same test is repeated throughout the class to decide
            // whether an expression may begin at the lookahead.
            SqlExpression expression;
            if (!ParseOrExpression(out expression))
                return false;
            clause.Operand = expression;
        }
        else
        {
            return false;
        }

        clause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses two string operands separated by a required AND. No keyword is consumed before the
    /// lower bound, so the caller must already have consumed the leading keyword. Both bounds must
    /// be string operands, and any other operand kind makes ParseStringOperand decide the outcome.
    /// </summary>
    private bool ParseBetweenPredicate(out DualOperandNode predicate)
    {
        predicate = new DualOperandNode(LookAheadToken.TextRange);

        QuotedStringLiteral lowerBound;
        if (!ParseStringOperand(out lowerBound))
            return false;
        predicate.Left = lowerBound;

        if (!TryConsumeToken(TokenId.And))
            return false;

        QuotedStringLiteral upperBound;
        if (!ParseStringOperand(out upperBound))
            return false;
        predicate.Right = upperBound;

        predicate.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Handles exactly one option per call. START_DATE = 'x' fills FirstOption and EXPIRY_DATE =
    /// 'y' fills SecondOption, and the option type records which one was seen. Any other leading
    /// token returns false without consuming anything.
    /// </summary>
    private bool ParseGenerateNewKeysDateOptions(out GenerateKeysOptions options)
    {
        options = new GenerateKeysOptions(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Start_Date:
                {
                    Advance();
                    options.SetGenerateNewKeysDateOptionsType(GenerateNewKeysDateOptionsType.StartDate);
                    if (!TryConsumeToken(TokenId.Equality))
                        return false;
                    QuotedStringLiteral startDate;
                    if (!ParseStringOperand(out startDate))
                        return false;
                    options.FirstOption = startDate;
                    break;
                }
            case TokenId.Expiry_Date:
                {
                    Advance();
                    options.SetGenerateNewKeysDateOptionsType(GenerateNewKeysDateOptionsType.ExpiryDate);
                    if (!TryConsumeToken(TokenId.Equality))
                        return false;
                    QuotedStringLiteral expiryDate;
                    if (!ParseStringOperand(out expiryDate))
                        return false;
                    options.SecondOption = expiryDate;
                    break;
                }
            default:
                return false;
        }

        options.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The leading function keyword is consumed unchecked. Then it takes two or three
    /// comma-separated arguments in parentheses. For example, f(a, b) fills First and Second and
    /// leaves Third unset, while f(a, b, c) fills all three; a fourth argument fails at the
    /// required close paren.
    /// </summary>
    private bool ParseTripleArgumentFunction(out TripleChildNode function)
    {
        function = new TripleChildNode(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        SqlExpression first;
        if (!ParseOrExpression(out first))
            return false;
        function.First = first;

        if (!TryConsumeToken(TokenId.Comma))
            return false;

        SqlExpression second;
        if (!ParseOrExpression(out second))
            return false;
        function.Second = second;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            SqlExpression third;
            if (!ParseOrExpression(out third))
                return false;
            function.Third = third;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        function.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips one leading token without checking its kind, then reads a single object name into
    /// Value. ParseObjectNameToken accepts any token, so this method always returns true once the
    /// name step runs.
    /// </summary>
    private bool ParseSingleIdentifier(out ExpressionStatement3 statement)
    {
        statement = new ExpressionStatement3(LookAheadToken.TextRange);
        Advance();

        SimpleName name;
        if (!ParseObjectNameToken(out name))
            return false;
        statement.Value = name;

        statement.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region group by

    /// <summary>
    /// The first token is consumed unchecked and BY is required. GROUPING leads to a grouping-sets
    /// specification stored in HavingClause with type GroupingSets, and WITH CUBE or WITH ROLLUP is
    /// not accepted on that path. Otherwise one or more comma-separated items are parsed with type
    /// NonAnsi, followed by an optional WITH CUBE or WITH ROLLUP.
    /// </summary>
    private bool ParseGroupByClause(out GroupByClause2 clause)
    {
        clause = new GroupByClause2(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.By))
            return false;

        if (GetLookAheadTokenKind() == TokenId.Grouping)
        {
            OptionListNode groupingSets;
            if (!ParseGroupingSetsSpecification(out groupingSets))
                return false;
            clause.HavingClause = groupingSets;
            clause.SetClauseType(GroupByClauseType.GroupingSets);
        }
        else
        {
            // This start test runs before ALL is checked, so GROUP BY ALL is reached only when the
            // test accepts the ALL token.
            if (!(GroupByItemStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                  || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall()))
                return false;

            if (GetLookAheadTokenKind() == TokenId.All)
            {
                Advance();
                clause.SetAll(true);
            }

            GroupByItem item;
            if (!ParseGroupByItem(out item))
                return false;
            clause.Items.Add(item);
            clause.SetClauseType(GroupByClauseType.NonAnsi);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseGroupByItem(out item))
                    return false;
                clause.Items.Add(item);
            }

            // Once WITH has been consumed, anything other than CUBE or ROLLUP fails. A trailing
            // WITH that belongs to a later clause would therefore make the whole clause fail.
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

        clause.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Chooses the item kind from the lookahead, and each kind fills a different slot. CUBE or
    /// ROLLUP goes to Order, GROUPING SETS to Filter, and a plain expression to Expression. The
    /// keyword checks come first, so CUBE and ROLLUP never reach ParseOrExpression.
    /// </summary>
    private bool ParseGroupByItem(out GroupByItem item)
    {
        item = new GroupByItem(LookAheadToken.TextRange);

        TokenId kind = GetLookAheadTokenKind();
        if (kind == TokenId.Cube || kind == TokenId.Rollup)
        {
            FlaggedChildListNode rollupCube;
            if (!ParseGroupingSpecification(out rollupCube))
                return false;
            item.Order = rollupCube;
            item.SetItemType(GroupByClauseItemType.RollupCube);
        }
        else if (AheadIsTokenSequence(TokenId.Grouping, TokenId.Sets))
        {
            CompositeNode groupingSets;
            if (!ParseGroupingSetsClause(out groupingSets))
                return false;
            item.Filter = groupingSets;
            item.SetItemType(GroupByClauseItemType.GroupingSets);
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            SqlExpression expression;
            if (!ParseOrExpression(out expression))
                return false;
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
    /// Reads one or more grouping-set items separated by commas. An empty list fails because the
    /// first item is required. For example, (a), b produces two items.
    /// </summary>
    private bool ParseGroupingSetsList(out GroupingSetsList list)
    {
        list = new GroupingSetsList(LookAheadToken.TextRange);

        GroupingSetItem item;
        if (!ParseGroupingSetItem(out item))
            return false;
        list.Items.Add(item);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseGroupingSetItem(out item))
                return false;
            list.Items.Add(item);
        }

        list.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Four shapes are accepted. A parenthesized list such as (a, b) gives Simple with two members,
    /// and () gives Simple with zero members. A bare expression gives Simple with one member.
    /// ROLLUP is stored in Expression and CUBE in Alias.
    /// </summary>
    private bool ParseGroupingSetItem(out GroupingSetItem item)
    {
        item = new GroupingSetItem(LookAheadToken.TextRange);

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            item.SetItemType(GroupingSetItemType.Simple);

            // The member list is optional inside the parentheses, so () skips straight to the
            // close paren with an empty Members collection.
            if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
            {
                SqlExpression expression;
                if (!ParseOrExpression(out expression))
                    return false;
                item.Members.Add(expression);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseOrExpression(out expression))
                        return false;
                    item.Members.Add(expression);
                }
            }

            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            SqlExpression expression;
            if (!ParseOrExpression(out expression))
                return false;
            item.Members.Add(expression);

            item.SetItemType(GroupingSetItemType.Simple);
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Rollup:
                    {
                        ItemListNode11 rollup;
                        if (!ParsePartitionByClause(out rollup))
                            return false;
                        item.Expression = rollup;
                        item.SetItemType(GroupingSetItemType.Rollup);
                        break;
                    }
                case TokenId.Cube:
                    {
                        ColumnList3 cube;
                        if (!ParseColumnNameList(out cube))
                            return false;
                        item.Alias = cube;
                        item.SetItemType(GroupingSetItemType.Cube);
                        break;
                    }
                default:
                    return false;
            }
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts either a parenthesized, possibly empty, comma list of expressions or a single bare
    /// expression. For example, (a, b) yields two items, () yields none and a yields one. A bare a,
    /// b stops after a and leaves the comma for the caller.
    /// </summary>
    private bool ParseParenthesizedExpressionList(out ExpressionListNode6 list)
    {
        list = new ExpressionListNode6(LookAheadToken.TextRange);

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
            {
                SqlExpression expression;
                if (!ParseOrExpression(out expression))
                    return false;
                list.Items.Add(expression);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseOrExpression(out expression))
                        return false;
                    list.Items.Add(expression);
                }
            }

            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
        }
        else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            SqlExpression expression;
            if (!ParseOrExpression(out expression))
                return false;
            list.Items.Add(expression);
        }
        else
        {
            return false;
        }

        list.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Collects one or more comma-separated expression lists. For example, (a, b), (c) produces two
    /// lists holding 2 and 1 items. A bare a, b also produces two one-item lists, because each bare
    /// expression is its own list.
    /// </summary>
    private bool ParseParenthesizedExpressionsList(out ItemListNode6 list)
    {
        list = new ItemListNode6(LookAheadToken.TextRange);

        ExpressionListNode6 expressions;
        if (!ParseParenthesizedExpressionList(out expressions))
            return false;
        list.Items.Add(expressions);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseParenthesizedExpressionList(out expressions))
                return false;
            list.Items.Add(expressions);
        }

        list.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region names and tokens

    /// <summary>
    /// Consumes one token unconditionally and wraps its text. It always returns true, so the caller
    /// must check the token kind before calling.
    /// </summary>
    private bool ParseStringLiteralToken(out NamedNode3 literal)
    {
        Advance();
        literal = new NamedNode3(TokenText, Token.TextRange);
        literal.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes whatever token is next and always returns true. A bracketed identifier loses its
    /// first and last characters: [Order Details] has length 15, so Substring(1, 13) gives Order
    /// Details. For every other token kind, including DollarIdentifier, the raw text is kept as is.
    /// </summary>
    private bool ParseObjectNameToken(out SimpleName name)
    {
        name = new SimpleName(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.BracketedIdentifier:
                {
                    Advance();
                    string text = TokenText;
                    // This replaces the node created at the top, so the name takes the bracketed
                    // token's own range.
                    name = new BracketedIdentifier2(text.Substring(1, text.Length - 2), Token.TextRange);
                    break;
                }
            case TokenId.DollarIdentifier:
            default:
                Advance();
                name.Name = TokenText;
                break;
        }

        name.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts an identifier through ParseObjectNameToken or a LocalVar or TempVar token taken by
    /// its raw text. Any other token fails without being consumed. Every successful path replaces
    /// the node built at the top.
    /// </summary>
    private bool ParseVariableOrIdentifier(out SimpleName name)
    {
        name = new SimpleName(LookAheadToken.TextRange);

        if (AheadIsIdentifier())
        {
            SimpleName identifier;
            if (!ParseObjectNameToken(out identifier))
                return false;
            name = identifier;
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                case TokenId.TempVar:
                    Advance();
                    name = new SimpleName(TokenText, Token.TextRange);
                    break;
                default:
                    return false;
            }
        }

        name.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the function keyword unchecked and then requires a parenthesized data type. An
    /// optional seed and increment pair follows, each parsed as a signed primary, and the two must
    /// appear together. f(int, 1) fails at the second required comma, while f(int, 1, 1) sets First
    /// and Second.
    /// </summary>
    private bool ParseOpenRowset(out IdentityFunction2 function)
    {
        function = new IdentityFunction2(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        DataTypeReference dataType;
        if (!ParseDataType(out dataType))
            return false;
        function.Operand = dataType;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            SqlExpression seed;
            if (!ParseSignedPrimary(out seed))
                return false;
            function.First = seed;

            if (!TryConsumeToken(TokenId.Comma))
                return false;

            SqlExpression increment;
            if (!ParseSignedPrimary(out increment))
                return false;
            function.Second = increment;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        function.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region control flow

    /// <summary>
    /// Consumes IF unchecked, then parses a scalar condition, one statement and an optional ELSE
    /// statement. If the then-statement is itself parsed through this method, its own ELSE check
    /// runs first, so an ELSE attaches to the innermost IF.
    /// </summary>
    private bool ParseIfStatement(out IfElseStatement statement)
    {
        statement = new IfElseStatement(LookAheadToken.TextRange);
        Advance();

        SqlExpression condition;
        if (!ParseScalarExpression(out condition))
            return false;
        statement.Condition = condition;

        Statement thenStatement;
        if (!ParseStatement(out thenStatement))
            return false;
        statement.ThenStatement = thenStatement;

        if (GetLookAheadTokenKind() == TokenId.Else)
        {
            Advance();
            Statement elseStatement;
            if (!ParseStatement(out elseStatement))
                return false;
            statement.ElseStatement = elseStatement;
        }

        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reuses IfElseStatement. The loop body goes into ThenStatement, and the condition is parsed
    /// with ParseOrExpression rather than ParseScalarExpression. Unlike ParseIfStatement, the WHILE
    /// keyword is checked through TryConsumeToken. A trailing ELSE, when present, fills
    /// ElseStatement.
    /// </summary>
    private bool ParseWhileStatement(out IfElseStatement statement)
    {
        statement = new IfElseStatement(LookAheadToken.TextRange);

        if (!TryConsumeToken(TokenId.While))
            return false;

        SqlExpression condition;
        if (!ParseOrExpression(out condition))
            return false;
        statement.Condition = condition;

        Statement body;
        if (!ParseStatement(out body))
            return false;
        statement.ThenStatement = body;

        if (AheadIsTokenSequence(TokenId.Else))
        {
            if (!TryConsumeToken(TokenId.Else))
                return false;
            Statement elseStatement;
            if (!ParseStatement(out elseStatement))
                return false;
            statement.ElseStatement = elseStatement;
        }

        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Returns a SELECT query body, a parenthesized term or a value expression. startOffset is
    /// captured before the open paren is consumed, so the wrapper's range covers both parentheses.
    /// Each nesting level adds one DelegatingExpression: ((a)) yields two wrappers around a.
    /// </summary>
    private bool ParseParenthesizedTerm(out SqlExpression term)
    {
        term = null;
        SqlExpression inner = null;
        int startOffset = LookAheadToken.StartOffset;

        if (AheadIsTokenSequence(TokenId.Select))
        {
            QueryExpressionNode query;
            if (!ParseSelectQueryBody(out query))
                return false;
            term = query;
        }
        else if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            if (!ParseParenthesizedTerm(out inner))
                return false;
            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
            // The wrapper spans from the opening paren to the end of the just-consumed close
            // paren.
            term = new DelegatingExpression(new TextRange(startOffset, Token.EndOffset))
            {
                Inner6 = inner
            };
        }
        else if (TermStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                 || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            SqlExpression value;
            if (!ParseValueExpression(out value))
                return false;
            term = value;
        }
        else
        {
            return false;
        }

        // term is non-null here because every branch that reaches this line has assigned it.
        term.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region insert

    /// <summary>
    /// Parses INSERT in a fixed order: optional TOP, optional INTO, a required target, optional
    /// WITH hints, an optional column list, optional OUTPUT, optional FOR, a required source and
    /// optional OPTION. Each part lands in a specific property. TOP goes to Source, hints to
    /// Return, OUTPUT to Select, FOR to Output, a query source to Top and EXEC to Where.
    /// </summary>
    private bool ParseInsertStatement(out InsertStatement statement)
    {
        statement = new InsertStatement(LookAheadToken.TextRange);
        Advance();

        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            ToggleOptionNode top;
            if (!ParseParenthesizedTopClause(out top))
                return false;
            statement.Source = top;
        }

        if (GetLookAheadTokenKind() == TokenId.Into)
            Advance();

        // An object name is tried before a rowset function. If neither start test matches, the
        // statement fails with no target.
        if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            FullyQualifiedNameNode tableName;
            if (!ParseColumnReference(out tableName))
                return false;
            statement.TableName = tableName;
            statement.SetInsertTargetType(InsertTargetType.Object);
        }
        else if (RowsetFunctionStartTokens[(int)LookAheadToken.Id] != 0)
        {
            RowsetFunctionNode rowsetFunction;
            if (!ParseRowsetFunction(out rowsetFunction))
                return false;
            statement.With = rowsetFunction;
            statement.SetInsertTargetType(InsertTargetType.RowsetFunction);
        }
        else
        {
            return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            ElementListNode tableHints;
            if (!ParseTableHintList(out tableHints))
                return false;
            statement.Return = tableHints;
        }

        // The column list is entered only when AheadIsIdentifierAlias holds and AheadIsPairStart
        // does not. The token consumed by Advance is balanced by the close paren required after
        // the list, which must contain at least one column.
        if (AheadIsIdentifierAlias() && !AheadIsPairStart())
        {
            Advance();
            FullyQualifiedNameNode column;
            if (!ParseColumnReference(out column))
                return false;
            statement.Columns.Add(column);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseColumnReference(out column))
                    return false;
                statement.Columns.Add(column);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
        }

        if (GetLookAheadTokenKind() == TokenId.Output)
        {
            MultiListNode outputClause;
            if (!ParseFetchStatement(out outputClause))
                return false;
            statement.Select = outputClause;
        }

        if (GetLookAheadTokenKind() == TokenId.For)
        {
            ForClauseNode forClause;
            if (!ParseForClause(out forClause))
                return false;
            statement.Output = forClause;
        }

        // Exactly one source form is required. VALUES takes one or more argument rows, an open
        // paren or SELECT takes a query, EXEC or EXECUTE takes an execute statement, and DEFAULT
        // must be followed by VALUES. Anything else fails.
        TokenId kind = GetLookAheadTokenKind();
        if (kind == TokenId.Values)
        {
            Advance();
            OwnedEntriesNode row;
            if (!ParseExecuteArguments(out row))
                return false;
            statement.Values.Add(row);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseExecuteArguments(out row))
                    return false;
                statement.Values.Add(row);
            }
        }
        else if (kind == TokenId.OpenParen || kind == TokenId.Select)
        {
            SelectStatement select;
            if (!ParseSelectStatement(out select))
                return false;
            statement.Top = select;
        }
        else if (kind == TokenId.Exec || kind == TokenId.Execute)
        {
            ExecuteAsStatement execute;
            if (!ParseExecuteStatement(out execute))
                return false;
            statement.Where = execute;
        }
        else if (kind == TokenId.Default)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Values))
                return false;
            // DEFAULT VALUES is recorded only through this flag, and no source node is stored.
            statement.SetHasOutput(true);
        }
        else
        {
            return false;
        }

        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            OptionClause optionClause;
            if (!ParseOptionClause(out optionClause))
                return false;
            statement.OptionClause = optionClause;
        }

        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes one token unconditionally and keeps its text in a NumericLiteral. It always returns
    /// true.
    /// </summary>
    private bool ParseIdentifierToken(out NumericLiteral literal)
    {
        Advance();
        literal = new NumericLiteral(TokenText, Token.TextRange);
        literal.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Takes one argument and an optional style after a comma. The style must be a single token
    /// accepted by StyleTokens, and it is consumed without being stored in the node. For example,
    /// f(x, s) succeeds only when s's token id has a non-zero entry in StyleTokens.
    /// </summary>
    private bool ParseOptionalStyleFunction(out ParenthesizedNode5 function)
    {
        function = new ParenthesizedNode5(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        SqlExpression argument;
        if (!ParseOrExpression(out argument))
            return false;
        function.Inner8 = argument;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (StyleTokens[(int)LookAheadToken.Id] == 0)
                return false;
            Advance();
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        function.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region joins and set operators

    /// <summary>
    /// Reads the operator and then the right-hand query body. UNION is first recorded as Union and
    /// upgraded to UnionAll when ALL follows. The left operand is not parsed here.
    /// </summary>
    private bool ParseSetOperator(out JoinClause2 join)
    {
        join = new JoinClause2(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Except:
                Advance();
                join.SetJoinType(QueryJoinType.Except);
                break;
            case TokenId.Intersect:
                Advance();
                join.SetJoinType(QueryJoinType.Intersect);
                break;
            case TokenId.Union:
                Advance();
                join.SetJoinType(QueryJoinType.Union);
                if (GetLookAheadTokenKind() == TokenId.All)
                {
                    Advance();
                    join.SetJoinType(QueryJoinType.UnionAll);
                }
                break;
            default:
                return false;
        }

        QueryExpressionNode query;
        if (!ParseSelectQueryBody(out query))
            return false;
        join.Source = query;

        join.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses the left table source, the join operator and the right table source, in that order.
    /// Inner, left, full and right outer joins then take a condition, and other join types leave
    /// Target null. The final node's range is merged from the left and right sources and replaces
    /// the node created at the top.
    /// </summary>
    private bool ParseJoinClause(out ContextMergeNode join)
    {
        join = new ContextMergeNode(LookAheadToken.TextRange);
        TableSourceNode left = null;
        TableSourceNode right = null;
        TableJoinNode2 joinType = null;
        TableJoinType kind;
        bool hasCondition;
        SqlExpression condition = null;

        if (!ParseTableSource(out left))
            return false;

        // This calls the overload that takes a TableJoinNode2, which reads the join operator
        // between the two table sources.
        if (!ParseJoinClause(out joinType))
            return false;

        if (!ParseTableSource(out right))
            return false;

        kind = joinType.GetJoinType();
        if (kind == TableJoinType.InnerJoin || kind == TableJoinType.LeftOuterJoin || kind == TableJoinType.FullOuterJoin
                 || kind == TableJoinType.RightOuterJoin)
            hasCondition = true;
        else
            hasCondition = false;

        if (hasCondition)
        {
            // One token is skipped here without checking its kind before the condition is parsed.
            Advance();
            if (!ParseScalarExpression(out condition))
                return false;
        }

        TextRange range = left.TextRange.MergeWith(right.TextRange);

        join = new ContextMergeNode(range)
        {
            Left = left,
            Right = right,
            Modifier = joinType,
            Target = condition
        };

        join.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region directives and statements

    /// <summary>
    /// Handles one directive per call. ROOT may carry a parenthesized string name stored in
    /// DirectiveValue, and bare ROOT leaves that value unset. INCLUDE_NULL_VALUES and
    /// WITHOUT_ARRAY_WRAPPER carry no value, and any other token fails without being consumed.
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
                    QuotedStringLiteral rootName;
                    if (!ParseStringOperand(out rootName))
                        return false;
                    directive.DirectiveValue = rootName;
                    if (!TryConsumeToken(TokenId.CloseParen))
                        return false;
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
    /// Starts directly with the target expression, because no leading keyword is consumed here. An
    /// optional WITH must be followed by COMMIT, ROLLBACK or STATUSONLY, and any other token after
    /// WITH fails.
    /// </summary>
    private bool ParseKillStatement(out KillStatement statement)
    {
        statement = new KillStatement(LookAheadToken.TextRange);

        SqlExpression target;
        if (!ParseOrExpression(out target))
            return false;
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
    /// Consumes the leading token unchecked and then requires DELAY. The expression that follows is
    /// stored in Child.
    /// </summary>
    private bool ParseNamedArgument(out WrapperStatement statement)
    {
        statement = new WrapperStatement(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.Delay))
            return false;

        SqlExpression child;
        if (!ParseOrExpression(out child))
            return false;
        statement.Child = child;

        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes one token and drops its last character from both the text and the range. For a
    /// token abcd, Body becomes abc, and its range ends one character before the token's end.
    /// EndOffset still uses the full token end.
    /// </summary>
    private bool ParseSuffixedIdentifier(out SingleChildStatement4 statement)
    {
        statement = new SingleChildStatement4(LookAheadToken.TextRange);
        Advance();

        string text = TokenText;
        statement.Body = new SimpleName(text.Substring(0, text.Length - 1), Token.TextRange.ShrankRightBy(1));

        statement.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region function arguments

    /// <summary>
    /// Takes one to three arguments, then a required window specification after the close paren.
    /// The arguments fill FirstChild, ThirdChild and FourthChild in that order, and the window goes
    /// into SecondChild. For example, f(a, b) sets FirstChild and ThirdChild and leaves FourthChild
    /// unset.
    /// </summary>
    private bool ParseQueryFunctionArguments(out ChildQuadNode function)
    {
        function = new ChildQuadNode(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        SqlExpression first;
        if (!ParseOrExpression(out first))
            return false;
        function.FirstChild = first;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            SqlExpression third;
            if (!ParseOrExpression(out third))
                return false;
            function.ThirdChild = third;

            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                SqlExpression fourth;
                if (!ParseOrExpression(out fourth))
                    return false;
                function.FourthChild = fourth;
            }
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        FourPartNode window;
        if (!ParseWindowSpecification(out window))
            return false;
        function.SecondChild = window;

        function.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The argument list may be empty: f() leaves DataType unset, while f(x) stores x there. The
    /// window specification after the close paren is required and goes into ColumnName.
    /// </summary>
    private bool ParseTableFunction(out ColumnDefinitionNode5 function)
    {
        function = new ColumnDefinitionNode5(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
            || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            SqlExpression argument;
            if (!ParseOrExpression(out argument))
                return false;
            function.DataType = argument;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        FourPartNode window;
        if (!ParseWindowSpecification(out window))
            return false;
        function.ColumnName = window;

        function.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Takes one to three arguments in Condition, ElseBranch and Finalizer order, then a required
    /// window specification stored in Body. A fourth argument fails at the close paren.
    /// </summary>
    private bool ParseOpenFunction(out ScopedBlock function)
    {
        function = new ScopedBlock(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        SqlExpression first;
        if (!ParseOrExpression(out first))
            return false;
        function.Condition = first;

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            SqlExpression second;
            if (!ParseOrExpression(out second))
                return false;
            function.ElseBranch = second;

            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                SqlExpression third;
                if (!ParseOrExpression(out third))
                    return false;
                function.Finalizer = third;
            }
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        FourPartNode window;
        if (!ParseWindowSpecification(out window))
            return false;
        function.Body = window;

        function.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region ledger view

    /// <summary>
    /// Consumes the leading token unchecked, requires = and a view name, and stores that name in
    /// Head. An optional parenthesized list of one or more column options follows. An empty ()
    /// fails because the first column is required.
    /// </summary>
    private bool ParseLedgerViewOptions(out BlockNode2 options)
    {
        options = new BlockNode2(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.Equality))
            return false;

        FullyQualifiedNameNode viewName;
        if (!ParseColumnReference(out viewName))
            return false;
        options.Head = viewName;

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            LedgerViewNode column;
            if (!ParseLedgerViewColumn(out column))
                return false;
            options.Items.Add(column);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseLedgerViewColumn(out column))
                    return false;
                options.Items.Add(column);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
        }

        options.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// One of four column-name keywords sets the view type, followed by = and a column reference.
    /// An unrecognised keyword returns false before anything is consumed.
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
            return false;

        FullyQualifiedNameNode columnName;
        if (!ParseColumnReference(out columnName))
            return false;
        column.LedgerNode = columnName;

        column.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region scalar functions

    /// <summary>
    /// The leading keyword is consumed unchecked. It requires exactly two arguments, stored in
    /// LeftTyped and RightTyped. A single argument fails at the comma, and a third fails at the
    /// close paren.
    /// </summary>
    private bool ParseScalarFunctionCall(out BinaryTypedNode function)
    {
        function = new BinaryTypedNode(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        SqlExpression left;
        if (!ParseOrExpression(out left))
            return false;
        function.LeftTyped = left;

        if (!TryConsumeToken(TokenId.Comma))
            return false;

        SqlExpression right;
        if (!ParseOrExpression(out right))
            return false;
        function.RightTyped = right;

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        function.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes one token unconditionally and wraps its raw text as a name. It always returns true,
    /// so the caller must choose the token.
    /// </summary>
    private bool ParseStringIdentifier(out SimpleName name)
    {
        Advance();
        name = new SimpleName(TokenText, Token.TextRange);
        name.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion
}
