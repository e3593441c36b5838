/*
 * Recursive-descent routines for parts of T-SQL statements. Each is a bool method with an out
 * node. It creates the node at the range of the upcoming token, consumes tokens through Advance
 * and TryConsumeToken, and fills the node's fields from nested calls such as ParseOrExpression. On
 * success it sets EndOffset to the end of the last consumed token. A false return means the input
 * did not match at this point, and the out node may then be only partly filled. The methods share
 * only the token cursor: a call starts at LookAheadToken and leaves the cursor after what it
 * accepted. Optional parts are tested with look-ahead checks before any token is consumed.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    /// <summary>
    /// Consumes the leading token, then reads an optional expression into Expression. The
    /// expression is skipped at end of input, before a reserved token, a semicolon or END, and when
    /// a label (a name followed by a colon) comes next. In those cases Expression stays unset and
    /// the node covers only the leading token.
    /// </summary>
    bool ParseReturnStatement(out SingleExpressionStatement output)
    {
        output = new SingleExpressionStatement(LookAheadToken.TextRange);
        // The leading token is consumed without checking its kind, so the caller must already have
        // matched it.
        Advance();
        if (!IsAtEnd && !IsReservedTokenAhead())
        {
            // A semicolon or END closes the statement, so neither is taken as the start of a
            // return value.
            if (GetLookAheadTokenKind() != TokenId.Semicolon && GetLookAheadTokenKind() != TokenId.End)
            {
                // A name followed by a colon begins a label for a following statement, so it is
                // left for the caller rather than read as the value.
                if (!AheadIsNameAndColon())
                {
                    if (!ParseOrExpression(out var execute_statement_args))
                    {
                        return false;
                    }
                    output.Expression = execute_statement_args;
                }
            }
        }
        // Token is the last consumed token, so with no expression the node ends at the leading
        // keyword itself.
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Accepts any single token as a complete statement. The node spans exactly that token, and the
    /// caller has to have checked its kind, because this method does not.
    /// </summary>
    bool ParseSimpleKeywordStatement(out EmptyStatementNode output)
    {
        output = new EmptyStatementNode(LookAheadToken.TextRange);
        Advance();
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads `name(expr, expr)`. The leading token is consumed unchecked, the first argument
    /// becomes LeftOperand and the second becomes RightOperand. Exactly two arguments are accepted:
    /// after the second one a close parenthesis is required, so `f(a, b, c)` fails at that check.
    /// </summary>
    bool ParseTwoArgumentFunction(out BinaryOperatorNode output)
    {
        output = new BinaryOperatorNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        if (!ParseOrExpression(out var for_text))
        {
            return false;
        }
        output.LeftOperand = for_text;
        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }
        if (!ParseOrExpression(out var for_element))
        {
            return false;
        }
        output.RightOperand = for_element;
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes the leading token. Only if QUERY or TABLE follows does it also take that keyword
    /// and an optional identifier or variable, which becomes Expression. With any other token next,
    /// the node ends after the leading token and has no Expression.
    /// </summary>
    bool ParseValueExpression(out PrintStatement output)
    {
        Token start = LookAheadToken;
        output = new PrintStatement(start.TextRange);
        Advance();
        if (GetLookAheadTokenKind() == TokenId.Query || GetLookAheadTokenKind() == TokenId.Table)
        {
            // KeywordTokenFlags is a lookup table indexed by token id, with a nonzero entry for
            // ids it admits. If the QUERY or TABLE token is not marked there, the whole parse
            // fails rather than ending early.
            if (KeywordTokenFlags[(int)LookAheadToken.Id] != 0)
            {
                Advance();
            }
            else
            {
                return false;
            }
            // IdentifierFollowTokens decides whether the next token may begin the name. A name
            // followed by a colon is treated as a label and left unread.
            if (IdentifierFollowTokens[(int)LookAheadToken.Id] != 0 && !AheadIsNameAndColon())
            {
                if (!ParseIdentifierOrVariable(out var insert_statement_table))
                {
                    return false;
                }
                output.Expression = insert_statement_table;
            }
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses CUBE(...) or ROLLUP(...) with one or more comma-separated expressions in Items. The
    /// flag tells the two apart: it is set to true for ROLLUP and left as constructed for CUBE. For
    /// example, `ROLLUP(a, b)` gives a flagged node with two Items.
    /// </summary>
    bool ParseGroupingSpecification(out FlaggedChildListNode output)
    {
        SqlExpression group_by_clause_expr;
        Token start = LookAheadToken;
        output = new FlaggedChildListNode(start.TextRange);
        // The keyword is examined before it is consumed, so any other token fails with nothing
        // consumed.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Cube:
                Advance();
                break;
            case TokenId.Rollup:
                Advance();
                output.SetFlag(true);
                break;
            default:
                return false;
        }
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        // At least one expression is required, so `CUBE()` fails here.
        if (!ParseOrExpression(out group_by_clause_expr))
        {
            return false;
        }
        output.Items.Add(group_by_clause_expr);
        // Each comma must be followed by another expression, so a trailing comma as in
        // `ROLLUP(a,)` fails.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrExpression(out group_by_clause_expr))
            {
                return false;
            }
            output.Items.Add(group_by_clause_expr);
        }
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes a leading token, then requires a parenthesized list of one or more column
    /// references in Items. For example, `kw (a, b.c)` gives two Items, while an empty `()` fails
    /// because the first reference is mandatory.
    /// </summary>
    bool ParseParenthesizedExpressionList(out ItemListNode11 output)
    {
        output = new ItemListNode11(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        if (!ParseExpressionList(out ColumnReference grouping_set))
        {
            return false;
        }
        output.Items.Add(grouping_set);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseExpressionList(out grouping_set))
            {
                return false;
            }
            output.Items.Add(grouping_set);
        }
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads ROWS or RANGE and records which one in the range type. The rest is handed to the
    /// ParseWindowFrame overload whose out parameter is a WindowFrameExtent, and that result is
    /// stored as BoundValue.
    /// </summary>
    bool ParseWindowFrame(out RowRangeClause output)
    {
        Token start = LookAheadToken;
        output = new RowRangeClause(start.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Range:
                Advance();
                output.SetRangeType(RowRangeClauseType.Range);
                break;
            case TokenId.Rows:
                Advance();
                output.SetRangeType(RowRangeClauseType.Rows);
                break;
            default:
                return false;
        }
        // An out argument must match the parameter type exactly, so C# binds this call to the
        // WindowFrameExtent overload; it is not a call back into this method.
        if (!ParseWindowFrame(out WindowFrameExtent offset_fetch_body_unbounded))
        {
            return false;
        }
        output.BoundValue = offset_fetch_body_unbounded;
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses a rowset function used as a table source, with an optional alias and an optional
    /// column-alias list. The function goes to KeyTarget, the alias to Header, and each column name
    /// to Items.
    /// </summary>
    bool ParseRowsetTableSource(out CompoundNode output)
    {
        output = new CompoundNode(LookAheadToken.TextRange);
        // No token is consumed first, because ParseRowsetFunctionLimited needs to see the function
        // keyword itself.
        if (!ParseRowsetFunctionLimited(out var openquery_body))
        {
            return false;
        }
        output.KeyTarget = openquery_body;
        // AheadIsAliasName decides whether an alias is present at all. Once it has said yes, the
        // alias must be an identifier or a temp variable, or the parse fails.
        if (AheadIsAliasName())
        {
            // AS is optional, so `OPENQUERY(...) q` and `OPENQUERY(...) AS q` build the same node.
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }
            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier(out var openquery_alias))
                {
                    return false;
                }
                output.Header = openquery_alias;
            }
            else if (GetLookAheadTokenKind() == TokenId.TempVar)
            {
                if (!ParseTempVariableName(out var openquery_alias))
                {
                    return false;
                }
                output.Header = openquery_alias;
            }
            else
            {
                return false;
            }
            // A column list is read only after an alias. For example, `... AS q (c1, c2)` adds c1
            // and c2 to Items, and the list needs at least one name.
            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();
                if (!ParseIdentifier(out var openquery_columns))
                {
                    return false;
                }
                output.Items.Add(openquery_columns);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseIdentifier(out openquery_columns))
                    {
                        return false;
                    }
                    output.Items.Add(openquery_columns);
                }
                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }
            }
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Dispatches on the upcoming keyword without consuming it, so each sub-parser starts at that
    /// keyword. Each function stores its result in a different field and records a type tag for
    /// OPENROWSET, OPENQUERY or OPENDATASOURCE. Any other token fails with nothing consumed.
    /// </summary>
    bool ParseRowsetFunctionLimited(out RowsetFunctionNode output)
    {
        output = new RowsetFunctionNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Openrowset:
                if (!ParseBulkInsertOptions(out var openquery_rowset))
                {
                    return false;
                }
                output.DataType = openquery_rowset;
                output.SetRowsetFunctionType(RowsetFunctionLimitedType.OpenRowset);
                break;
            case TokenId.Openquery:
                if (!ParseOpenRowsetColumn(out var openquery_openquery))
                {
                    return false;
                }
                output.Argument = openquery_openquery;
                output.SetRowsetFunctionType(RowsetFunctionLimitedType.OpenQuery);
                break;
            case TokenId.Opendatasource:
                if (!ParseOpenDataSource(out var openquery_data_source))
                {
                    return false;
                }
                output.Mode = openquery_data_source;
                output.SetRowsetFunctionType(RowsetFunctionLimitedType.OpenDataSource);
                break;
            default:
                return false;
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes one leading token, whose kind is not checked here. It then reads one or more
    /// comma-separated items through ParseDefaultableExpression into Entries and requires a closing
    /// parenthesis. For example, with an open parenthesis as the leading token, `(1, 2)` gives two
    /// Entries.
    /// </summary>
    bool ParseExpressionList(out OwnedEntriesNode output)
    {
        SqlExpression odb_order_expr;
        output = new OwnedEntriesNode(LookAheadToken.TextRange);
        Advance();
        if (!ParseDefaultableExpression(out odb_order_expr))
        {
            return false;
        }
        output.Entries.Add(odb_order_expr);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseDefaultableExpression(out odb_order_expr))
            {
                return false;
            }
            output.Entries.Add(odb_order_expr);
        }
        // The close parenthesis ends the list, so a missing one fails even when every item parsed.
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes a leading token, then a second token that must be marked in KeywordTokenFlags.
    /// After that it reads an optional target into Child: an identifier, or a local variable
    /// through ParseStringIdentifier. With neither present, the node ends after the keyword.
    /// </summary>
    bool ParseSetVariableOption(out SingleChildStatement5 output)
    {
        Token start = LookAheadToken;
        SimpleName for_as_variable;
        output = new SingleChildStatement5(start.TextRange);
        Advance();
        if (KeywordTokenFlags[(int)LookAheadToken.Id] != 0)
        {
            Advance();
        }
        else
        {
            return false;
        }
        // An identifier is tried before a local variable, so the target is read as a plain name
        // whenever AheadIsIdentifier accepts it.
        if (GetLookAheadTokenKind() == TokenId.LocalVar || AheadIsIdentifier())
        {
            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier(out for_as_variable))
                {
                    return false;
                }
                output.Child = for_as_variable;
            }
            else if (GetLookAheadTokenKind() == TokenId.LocalVar)
            {
                if (!ParseStringIdentifier(out for_as_variable))
                {
                    return false;
                }
                output.Child = for_as_variable;
            }
            else
            {
                return false;
            }
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads a name, a data type, an optional COLLATE name and an optional trailing expression. The
    /// name goes to FirstOperand, the type to Separator, the collation to SecondOperand and the
    /// expression to Trailer.
    /// </summary>
    bool ParseColumnDefinition(out ExpressionQuadNode output)
    {
        output = new ExpressionQuadNode(LookAheadToken.TextRange);
        if (!ParseIdentifier(out var collation_name))
        {
            return false;
        }
        output.FirstOperand = collation_name;
        if (!ParseDataType(out var collation_name_expr))
        {
            return false;
        }
        output.Separator = collation_name_expr;
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance();
            // The collation is parsed into the same local used for the column name; only
            // SecondOperand receives this second value.
            if (!ParseIdentifier(out collation_name))
            {
                return false;
            }
            output.SecondOperand = collation_name;
        }
        // The trailing expression is attempted only when the next token could start one, either by
        // the ExpressionStartTokens table or by one of the look-ahead predicates. Otherwise the
        // definition ends after the type or collation without error.
        if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            if (!ParseOrExpression(out SqlExpression output_expr_any))
            {
                return false;
            }
            output.Trailer = output_expr_any;
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Wraps ParseOrExpression and then stretches the returned expression's EndOffset to the last
    /// consumed token. No new node is created, so on failure the output stays null.
    /// </summary>
    bool ParseScalarExpression(out SqlExpression output)
    {
        output = null;
        if (!ParseOrExpression(out SqlExpression output_expr_any))
        {
            return false;
        }
        output = output_expr_any;
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses the searched form: one or more `WHEN cond THEN result` pairs, an optional ELSE, and a
    /// required END. Conditions go to Items and results to OtherItems in step, so Items[i] pairs
    /// with OtherItems[i]. For example, `CASE WHEN a THEN 1 WHEN b THEN 2 ELSE 3 END` gives Items
    /// [a, b], OtherItems [1, 2] and LeadItem 3.
    /// </summary>
    bool ParseCaseExpression(out ClauseListNode4 output)
    {
        output = new ClauseListNode4(LookAheadToken.TextRange);
        Advance();
        // WHEN must come straight after the leading token, so an operand before the first WHEN
        // makes this parse fail.
        if (!TryConsumeToken(TokenId.When))
        {
            return false;
        }
        if (!ParseOrExpression(out var enc_column_key))
        {
            return false;
        }
        output.Items.Add(enc_column_key);
        if (!TryConsumeToken(TokenId.Then))
        {
            return false;
        }
        if (!ParseOrExpression(out var enc_encrypted_col))
        {
            return false;
        }
        output.OtherItems.Add(enc_encrypted_col);
        // Each further WHEN must bring both a condition and a THEN result, which keeps the two
        // lists the same length on success.
        while (GetLookAheadTokenKind() == TokenId.When)
        {
            Advance();
            if (!ParseOrExpression(out enc_column_key))
            {
                return false;
            }
            output.Items.Add(enc_column_key);
            if (!TryConsumeToken(TokenId.Then))
            {
                return false;
            }
            if (!ParseOrExpression(out enc_encrypted_col))
            {
                return false;
            }
            output.OtherItems.Add(enc_encrypted_col);
        }
        if (GetLookAheadTokenKind() == TokenId.Else)
        {
            Advance();
            if (!ParseOrExpression(out SqlExpression output_expr))
            {
                return false;
            }
            output.LeadItem = output_expr;
        }
        // END is required, so the whole expression fails without it even when every branch parsed.
        if (!TryConsumeToken(TokenId.End))
        {
            return false;
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads one or more select elements separated by commas into Nodes. The list ends at the first
    /// token that is not a comma, and every comma must be followed by another element.
    /// </summary>
    bool ParseSelectElementList(out NodeListNode output)
    {
        output = new NodeListNode(LookAheadToken.TextRange);
        if (!ParseSelectElement(out var new_col_spec))
        {
            return false;
        }
        output.Nodes.Add(new_col_spec);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseSelectElement(out new_col_spec))
            {
                return false;
            }
            output.Nodes.Add(new_col_spec);
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
    bool ParseSelectElement(out AssignmentNode2 output)
    {
        TokenId id;
        bool column_alias_name;
        Token start = LookAheadToken;
        output = new AssignmentNode2(start.TextRange);
        // Named form: the target is an identifier (stored in Target) or a string literal (stored
        // in DataType), followed by `=`, the value, and an optional COLLATE name in Prefix.
        if (AheadIsNamedArgument())
        {
            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier(out var column_name))
                {
                    return false;
                }
                output.Target = column_name;
            }
            else if (GetLookAheadTokenKind() == TokenId.StringLiteral)
            {
                if (!ParseStringLiteralOperand(out var column_string))
                {
                    return false;
                }
                output.DataType = column_string;
            }
            else
            {
                return false;
            }
            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }
            if (!ParseOrExpression(out var column_named_value))
            {
                return false;
            }
            output.Value = column_named_value;
            if (GetLookAheadTokenKind() == TokenId.Collate)
            {
                Advance();
                if (!ParseIdentifier(out var column_source_name))
                {
                    return false;
                }
                output.Prefix = column_source_name;
            }
            output.SetColumnKind(ColumnExpressionType.Standard);
            output.EndOffset = Token.EndOffset;
            return true;
        }
        // Variable form, for example `@total += price`. The variable goes to Name, the operator
        // token selects the AssignmentOperatorType, and the right-hand expression goes to Value.
        if (AheadIsCompoundAssignment())
        {
            output.SetColumnKind(ColumnExpressionType.VarOperation);
            if (!ParseStringIdentifier(out var column_variable))
            {
                return false;
            }
            output.Name = column_variable;
            // Only these nine operator tokens are accepted. Any other token after the variable
            // fails the whole element.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Equality:
                    Advance();
                    output.SetOperatorKind(AssignmentOperatorType.Assignment);
                    break;
                case TokenId.AdditionAssignment:
                    Advance();
                    output.SetOperatorKind(AssignmentOperatorType.AdditionAssignment);
                    break;
                case TokenId.SubtractionAssignment:
                    Advance();
                    output.SetOperatorKind(AssignmentOperatorType.SubtractionAssignment);
                    break;
                case TokenId.MultiplicationAssignment:
                    Advance();
                    output.SetOperatorKind(AssignmentOperatorType.MultiplicationAssignment);
                    break;
                case TokenId.DivisionAssignment:
                    Advance();
                    output.SetOperatorKind(AssignmentOperatorType.DivisionAssignment);
                    break;
                case TokenId.ModuloAssignment:
                    Advance();
                    output.SetOperatorKind(AssignmentOperatorType.ModuloAssignment);
                    break;
                case TokenId.AndAssignment:
                    Advance();
                    output.SetOperatorKind(AssignmentOperatorType.AndAssignment);
                    break;
                case TokenId.XorAssignment:
                    Advance();
                    output.SetOperatorKind(AssignmentOperatorType.XorAssignment);
                    break;
                case TokenId.OrAssignment:
                    Advance();
                    output.SetOperatorKind(AssignmentOperatorType.OrAssignment);
                    break;
                default:
                    return false;
            }
            if (!ParseOrExpression(out var column_variable_source_expr))
            {
                return false;
            }
            output.Value = column_variable_source_expr;
            output.EndOffset = Token.EndOffset;
            return true;
        }
        if (!ParseOrExpression(out var column_source_value))
        {
            return false;
        }
        output.Value = column_source_value;
        // COLLATE is checked before OVER, so `x COLLATE c OVER (...)` is accepted but `x OVER
        // (...) COLLATE c` leaves the COLLATE unread.
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance();
            if (!ParseIdentifier(out var column_source_name))
            {
                return false;
            }
            output.Prefix = column_source_name;
        }
        // ParseOverClause starts at the OVER token itself, which is why the token is only peeked
        // here. The result is stored in Collation.
        if (GetLookAheadTokenKind() == TokenId.Over)
        {
            if (!ParseOverClause(out var column_over))
            {
                return false;
            }
            output.Collation = column_over;
        }
        // A string literal or AS after the expression means an alias must follow.
        id = GetLookAheadTokenKind();
        if (id == TokenId.StringLiteral || id == TokenId.As)
        {
            column_alias_name = true;
        }
        else
        {
            column_alias_name = false;
        }
        // A bare identifier also starts an alias unless a colon follows it. For example, in
        // `SELECT a b` the name b becomes Target, while in `a lbl:` the label is left for the
        // caller.
        if (column_alias_name || (AheadIsIdentifier() && !AheadTwoIs(TokenId.Colon)))
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }
            // After AS the alias must be an identifier (not followed by a colon) or a string
            // literal, so an AS with neither fails.
            if (AheadIsIdentifier() && !AheadTwoIs(TokenId.Colon))
            {
                if (!ParseIdentifier(out var column_alias_name_name))
                {
                    return false;
                }
                output.Target = column_alias_name_name;
            }
            else if (GetLookAheadTokenKind() == TokenId.StringLiteral)
            {
                if (!ParseStringLiteralOperand(out var column_alias_name_string))
                {
                    return false;
                }
                output.DataType = column_alias_name_string;
            }
            else
            {
                return false;
            }
        }
        output.SetColumnKind(ColumnExpressionType.Standard);
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Stores a query specification tail in SelectClause, followed by an optional OPTION clause in
    /// QueryOption. The option parser is called only when OPTION is next, so leaving it out is not
    /// an error.
    /// </summary>
    bool ParseQueryStatement(out SelectStatement output)
    {
        output = new SelectStatement(LookAheadToken.TextRange);
        if (!ParseQuerySpecificationTail(out var top_expr))
        {
            return false;
        }
        output.SelectClause = top_expr;
        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            if (!ParseOptionClause(out Parser.TSQL.Base.Ast.OptionClause top_with_ties))
            {
                return false;
            }
            output.QueryOption = top_with_ties;
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads one `key = value` sensitivity option. The key sets the option type and decides which
    /// field holds the value. LABEL, LABEL_ID, INFORMATION_TYPE and INFORMATION_TYPE_ID take an
    /// expression. RANK takes one of five keywords, stored as a rank type with no expression.
    /// </summary>
    bool ParseSensitivityOption(out SensitivityLabelNode output)
    {
        Token start = LookAheadToken;
        output = new SensitivityLabelNode(start.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Label:
                Advance();
                output.SetSensitivityOptionType(SensitivityOptionType.Label);
                // The option type is set before the `=` check, so a failed parse may still carry
                // the type.
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOrExpression(out var classification_option_label))
                {
                    return false;
                }
                output.Label = classification_option_label;
                break;
            case TokenId.Label_Id:
                Advance();
                output.SetSensitivityOptionType(SensitivityOptionType.LabelId);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOrExpression(out var classification_option_label_id))
                {
                    return false;
                }
                output.InformationTypeId = classification_option_label_id;
                break;
            case TokenId.Information_Type:
                Advance();
                output.SetSensitivityOptionType(SensitivityOptionType.InformationType);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOrExpression(out var classification_option_info_type))
                {
                    return false;
                }
                output.Rank = classification_option_info_type;
                break;
            case TokenId.Information_Type_Id:
                Advance();
                output.SetSensitivityOptionType(SensitivityOptionType.InformationTypeId);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOrExpression(out var classification_option_info_id))
                {
                    return false;
                }
                output.InformationType = classification_option_info_id;
                break;
            case TokenId.Rank:
                Advance();
                output.SetSensitivityOptionType(SensitivityOptionType.Rank);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                // The rank is matched as a keyword, not as an expression, so `RANK = 5` or any
                // other word fails.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.None:
                        Advance();
                        output.SetSensitivityRankType(SensitivityOptionRankType.None);
                        break;
                    case TokenId.Low:
                        Advance();
                        output.SetSensitivityRankType(SensitivityOptionRankType.Low);
                        break;
                    case TokenId.Medium:
                        Advance();
                        output.SetSensitivityRankType(SensitivityOptionRankType.Medium);
                        break;
                    case TokenId.High:
                        Advance();
                        output.SetSensitivityRankType(SensitivityOptionRankType.High);
                        break;
                    case TokenId.Critical:
                        Advance();
                        output.SetSensitivityRankType(SensitivityOptionRankType.Critical);
                        break;
                    default:
                        return false;
                }
                break;
            default:
                return false;
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads one sequence option per call. The keyword sets the item kind, and any value expression
    /// is stored in the field this code assigns for that kind. START requires WITH and INCREMENT
    /// requires BY. RESTART takes an optional `WITH expr`, CACHE takes an optional value, and CYCLE
    /// takes none.
    /// </summary>
    bool ParseSequenceOption(out SequenceOptions output)
    {
        output = new SequenceOptions(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Start:
                Advance();
                if (!TryConsumeToken(TokenId.With))
                {
                    return false;
                }
                output.SetItemKind(SequenceItemType.StartWith);
                if (!ParseOrExpression(out var seq_start))
                {
                    return false;
                }
                output.Increment = seq_start;
                break;
            case TokenId.Restart:
                Advance();
                output.SetItemKind(SequenceItemType.Restart);
                // A bare RESTART is complete; an expression is read only when WITH follows.
                if (GetLookAheadTokenKind() == TokenId.With)
                {
                    Advance();
                    if (!ParseOrExpression(out var seq_restart))
                    {
                        return false;
                    }
                    output.CacheSize = seq_restart;
                }
                break;
            case TokenId.Increment:
                Advance();
                if (!TryConsumeToken(TokenId.By))
                {
                    return false;
                }
                output.SetItemKind(SequenceItemType.Increment);
                if (!ParseOrExpression(out var seq_incr))
                {
                    return false;
                }
                output.StartValue = seq_incr;
                break;
            case TokenId.Minvalue:
                Advance();
                output.SetItemKind(SequenceItemType.MinValue);
                if (!ParseOrExpression(out var seq_min))
                {
                    return false;
                }
                output.MaxValue = seq_min;
                break;
            case TokenId.Maxvalue:
                Advance();
                output.SetItemKind(SequenceItemType.MaxValue);
                if (!ParseOrExpression(out var seq_max))
                {
                    return false;
                }
                output.MinValue = seq_max;
                break;
            case TokenId.Cycle:
                Advance();
                output.SetItemKind(SequenceItemType.Cycle);
                break;
            case TokenId.Cache:
                Advance();
                output.SetItemKind(SequenceItemType.Cache);
                // CACHE alone is valid. A size is read only when the next token could begin an
                // expression, using the same test as ParseColumnDefinition.
                if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
                {
                    if (!ParseOrExpression(out var seq_cache))
                    {
                        return false;
                    }
                    output.CycleOption = seq_cache;
                }
                break;
            // NO combines with the keyword after it into a single kind. For example, `NO CYCLE`
            // becomes NoCycle, while `NO INCREMENT` or a bare NO fails.
            case TokenId.No:
                {
                    Advance();
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Minvalue:
                            Advance();
                            output.SetItemKind(SequenceItemType.NoMinValue);
                            break;
                        case TokenId.Cache:
                            Advance();
                            output.SetItemKind(SequenceItemType.NoCache);
                            break;
                        case TokenId.Maxvalue:
                            Advance();
                            output.SetItemKind(SequenceItemType.NoMaxValue);
                            break;
                        case TokenId.Cycle:
                            Advance();
                            output.SetItemKind(SequenceItemType.NoCycle);
                            break;
                        default:
                            return false;
                    }
                    break;
                }
            default:
                return false;
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Accepts CERTIFICATE followed by a name, stored in Operand. It also accepts WINDOWS,
    /// optionally followed by one token marked in WindowsPrincipalTokens; that token is consumed
    /// but not stored. Any other starting token fails.
    /// </summary>
    bool ParseExecuteAsClause(out OperandNode output)
    {
        Token start = LookAheadToken;
        output = new OperandNode(start.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Certificate:
                Advance();
                if (!ParseIdentifier(out var principal))
                {
                    return false;
                }
                output.Operand = principal;
                break;
            case TokenId.Windows:
                Advance();
                // When the next token is not marked, WINDOWS alone still succeeds and the node
                // ends at that keyword.
                if (WindowsPrincipalTokens[(int)LookAheadToken.Id] != 0)
                {
                    Advance();
                }
                break;
            default:
                return false;
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
    bool ParseVariableAssignment(out AssignmentNode5 output)
    {
        AssignmentOperatorType assignment_operator_type;
        output = new AssignmentNode5(LookAheadToken.TextRange);
        if (!ParseMultiPartIdentifier(out var set_variable))
        {
            return false;
        }
        output.Target = set_variable;
        // The operator must come directly after the target. Any other token, such as a plain `+`,
        // fails before the right-hand side is read.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Equality:
                Advance();
                assignment_operator_type = AssignmentOperatorType.Assignment;
                break;
            case TokenId.AdditionAssignment:
                Advance();
                assignment_operator_type = AssignmentOperatorType.AdditionAssignment;
                break;
            case TokenId.SubtractionAssignment:
                Advance();
                assignment_operator_type = AssignmentOperatorType.SubtractionAssignment;
                break;
            case TokenId.MultiplicationAssignment:
                Advance();
                assignment_operator_type = AssignmentOperatorType.MultiplicationAssignment;
                break;
            case TokenId.DivisionAssignment:
                Advance();
                assignment_operator_type = AssignmentOperatorType.DivisionAssignment;
                break;
            case TokenId.ModuloAssignment:
                Advance();
                assignment_operator_type = AssignmentOperatorType.ModuloAssignment;
                break;
            case TokenId.AndAssignment:
                Advance();
                assignment_operator_type = AssignmentOperatorType.AndAssignment;
                break;
            case TokenId.XorAssignment:
                Advance();
                assignment_operator_type = AssignmentOperatorType.XorAssignment;
                break;
            case TokenId.OrAssignment:
                Advance();
                assignment_operator_type = AssignmentOperatorType.OrAssignment;
                break;
            default:
                return false;
        }
        output.SetOperatorType(assignment_operator_type);
        if (!ParseOrExpression(out var set_variable_value))
        {
            return false;
        }
        output.Value = set_variable_value;
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses `name = value` with a multi-part name on the left and a value from
    /// ParseDefaultableExpression on the right. Unlike ParseVariableAssignment, only a plain `=` is
    /// accepted here.
    /// </summary>
    bool ParseColumnAssignment(out PairedChildNode2 output)
    {
        output = new PairedChildNode2(LookAheadToken.TextRange);
        if (!ParseMultiPartIdentifier(out var set_option))
        {
            return false;
        }
        output.Left = set_option;
        if (!TryConsumeToken(TokenId.Equality))
        {
            return false;
        }
        if (!ParseDefaultableExpression(out var set_option_value))
        {
            return false;
        }
        output.Right = set_option_value;
        output.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads one index option. The five ON/OFF options each take `= ON|OFF` through
    /// ParseOnOffOption, and each stores the result in its own field. COMPRESSION_DELAY takes `= n`
    /// followed by an optional MINUTES keyword.
    /// </summary>
    bool ParseIndexOption(out SetIndexOptionsNode output)
    {
        output = new SetIndexOptionsNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Allow_Row_Locks:
                Advance();
                // The option type is recorded before the `=` check, so it is set even when the
                // rest of the option fails.
                output.SetOptionType(SetIndexOptionType.AllowRowLocks);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOnOffOption(out var set_index_optionON))
                {
                    return false;
                }
                output.SecondOption = set_index_optionON;
                break;
            case TokenId.Allow_Page_Locks:
                Advance();
                output.SetOptionType(SetIndexOptionType.AllowPageLocks);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOnOffOption(out var set_index_optionON2))
                {
                    return false;
                }
                output.FirstOption = set_index_optionON2;
                break;
            case TokenId.Optimize_For_Sequential_Key:
                Advance();
                output.SetOptionType(SetIndexOptionType.OptimizeForSequentialKey);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOnOffOption(out var set_index_optionON3))
                {
                    return false;
                }
                output.FourthOption = set_index_optionON3;
                break;
            case TokenId.Ignore_Dup_Key:
                Advance();
                output.SetOptionType(SetIndexOptionType.IgnoreDupKey);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOnOffOption(out var set_index_optionON4))
                {
                    return false;
                }
                output.ThirdOption = set_index_optionON4;
                break;
            case TokenId.Statistics_Norecompute:
                Advance();
                output.SetOptionType(SetIndexOptionType.StatisticsNoRecompute);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOnOffOption(out var set_index_optionON5))
                {
                    return false;
                }
                output.FifthOption = set_index_optionON5;
                break;
            case TokenId.Compression_Delay:
                Advance();
                output.SetOptionType(SetIndexOptionType.CompressionDelay);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                // The delay value is parsed with ParseNameLiteral and stored in IndexTarget.
                if (!ParseNameLiteral(out var set_index_optionINT))
                {
                    return false;
                }
                output.IndexTarget = set_index_optionINT;
                // MINUTES is consumed when present but not recorded, so `= 5` and `= 5 MINUTES`
                // give the same node except for its EndOffset.
                if (GetLookAheadTokenKind() == TokenId.Minutes)
                {
                    Advance();
                }
                break;
            default:
                return false;
        }
        output.EndOffset = Token.EndOffset;
        return true;
    }
}
