/*
 * Turns token runs from SQL Server statements into syntax tree nodes, one recursive-descent method
 * per construct. Every method works the same way: it creates its node spanning from the current
 * lookahead token, consumes tokens through Advance and TryConsumeToken, fills node fields, and
 * returns false at the first mismatch, leaving a partly filled node in the out parameter. On
 * success, EndOffset is set from Token, so the node's span ends where the current token ends.
 * Methods call each other for nested pieces. For example, window specifications reuse the
 * partition and ORDER BY parsers, and query expressions recurse into themselves for parenthesised
 * subqueries.
 */
using global::Parser.TSQL.Base;
using global::Parser.TSQL.Base.Ast;
using global::Parser.Base;

internal sealed partial class TSqlClauseParser
{
    /// <summary>
    /// Reads a leading keyword, then a parenthesised list of two or three expressions into
    /// FirstPart, SecondPart and ThirdPart. Next comes an optional WITH followed by either a name
    /// (Tail) or a parenthesised column definition list (Clauses), then an optional alias
    /// (Options). For example, "X(a, b) WITH (c int) AS t" fills FirstPart, SecondPart, one column
    /// definition and the alias.
    /// </summary>
    private bool ParseOpenRowset(out MultiPartNode result)
    {
        // The leading keyword is skipped without checking its kind, so the caller must already
        // have matched it.
        result = new MultiPartNode(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseOrExpression(out var first))
        {
            return false;
        }
        result.FirstPart = first;

        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        if (!ParseOrExpression(out var second))
        {
            return false;
        }
        result.SecondPart = second;

        // The third argument is optional. With "(a, b)" ThirdPart stays unset, and with "(a, b,
        // c)" it is filled.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrExpression(out var third))
            {
                return false;
            }
            result.ThirdPart = third;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();

            // After WITH, a name is chosen when the ObjectNameStartTokens table has a nonzero entry for the
            // lookahead id or the lookahead is an identifier. Otherwise an opening parenthesis
            // starts a column list. Any other token fails even though WITH has already been
            // consumed.
            if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
            {
                if (!ParseColumnReference(out FullyQualifiedNameNode tableName))
                {
                    return false;
                }
                result.Tail = tableName;
            }
            else if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();
                if (!ParseColumnDefinition(out ExpressionQuadNode column))
                {
                    return false;
                }
                result.Clauses.Add(column);

                // At least one column definition is required, so "WITH ()" fails inside
                // ParseColumnDefinition. Further definitions must each be preceded by a comma.
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseColumnDefinition(out ExpressionQuadNode column2))
                    {
                        return false;
                    }
                    result.Clauses.Add(column2);
                }

                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }

        // The alias section is entered only when AheadIsAliasName agrees. AS is optional, but
        // whatever follows must be an identifier or a TempVar token, so a bare "AS" followed by
        // anything else fails.
        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }

            if (AheadIsIdentifier())
            {
                if (!ParseObjectNameToken(out var alias))
                {
                    return false;
                }
                result.Options = alias;
            }
            else if (GetLookAheadTokenKind() == TokenId.TempVar)
            {
                if (!ParseIdentifier(out var tempAlias))
                {
                    return false;
                }
                result.Options = tempAlias;
            }
            else
            {
                return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a target read by ParseStringIdentifier, then either "= expression" into Right or a
    /// single Unknown-kind token. Any other following token makes the whole assignment fail.
    /// </summary>
    private bool ParseColumnAssignment(out AssignmentNode6 result)
    {
        Parser.Base.Token startToken = LookAheadToken;
        result = new AssignmentNode6(startToken.TextRange);

        if (!ParseStringIdentifier(out var targetVariableRef))
        {
            return false;
        }
        result.Left = targetVariableRef;


        switch (GetLookAheadTokenKind())
        {
            case TokenId.Equality:
                Advance();
                if (!ParseOrExpression(out var expr))
                {
                    return false;
                }
                result.Right = expr;
                break;

            // This form is consumed with no right-hand side, so Right stays unset and only Left
            // carries data.
            case TokenId.Unknown:
                Advance();
                break;

            default:
                return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads the OPTION keyword and a parenthesised, comma-separated list of query options, keeping
    /// source order in Options. The first option is mandatory, so an empty "()" fails. A trailing
    /// comma also fails, because another option is then required.
    /// </summary>
    private bool ParseOptionClause(out OptionClause result)
    {
        result = new OptionClause(LookAheadToken.TextRange);
        Advance(); // Option

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseQueryOption(out var option))
        {
            return false;
        }
        result.Options.Add(option);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseQueryOption(out var option2))
            {
                return false;
            }
            result.Options.Add(option2);
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    // ------------------------------------------------------------------
    // Order By
    // ------------------------------------------------------------------
    private bool ParseOrderByClause(out SetClauseNode2 result)
    {
        // Reads ORDER BY and one or more comma-separated items into Assignments. If OFFSET follows
        // the last item, it is delegated to ParseOffsetFetch and stored in From. Window
        // specifications call this method too, so it must stop at a closing parenthesis without
        // consuming it.
        result = new SetClauseNode2(LookAheadToken.TextRange);
        Advance(); // Order

        if (!TryConsumeToken(TokenId.By))
        {
            return false;
        }

        if (!ParseOrderByItem(out var item))
        {
            return false;
        }
        result.Assignments.Add(item);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrderByItem(out var item2))
            {
                return false;
            }
            result.Assignments.Add(item2);
        }

        // OFFSET is only looked for after the full item list, so "ORDER BY a OFFSET ..." attaches
        // the offset to the clause rather than to the item a.
        if (GetLookAheadTokenKind() == TokenId.Offset)
        {
            if (!ParseOffsetFetch(out var offsetClause))
            {
                return false;
            }
            result.From = offsetClause;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one sort key: an expression into Clause, followed by at most one modifier.
    /// </summary>
    private bool ParseOrderByItem(out OptionalClause2 result)
    {
        Parser.Base.Token startToken = LookAheadToken;
        result = new OptionalClause2(startToken.TextRange);

        if (!ParseOrExpression(out var intExpr))
        {
            return false;
        }
        result.Clause = intExpr;

        // The SortDirectionTokens table gates the modifier check. If it flags a token that is not Asc, Desc or
        // Using, the item fails instead of ending, so the table and the switch below must stay in
        // agreement.
        if (SortDirectionTokens[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Asc:
                {
                    // Asc is consumed but leaves the node's flag untouched, so it is recorded the
                    // same as no modifier at all.
                    Advance();
                    break;
                }
                case TokenId.Desc:
                {
                    Advance();
                    // Only Desc turns on the enabled flag. For example, "x DESC" yields Clause = x
                    // with the flag set.
                    result.SetEnabled(true);
                    break;
                }
                case TokenId.Using:
                {
                    // USING is followed by an operator name stored in Name, and the flag is left
                    // as it was.
                    Advance();
                    if (!ParseObjectNameToken(out var comparisonOperatorName))
                    {
                        return false;
                    }
                    result.Name = comparisonOperatorName;
                    break;
                }
                default:
                {
                    return false;
                }
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a column reference into Constraint, optionally followed by ASC or DESC. Only DESC
    /// sets the flagged state. ASC is consumed and leaves it untouched.
    /// </summary>
    private bool ParseSortSpecification(out ConstraintEntry result)
    {
        Parser.Base.Token startToken = LookAheadToken;
        result = new ConstraintEntry(startToken.TextRange);

        if (!ParseColumnReference(out FullyQualifiedNameNode columnRef))
        {
            return false;
        }
        result.Constraint = columnRef;

        if (GetLookAheadTokenKind() is TokenId.Asc or TokenId.Desc)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Asc:
                {
                    Advance();
                    break;
                }
                case TokenId.Desc:
                {
                    Advance();
                    result.SetFlagged(true);
                    break;
                }
                default:
                {
                    return false;
                }
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a leading keyword and a comma-separated list of select elements into FirstItems. An
    /// optional INTO target follows, and after it an optional parenthesised list into SecondItems,
    /// whose entries are read by ParseVariableOrIdentifier.
    /// </summary>
    private bool ParseFetchStatement(out MultiListNode result)
    {
        result = new MultiListNode(LookAheadToken.TextRange);
        Advance();

        if (!ParseSelectElement(out var item))
        {
            return false;
        }
        result.FirstItems.Add(item);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseSelectElement(out var item2))
            {
                return false;
            }
            result.FirstItems.Add(item2);
        }

        if (GetLookAheadTokenKind() == TokenId.Into)
        {
            Advance();

            // A LocalVar token is tested first and stored in Lead. Only other names reach the
            // column-reference branch and land in Tail, so at most one of the two is filled.
            if (GetLookAheadTokenKind() == TokenId.LocalVar)
            {
                if (!ParseStringIdentifier(out var variableRef))
                {
                    return false;
                }
                result.Lead = variableRef;
            }
            else if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
            {
                if (!ParseColumnReference(out FullyQualifiedNameNode columnRef))
                {
                    return false;
                }
                result.Tail = columnRef;
            }
            else
            {
                return false;
            }

            // The parenthesised list is only recognised after an INTO target. Without INTO, an
            // opening parenthesis is left for the caller.
            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();
                if (!ParseVariableOrIdentifier(out var spec))
                {
                    return false;
                }
                result.SecondItems.Add(spec);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseVariableOrIdentifier(out var spec2))
                    {
                        return false;
                    }
                    result.SecondItems.Add(spec2);
                }

                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }
            }

        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    // ------------------------------------------------------------------
    // Window Specification
    // ------------------------------------------------------------------
    private bool ParseWindowSpecification(out FourPartNode result)
    {
        // Reads the WINDOW keyword, then either a window name into Target or a parenthesised
        // specification. That specification holds an optional partition clause (Source), ORDER BY
        // (Condition) and a ROWS or RANGE frame (Alias), checked in that fixed order.
        result = new FourPartNode(LookAheadToken.TextRange);
        Advance(); // Window

        if (AheadIsIdentifier())
        {
            if (!ParseObjectNameToken(out var windowName))
            {
                return false;
            }
            result.Target = windowName;
        }
        else if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            // Each part is optional, so "()" is accepted with all three fields empty. Parts
            // written out of order, such as ORDER BY before PARTITION BY, leave PARTITION unread
            // and fail at the closing parenthesis check.
            Advance();

            // PARTITION BY
            if (GetLookAheadTokenKind() == TokenId.Partition)
            {
                if (!ParsePartitionClause(out var pb))
                {
                    return false;
                }
                result.Source = pb;
            }

            // ORDER BY
            if (GetLookAheadTokenKind() == TokenId.Order)
            {
                if (!ParseOrderByClause(out var ob))
                {
                    return false;
                }
                result.Condition = ob;
            }

            // Window frame
            if (GetLookAheadTokenKind() is TokenId.Range or TokenId.Rows)
            {
                if (!ParseWindowFrameClause(out var wf))
                {
                    return false;
                }
                result.Alias = wf;
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else
        {
            return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips the leading token, reads one expression into Inner6, and then requires a closing
    /// parenthesis. A following COLLATE is optional and takes a name into Inner.
    /// </summary>
    private bool ParseCollateClause(out DelegatingExpression result)
    {
        result = new DelegatingExpression(LookAheadToken.TextRange);
        Advance();

        if (!ParseOrExpression(out var escapeChar))
        {
            return false;
        }
        result.Inner6 = escapeChar;

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance();
            if (!ParseObjectNameToken(out var collation))
            {
                return false;
            }
            result.Inner = collation;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips the leading token, parses one complete statement into Body via ParseStatement, and
    /// requires a closing parenthesis after it.
    /// </summary>
    private bool ParseParenthesizedStatement(out WrapperStatement3 result)
    {
        result = new WrapperStatement3(LookAheadToken.TextRange);
        Advance();

        if (!ParseStatement(out var statement))
        {
            return false;
        }
        result.Body = statement;

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects the shape "keyword(expression AS type [USING string])". The expression goes to Head,
    /// the data type to Middle, and the optional string operand to Tail. AS is mandatory, and a
    /// USING without a string fails.
    /// </summary>
    private bool ParseCryptographicClause(out HeadMiddleTailNode result)
    {
        result = new HeadMiddleTailNode(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseOrExpression(out var colList))
        {
            return false;
        }
        result.Head = colList;

        if (!TryConsumeToken(TokenId.As))
        {
            return false;
        }

        if (!ParseDataType(out var aliasName))
        {
            return false;
        }
        result.Middle = aliasName;

        if (GetLookAheadTokenKind() == TokenId.Using)
        {
            Advance();
            if (!ParseStringOperand(out var definition))
            {
                return false;
            }
            result.Tail = definition;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    // ------------------------------------------------------------------
    // Partition
    // ------------------------------------------------------------------
    private bool ParsePartitionClause(out ExpressionList2 result)
    {
        // Reads PARTITION BY and appends every expression returned by the list parser to Items, in
        // source order.
        result = new ExpressionList2(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.By))
        {
            return false;
        }

        if (!ParseExpressionList(out List<SqlExpression> expressions))
        {
            return false;
        }
        result.Items.AddRange(expressions);

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips the leading token and requires JOIN right after it. The node from ParseQueryOptions is stored in
    /// Subquery.
    /// </summary>
    private bool ParseOwnerClause(out SubqueryStatement result)
    {
        result = new SubqueryStatement(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.Join))
        {
            return false;
        }

        if (!ParseQueryOptions(out var tableReference))
        {
            return false;
        }
        result.Subquery = tableReference;

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Wraps ParseOrExpression and leaves result null on failure. On success it overwrites the
    /// returned expression's own EndOffset with the current token's end, changing the node produced
    /// by the inner call rather than a copy.
    /// </summary>
    private bool ParseExpression(out SqlExpression result)
    {
        result = null;
        if (!ParseOrExpression(out var expr))
        {
            return false;
        }
        result = expr;

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes no leading keyword. It reads an expression into First, then a mandatory THEN
    /// keyword, then a second expression into Second.
    /// </summary>
    private bool ParseBetweenPredicate(out TwoOperandNode2 result)
    {
        result = new TwoOperandNode2(LookAheadToken.TextRange);

        if (!ParseOrExpression(out var whenExpr))
        {
            return false;
        }
        result.First = whenExpr;

        if (!TryConsumeToken(TokenId.Then))
        {
            return false;
        }

        if (!ParseOrExpression(out var thenExpr))
        {
            return false;
        }
        result.Second = thenExpr;

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts either an identifier, stored in InnerExpression, or the PRIMARY keyword, which is
    /// consumed and leaves InnerExpression unset. Callers tell the two forms apart by whether
    /// InnerExpression is null.
    /// </summary>
    private bool ParsePrimaryKeyReference(out ExpressionWrapper2 result)
    {
        result = new ExpressionWrapper2(LookAheadToken.TextRange);

        if (AheadIsIdentifier())
        {
            if (!ParseObjectNameToken(out var moveToName))
            {
                return false;
            }
            result.InnerExpression = moveToName;
        }
        else if (GetLookAheadTokenKind() == TokenId.Primary)
        {
            if (!TryConsumeToken(TokenId.Primary))
            {
                return false;
            }
        }
        else
        {
            return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Maps a single MUST_CHANGE or UNLOCK keyword to its PasswordOptionType. Any other token fails
    /// without consuming anything.
    /// </summary>
    private bool ParsePasswordOption(out PasswordOptionNode result)
    {
        result = new PasswordOptionNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Must_Change:
            {
                Advance();
                result.SetOptionType(PasswordOptionType.MustChange);
                break;
            }
            case TokenId.Unlock:
            {
                Advance();
                result.SetOptionType(PasswordOptionType.Unlock);
                break;
            }
            default:
            {
                return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips the leading token, reads the target through ParseAliasedTarget into Target, and then requires an
    /// alias name in Condition. AS is optional, but unlike the alias in ParseOpenRowset the name
    /// itself is mandatory.
    /// </summary>
    private bool ParseAliasedItem(out ThreePartNode2 result)
    {
        result = new ThreePartNode2(LookAheadToken.TextRange);
        Advance();

        if (!ParseAliasedTarget(out var what))
        {
            return false;
        }
        result.Target = what;

        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
        }

        if (!ParseObjectNameToken(out var alias))
        {
            return false;
        }
        result.Condition = alias;

        result.EndOffset = Token.EndOffset;
        return true;
    }

    // ------------------------------------------------------------------
    // Operating System
    // ------------------------------------------------------------------
    private bool ParsePlatformSpecifier(out PlatformTypeNode result)
    {
        // Maps the LINUX or WINDOWS keyword to PlatformType, consuming one token. Any other kind
        // fails with nothing consumed.
        Parser.Base.Token startToken = LookAheadToken;
        result = new PlatformTypeNode(startToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Linux:
            {
                Advance();
                result.SetPlatformType(PlatformType.Linux);
                break;
            }
            case TokenId.Windows:
            {
                Advance();
                result.SetPlatformType(PlatformType.Windows);
                break;
            }
            default:
            {
                return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips one leading token before the first expression. Callers must therefore call it while
    /// positioned on the keyword that introduces the list, not on the first expression. Expressions
    /// are kept in order in Statements.
    /// </summary>
    private bool ParseExpressionList(out StatementList result)
    {
        result = new StatementList(LookAheadToken.TextRange);
        Advance();

        if (!ParseOrExpression(out var n))
        {
            return false;
        }
        result.Statements.Add(n);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrExpression(out var n2))
            {
                return false;
            }
            result.Statements.Add(n2);
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    // ------------------------------------------------------------------
    // Procedure Option
    // ------------------------------------------------------------------
    private bool ParseProcedureOption(out ProcedureOptionNode result)
    {
        // Reads one procedure option. EXEC and EXECUTE are left for ParseExecuteAsClause to
        // consume and record the ExecuteAs type along with its node in Options. The other options
        // are single keywords that set only the type.
        Parser.Base.Token startToken = LookAheadToken;
        result = new ProcedureOptionNode(startToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            // No Advance happens here, because ParseExecuteAsClause starts on the EXEC or EXECUTE
            // token itself.
            case TokenId.Exec:
            case TokenId.Execute:
            {
                if (!ParseExecuteAsClause(out var executeAs))
                {
                    return false;
                }
                result.Options = executeAs;
                result.SetProcedureOption(ProcedureOptionType.ExecuteAs);
                break;
            }
            case TokenId.Encryption:
            {
                Advance();
                result.SetProcedureOption(ProcedureOptionType.Encryption);
                break;
            }
            case TokenId.Recompile:
            {
                Advance();
                result.SetProcedureOption(ProcedureOptionType.Recompile);
                break;
            }
            case TokenId.Schemabinding:
            {
                Advance();
                result.SetProcedureOption(ProcedureOptionType.SchemaBinding);
                break;
            }
            case TokenId.Native_Compilation:
            {
                Advance();
                result.SetProcedureOption(ProcedureOptionType.NativeCompilation);
                break;
            }
            default:
            {
                return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips the introducing keyword, then reads one or more comma-separated procedure options into
    /// Items. The same option may appear more than once, because no duplicate check is made.
    /// </summary>
    private bool ParseProcedureOptionList(out OptionListNode2 result)
    {
        result = new OptionListNode2(LookAheadToken.TextRange);
        Advance();

        if (!ParseProcedureOption(out var option))
        {
            return false;
        }
        result.Items.Add(option);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseProcedureOption(out var option2))
            {
                return false;
            }
            result.Items.Add(option2);
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    // ------------------------------------------------------------------
    // Procedure Parameter
    // ------------------------------------------------------------------
    private bool ParseParameterDeclaration(out OptionFlagsNode result)
    {
        // Parses a parameter declaration in fixed order: name, optional AS, data type, VARYING,
        // NULL or NOT NULL, "= default", OUT or OUTPUT, READONLY. A modifier written out of this
        // order is not read here and is left as the next lookahead for the caller.
        Parser.Base.Token startToken = LookAheadToken;
        result = new OptionFlagsNode(startToken.TextRange);

        if (!ParseStringIdentifier(out var name))
        {
            return false;
        }
        result.Target = name;

        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
        }

        if (!ParseDataType(out var dataType))
        {
            return false;
        }
        result.Source = dataType;

        if (GetLookAheadTokenKind() == TokenId.Varying)
        {
            Advance();
            // VARYING is recorded through SetIsOriginal.
            result.SetIsOriginal(true);
        }

        // NULL / NOT NULL
        if (GetLookAheadTokenKind() is TokenId.Null or TokenId.Not)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Not:
                {
                    Advance();
                    // NOT must be followed by NULL, so "NOT" followed by anything else fails after
                    // NOT has been consumed.
                    if (!TryConsumeToken(TokenId.Null))
                    {
                        return false;
                    }
                    result.SetIsNullable(true);
                    break;
                }
                case TokenId.Null:
                {
                    Advance();
                    result.SetIsNullable(false);
                    break;
                }
                default:
                {
                    return false;
                }
            }
        }

        // The default value after "=" is parsed through ParseOrExpression and stored in Value.
        if (GetLookAheadTokenKind() == TokenId.Equality)
        {
            Advance();
            if (!ParseOrExpression(out var defaultExpr))
            {
                return false;
            }
            result.Value = defaultExpr;
        }

        // OUT and OUTPUT take the same path and both set IsIgnored, so the node does not record
        // which spelling was used.
        if (GetLookAheadTokenKind() is TokenId.Out or TokenId.Output)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Out:
                {
                    Advance();
                    result.SetIsIgnored(true);
                    break;
                }
                case TokenId.Output:
                {
                    Advance();
                    result.SetIsIgnored(true);
                    break;
                }
                default:
                {
                    return false;
                }
            }
        }

        if (GetLookAheadTokenKind() == TokenId.Readonly)
        {
            Advance();
            // READONLY is recorded through SetIsClustered.
            result.SetIsClustered(true);
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "name AS SQL type" or "name AS XQUERY string type". The name goes to Target, the
    /// XQUERY string to Condition, and the data type to Value. SQL carries no operand, so Condition
    /// stays unset for it.
    /// </summary>
    private bool ParseXmlSchemaReference(out UpdateAssignment result)
    {
        Parser.Base.Token startToken = LookAheadToken;
        result = new UpdateAssignment(startToken.TextRange);

        if (!ParseObjectNameToken(out var option))
        {
            return false;
        }
        result.Target = option;

        if (!TryConsumeToken(TokenId.As))
        {
            return false;
        }

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Sql:
            {
                Advance();
                break;
            }
            case TokenId.Xquery:
            {
                Advance();
                if (!ParseStringOperand(out var token))
                {
                    return false;
                }
                result.Condition = token;
                break;
            }
            default:
            {
                return false;
            }
        }

        if (!ParseDataType(out var noOpValue))
        {
            return false;
        }
        result.Value = noOpValue;

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one query statistics option, an "=" sign, and an identifier token. Each option fills
    /// its own operand slot: execution count in FirstOperand, threshold in SecondOperand, compile
    /// CPU in ThirdOperand, execution CPU in FourthOperand. A single call therefore fills exactly
    /// one slot.
    /// </summary>
    private bool ParseQueryStatsFilter(out FourChildNode result)
    {
        result = new FourChildNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Stale_Capture_Policy_Threshold:
            {
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseIdentifierToken(out NumericLiteral threshold))
                {
                    return false;
                }
                result.SecondOperand = threshold;

                // The threshold also needs one trailing token whose RetentionUnitTokens entry is nonzero. That
                // token is consumed but not stored, and its absence fails the whole filter.
                if (RetentionUnitTokens[(int)LookAheadToken.Id] != 0)
                {
                    Advance();
                }
                else
                {
                    return false;
                }
                break;
            }
            case TokenId.Execution_Count:
            {
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseIdentifierToken(out NumericLiteral execCount))
                {
                    return false;
                }
                result.FirstOperand = execCount;
                break;
            }
            case TokenId.Total_Compile_Cpu_Time_Ms:
            {
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseIdentifierToken(out NumericLiteral compileCpu))
                {
                    return false;
                }
                result.ThirdOperand = compileCpu;
                break;
            }
            case TokenId.Total_Execution_Cpu_Time_Ms:
            {
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseIdentifierToken(out NumericLiteral execCpu))
                {
                    return false;
                }
                result.FourthOperand = execCpu;
                break;
            }
            default:
            {
                return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    // ------------------------------------------------------------------
    // Query Term
    // ------------------------------------------------------------------
    private bool ParseQueryExpression(out QueryExpression2 result)
    {
        // A query expression starts either with SELECT, handled by ParseQuerySpecification into
        // Query, or with an opening parenthesis that nests a recursive query expression into
        // Inner4. For example, "((SELECT 1))" recurses twice before reaching SELECT. Any other
        // first token fails.
        Parser.Base.Token startToken = LookAheadToken;
        result = new QueryExpression2(startToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Select:
            {
                if (!ParseQuerySpecification(out var query))
                {
                    return false;
                }
                result.Query = query;
                break;
            }
            case TokenId.OpenParen:
            {
                Advance();
                if (!ParseQueryExpression(out var sub))
                {
                    return false;
                }
                result.Inner4 = sub;

                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }

                // After a closing parenthesis, a dot introduces a further reference parsed by ParseQueryOptions
                // and stored in OrderBy.
                if (GetLookAheadTokenKind() == TokenId.Dot)
                {
                    Advance();
                    if (!ParseQueryOptions(out var tableRef))
                    {
                        return false;
                    }
                    result.OrderBy = tableRef;
                }
                break;
            }
            default:
            {
                return false;
            }
        }

        // Set operators keep being appended to Clauses while the SetOperatorTokens table flags the lookahead
        // token. The loop ends only on an unflagged token or a failure, so each successful
        // ParseSetOperator call must consume tokens.
        while (SetOperatorTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseSetOperator(out var join))
            {
                return false;
            }
            result.Clauses.Add(join);
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }
}
