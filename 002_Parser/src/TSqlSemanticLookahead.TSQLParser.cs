/*
 * Turns T-SQL token sequences into syntax-tree nodes through recursive-descent methods that all
 * follow one contract. Each method creates its node at the current lookahead token's range,
 * consumes tokens through Advance and TryConsumeToken, and fills node properties. On success it
 * sets EndOffset to the end of the last consumed token. A false return means the input did not
 * match, and the out node is left partly filled with whatever was parsed so far. Larger constructs
 * call smaller ones: OVER calls the partition, ORDER BY and frame parsers, and query expressions
 * recurse through parentheses and loop over set operators.
 */
using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    /// <summary>
    /// Reads one bulk option of the form keyword = value, or ORDER (keys) with an optional UNIQUE.
    /// Each case first advances past the keyword and records the option kind, so SetBulkOption has
    /// already run even when the following '=' or value is missing and the method returns false.
    /// String-valued options go through ParseStringLiteral and numeric ones through
    /// ParseBooleanExpression, so a value such as MAXERRORS = 10 accepts any expression, not only a
    /// literal. Any other lookahead fails without consuming a token.
    /// </summary>
    private bool ParseOpenRowsetBulkOption(out OpenRowsetBulkNode node)
    {
        node = new OpenRowsetBulkNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Datasource:
                Advance();
                node.SetBulkOption(OpenRowsetBulkOptionType.Datasource);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringLiteral(out QuotedStringLiteral dataSource)) return false;
                node.Provider = dataSource;
                break;
            case TokenId.Errorfile:
                Advance();
                node.SetBulkOption(OpenRowsetBulkOptionType.Errorfile);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringLiteral(out QuotedStringLiteral errorFile)) return false;
                node.Format = errorFile;
                break;
            case TokenId.Errorfile_Data_Source:
                Advance();
                node.SetBulkOption(OpenRowsetBulkOptionType.ErrorfileDataSource);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringLiteral(out QuotedStringLiteral errorFileDataSource)) return false;
                node.Query = errorFileDataSource;
                break;
            case TokenId.Maxerrors:
                Advance();
                node.SetBulkOption(OpenRowsetBulkOptionType.Maxerrors);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseBooleanExpression(out SqlExpression maxErrors)) return false;
                node.FieldTerminator = maxErrors;
                break;
            case TokenId.Firstrow:
                Advance();
                node.SetBulkOption(OpenRowsetBulkOptionType.Firstrow);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseBooleanExpression(out SqlExpression firstRow)) return false;
                node.Delimiter = firstRow;
                break;
            case TokenId.Lastrow:
                Advance();
                node.SetBulkOption(OpenRowsetBulkOptionType.Lastrow);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseBooleanExpression(out SqlExpression lastRow)) return false;
                node.RowTerminator = lastRow;
                break;
            case TokenId.Rows_Per_Batch:
                Advance();
                node.SetBulkOption(OpenRowsetBulkOptionType.RowsPerBatch);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseBooleanExpression(out SqlExpression rowsPerBatch)) return false;
                node.EscapeCharacter = rowsPerBatch;
                break;
            // ORDER needs at least one sort key inside the parentheses; each further key must
            // follow a comma, and the keys are kept in Columns in source order.
            case TokenId.Order:
                Advance();
                node.SetBulkOption(OpenRowsetBulkOptionType.Order);
                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                if (!ParseSortKey(out ConstraintEntry firstKey)) return false;
                node.Columns.Add(firstKey);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseSortKey(out ConstraintEntry nextKey)) return false;
                    node.Columns.Add(nextKey);
                }
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                // A UNIQUE after the closing parenthesis is optional; when present it is consumed
                // and recorded through SetHasHeader.
                if (GetLookAheadTokenKind() == TokenId.Unique)
                {
                    Advance();
                    node.SetHasHeader(true);
                }
                break;
            case TokenId.Codepage:
                Advance();
                node.SetBulkOption(OpenRowsetBulkOptionType.Codepage);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringLiteral(out QuotedStringLiteral codepage)) return false;
                node.DataSource = codepage;
                break;
            case TokenId.Format:
                Advance();
                node.SetBulkOption(OpenRowsetBulkOptionType.Format);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringLiteral(out QuotedStringLiteral format)) return false;
                node.FirstRow = format;
                break;
            case TokenId.Fieldquote:
                Advance();
                node.SetBulkOption(OpenRowsetBulkOptionType.FieldQuote);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringLiteral(out QuotedStringLiteral fieldQuote)) return false;
                node.LastRow = fieldQuote;
                break;
            case TokenId.Formatfile:
                Advance();
                node.SetBulkOption(OpenRowsetBulkOptionType.FormatFile);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringLiteral(out QuotedStringLiteral formatFile)) return false;
                node.Codepage = formatFile;
                break;
            case TokenId.Formatfile_Data_Source:
                Advance();
                node.SetBulkOption(OpenRowsetBulkOptionType.FormatFileDataSource);
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseStringLiteral(out QuotedStringLiteral formatFileDataSource)) return false;
                node.Provider = formatFileDataSource;
                break;
            default:
                return false;
        }
        // Token is the last consumed token here, so the node spans from the option keyword to the
        // end of its value, or to UNIQUE when that was read.
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a row source: a keyword consumed without checking, two or three comma-separated
    /// expressions in parentheses, an optional WITH part and an optional alias. Because Advance
    /// skips whatever token is in the lookahead, the caller must only call this with that keyword
    /// there.
    /// </summary>
    private bool ParseOpenXmlTable(out MultiPartNode node)
    {
        node = new MultiPartNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseBooleanExpression(out SqlExpression first)) return false;
        node.FirstPart = first;
        if (!TryConsumeToken(TokenId.Comma)) return false;
        if (!ParseBooleanExpression(out SqlExpression second)) return false;
        node.SecondPart = second;
        // The third argument is optional; without a comma the parser goes straight to the closing
        // parenthesis and leaves ThirdPart unset.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseBooleanExpression(out SqlExpression third)) return false;
            node.ThirdPart = third;
        }
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            // After WITH, a token that can start a name selects the table-name form and an opening
            // parenthesis selects an inline column list; anything else fails, so a bare WITH is
            // rejected.
            if (NameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
            {
                if (!ParseMultipartName(out FullyQualifiedNameNode tableName)) return false;
                node.Tail = tableName;
            }
            else if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();
                if (!ParseColumnDefinition(out ExpressionQuadNode column)) return false;
                node.Clauses.Add(column);
                // Column definitions are collected in source order; a trailing comma before the
                // closing parenthesis fails because ParseColumnDefinition is then called on the
                // parenthesis.
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseColumnDefinition(out ExpressionQuadNode nextColumn)) return false;
                    node.Clauses.Add(nextColumn);
                }
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
            }
            else
            {
                return false;
            }
        }
        // The alias is optional, but once AheadIsAliasName accepts the lookahead, an AS must be
        // followed by an identifier or a temporary variable, otherwise the whole parse fails.
        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == TokenId.As) Advance();
            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier2(out SimpleName alias)) return false;
                node.Options = alias;
            }
            else if (GetLookAheadTokenKind() == TokenId.TempVar)
            {
                if (!ParseTempVariable(out SimpleName tempAlias)) return false;
                node.Options = tempAlias;
            }
            else
            {
                return false;
            }
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a name as raw token text, then either '=' with an expression as the assigned value, or
    /// a single token of kind Unknown, which is consumed and leaves Right unset. Any other
    /// following token fails, so a bare name alone is rejected.
    /// </summary>
    private bool ParseVariableAssignment(out AssignmentNode6 node)
    {
        Token firstToken = LookAheadToken;
        node = new AssignmentNode6(firstToken.TextRange);
        if (!ParseRawTokenText(out SimpleName name)) return false;
        node.Left = name;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Equality:
                Advance();
                if (!ParseBooleanExpression(out SqlExpression value)) return false;
                node.Right = value;
                break;
            case TokenId.Unknown:
                Advance();
                break;
            default:
                return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a parenthesized, comma-separated list of query options after a leading keyword that
    /// is consumed without checking. At least one option is required, so empty parentheses fail at
    /// ParseQueryOption.
    /// </summary>
    private bool ParseOptionClause(out OptionClause node)
    {
        node = new OptionClause(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseQueryOption(out QueryOptionNode option)) return false;
        node.Options.Add(option);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseQueryOption(out QueryOptionNode nextOption)) return false;
            node.Options.Add(nextOption);
        }
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses ORDER BY followed by one or more comma-separated items and an optional OFFSET part.
    /// The ORDER token is consumed without checking, and BY is required after it.
    /// </summary>
    private bool ParseOrderByClause(out SetClauseNode2 node)
    {
        node = new SetClauseNode2(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.By)) return false;
        if (!ParseOrderByItem(out OptionalClause2 item)) return false;
        node.Assignments.Add(item);
        // Items are appended in source order; the loop stops at the first token that is not a
        // comma, and that token is then checked for OFFSET.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseOrderByItem(out OptionalClause2 nextItem)) return false;
            node.Assignments.Add(nextItem);
        }
        // Only the lookahead decides whether OFFSET/FETCH is present; the OFFSET token itself is
        // left for ParseOffsetFetchClause to consume, and its result is kept in From.
        if (GetLookAheadTokenKind() == TokenId.Offset)
        {
            if (!ParseOffsetFetchClause(out OperandPairNode22 offsetFetch)) return false;
            node.From = offsetFetch;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one sort expression with an optional direction or a USING operator name, which is
    /// stored in Name.
    /// </summary>
    private bool ParseOrderByItem(out OptionalClause2 node)
    {
        Token firstToken = LookAheadToken;
        node = new OptionalClause2(firstToken.TextRange);
        if (!ParseBooleanExpression(out SqlExpression expression)) return false;
        node.Clause = expression;
        // The table check gates the switch. A token not marked in OrderDirectionTokens ends the
        // item with no direction, while a marked token that none of the cases handle fails the
        // item.
        if (OrderDirectionTokens[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
                // ASC is consumed but sets nothing, so it produces the same node as no direction;
                // only DESC sets Enabled. For example, 'x DESC' yields Clause = x with Enabled
                // true, while 'x ASC' and 'x' both leave Enabled at its default.
                case TokenId.Asc:
                    Advance();
                    break;
                case TokenId.Desc:
                    Advance();
                    node.SetEnabled(true);
                    break;
                case TokenId.Using:
                    Advance();
                    if (!ParseIdentifier2(out SimpleName name)) return false;
                    node.Name = name;
                    break;
                default:
                    return false;
            }
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a possibly qualified column name with an optional ASC or DESC. Only DESC calls
    /// SetFlagged(true), so ASC and no direction give the same node. Unlike ParseOrderByItem, the
    /// key must be a name, not an arbitrary expression.
    /// </summary>
    private bool ParseSortKey(out ConstraintEntry node)
    {
        Token firstToken = LookAheadToken;
        node = new ConstraintEntry(firstToken.TextRange);
        if (!ParseMultipartName(out FullyQualifiedNameNode name)) return false;
        node.Constraint = name;
        if (GetLookAheadTokenKind() == TokenId.Asc || GetLookAheadTokenKind() == TokenId.Desc)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Asc:
                    Advance();
                    break;
                case TokenId.Desc:
                    Advance();
                    node.SetFlagged(true);
                    break;
                default:
                    return false;
            }
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a leading keyword consumed without checking, one or more comma-separated select
    /// columns into FirstItems, and an optional INTO target. The target is either a local variable,
    /// kept in Lead, or a table name, kept in Tail. Either form may be followed by a parenthesized
    /// list of target columns.
    /// </summary>
    private bool ParseIntoTargetList(out MultiListNode node)
    {
        node = new MultiListNode(LookAheadToken.TextRange);
        Advance();
        if (!ParseSelectColumnExpression(out AssignmentNode2 column)) return false;
        node.FirstItems.Add(column);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseSelectColumnExpression(out AssignmentNode2 nextColumn)) return false;
            node.FirstItems.Add(nextColumn);
        }
        if (GetLookAheadTokenKind() == TokenId.Into)
        {
            Advance();
            // The LocalVar test comes before the name test, so a local variable is never parsed as
            // a multipart table name.
            if (GetLookAheadTokenKind() == TokenId.LocalVar)
            {
                if (!ParseRawTokenText(out SimpleName variable)) return false;
                node.Lead = variable;
            }
            else if (NameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
            {
                if (!ParseMultipartName(out FullyQualifiedNameNode table)) return false;
                node.Tail = table;
            }
            else
            {
                return false;
            }
            // The target column list is optional, but once it is opened it needs at least one
            // entry and a closing parenthesis.
            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                Advance();
                if (!ParseVariableReference(out SimpleName targetColumn)) return false;
                node.SecondItems.Add(targetColumn);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseVariableReference(out SimpleName nextTargetColumn)) return false;
                    node.SecondItems.Add(nextTargetColumn);
                }
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
            }
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses OVER followed by either a window name or a parenthesized window specification. Inside
    /// the parentheses the partition, ORDER BY and frame parts are each optional, but each is
    /// checked only once and only in that order. A part written before an earlier one, as in ORDER
    /// BY x PARTITION BY y, is left in the lookahead and fails at the closing-parenthesis check.
    /// Empty parentheses are accepted and leave all three parts unset.
    /// </summary>
    private bool ParseOverClause(out FourPartNode node)
    {
        node = new FourPartNode(LookAheadToken.TextRange);
        Advance();
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier2(out SimpleName windowName)) return false;
            node.Target = windowName;
        }
        else if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            if (GetLookAheadTokenKind() == TokenId.Partition)
            {
                if (!ParsePartitionClause(out ExpressionList2 partition)) return false;
                node.Source = partition;
            }
            if (GetLookAheadTokenKind() == TokenId.Order)
            {
                if (!ParseOrderByClause(out SetClauseNode2 orderBy)) return false;
                node.Condition = orderBy;
            }
            if (GetLookAheadTokenKind() == TokenId.Range || GetLookAheadTokenKind() == TokenId.Rows)
            {
                if (!ParseWindowFrameClause(out RowRangeClause frame)) return false;
                node.Alias = frame;
            }
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        else
        {
            return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading token without checking, reads one expression, then requires a closing
    /// parenthesis, so the caller must call this with the construct's opening token in the
    /// lookahead. A COLLATE with a collation identifier may follow the parenthesis; without it
    /// Inner stays unset.
    /// </summary>
    private bool ParseCollateExpression(out DelegatingExpression node)
    {
        node = new DelegatingExpression(LookAheadToken.TextRange);
        Advance();
        if (!ParseBooleanExpression(out SqlExpression expression)) return false;
        node.Inner6 = expression;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance();
            if (!ParseIdentifier2(out SimpleName collation)) return false;
            node.Inner = collation;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading token without checking, parses one full statement through
    /// ParseStatement, and requires a closing parenthesis after it.
    /// </summary>
    private bool ParseParenthesizedStatement(out WrapperStatement3 node)
    {
        node = new WrapperStatement3(LookAheadToken.TextRange);
        Advance();
        if (!ParseStmt(out Statement statement)) return false;
        node.Body = statement;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a keyword consumed without checking, followed by '(' expression AS data type, an
    /// optional USING string literal, and ')'. The data type is mandatory, so when TryParseDataType
    /// fails the whole call fails.
    /// </summary>
    private bool ParseParseFunction(out HeadMiddleTailNode node)
    {
        node = new HeadMiddleTailNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseBooleanExpression(out SqlExpression expression)) return false;
        node.Head = expression;
        if (!TryConsumeToken(TokenId.As)) return false;
        if (!TryParseDataType(out DataTypeSpec dataType)) return false;
        node.Middle = dataType;
        // The USING part is recognised only directly after the data type; its string goes to Tail.
        if (GetLookAheadTokenKind() == TokenId.Using)
        {
            Advance();
            if (!ParseStringLiteral(out QuotedStringLiteral culture)) return false;
            node.Tail = culture;
        }
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses PARTITION BY and an expression list; the PARTITION token is consumed without checking
    /// and BY is required. The expressions are copied into Items in the order
    /// ParseBooleanExpressionList returns them.
    /// </summary>
    private bool ParsePartitionClause(out ExpressionList2 node)
    {
        node = new ExpressionList2(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.By)) return false;
        if (!ParseBooleanExpressionList(out List<SqlExpression> expressions)) return false;
        node.Items.AddRange(expressions);
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading token without checking and requires a dot before parsing query options
    /// into Subquery; a missing dot fails before any options are read.
    /// </summary>
    private bool ParsePartitionFunctionCall(out SubqueryStatement node)
    {
        node = new SubqueryStatement(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Dot)) return false;
        if (!ParseQueryOptions(out QueryOptionsNode options)) return false;
        node.Subquery = options;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a numeric value, optionally followed by TO and a second value.
    /// </summary>
    private bool ParseRangeSpec(out PairNode5 node)
    {
        node = new PairNode5(LookAheadToken.TextRange);
        if (!ParseTokenValue(out NumericLiteral from)) return false;
        node.Left = from;
        // The sequence check only peeks, so a missing TO leaves the input untouched and Right
        // unset, and the following TryConsumeToken always finds TO. For example, '1 TO 5' fills
        // both sides and '3' fills only Left.
        if (AheadIsTokenSequence(TokenId.To))
        {
            if (!TryConsumeToken(TokenId.To)) return false;
            if (!ParseTokenValue(out NumericLiteral to)) return false;
            node.Right = to;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Both bounds and the TO between them are required here, and each bound may be any expression,
    /// not only a numeric literal as in ParseRangeSpec.
    /// </summary>
    private bool ParseBetweenRange(out TwoOperandNode2 node)
    {
        node = new TwoOperandNode2(LookAheadToken.TextRange);
        if (!ParseBooleanExpression(out SqlExpression lower)) return false;
        node.First = lower;
        if (!TryConsumeToken(TokenId.To)) return false;
        if (!ParseBooleanExpression(out SqlExpression upper)) return false;
        node.Second = upper;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Accepts either an identifier, kept as InnerExpression, or the PRIMARY keyword, which is
    /// consumed but stored nowhere, so a PRIMARY target shows only as an unset InnerExpression. The
    /// identifier test runs first.
    /// </summary>
    private bool ParseConstraintTarget(out ExpressionWrapper2 node)
    {
        node = new ExpressionWrapper2(LookAheadToken.TextRange);
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier2(out SimpleName name)) return false;
            node.InnerExpression = name;
        }
        else if (GetLookAheadTokenKind() == TokenId.Primary)
        {
            if (!TryConsumeToken(TokenId.Primary)) return false;
        }
        else
        {
            return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Maps one password option keyword to its option type; any other token fails without consuming
    /// input.
    /// </summary>
    private bool ParsePasswordOption(out PasswordOptionNode node)
    {
        node = new PasswordOptionNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Must_Change:
                Advance();
                node.SetOptionType(PasswordOptionType.MustChange);
                break;
            case TokenId.Unlock:
                Advance();
                node.SetOptionType(PasswordOptionType.Unlock);
                break;
            default:
                return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading token without checking, parses a WITH-clause node into Target, then
    /// requires an alias identifier, with AS optional between them.
    /// </summary>
    private bool ParseAliasedReference(out ThreePartNode2 node)
    {
        node = new ThreePartNode2(LookAheadToken.TextRange);
        Advance();
        if (!ParseWithClause(out WithClauseNode withClause)) return false;
        node.Target = withClause;
        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
        }
        if (!ParseIdentifier2(out SimpleName alias)) return false;
        node.Condition = alias;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Maps the Linux or Windows keyword to a platform type; any other token fails without
    /// consuming input.
    /// </summary>
    private bool ParsePlatformOption(out PlatformTypeNode node)
    {
        Token firstToken = LookAheadToken;
        node = new PlatformTypeNode(firstToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Linux:
                Advance();
                node.SetPlatformType(PlatformType.Linux);
                break;
            case TokenId.Windows:
                Advance();
                node.SetPlatformType(PlatformType.Windows);
                break;
            default:
                return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading token without checking, then reads one or more comma-separated
    /// expressions into Statements in source order; the first expression is mandatory.
    /// </summary>
    private bool ParsePrintStatement(out StatementList node)
    {
        node = new StatementList(LookAheadToken.TextRange);
        Advance();
        if (!ParseBooleanExpression(out SqlExpression first)) return false;
        node.Statements.Add(first);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseBooleanExpression(out SqlExpression next)) return false;
            node.Statements.Add(next);
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one procedure option. EXEC or EXECUTE starts an EXECUTE AS clause, kept in Options,
    /// and the other accepted keywords are single tokens recorded only by option type.
    /// </summary>
    private bool ParseProcedureOption(out ProcedureOptionNode node)
    {
        Token firstToken = LookAheadToken;
        node = new ProcedureOptionNode(firstToken.TextRange);
        // The EXEC or EXECUTE keyword is not consumed here, so ParseExecuteAsClause starts on it.
        if (GetLookAheadTokenKind() == TokenId.Exec || GetLookAheadTokenKind() == TokenId.Execute)
        {
            if (!ParseExecuteAsClause(out ExecuteAsClause executeAs)) return false;
            node.Options = executeAs;
            node.SetProcedureOption(ProcedureOptionType.ExecuteAs);
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Encryption:
                    Advance();
                    node.SetProcedureOption(ProcedureOptionType.Encryption);
                    break;
                case TokenId.Recompile:
                    Advance();
                    node.SetProcedureOption(ProcedureOptionType.Recompile);
                    break;
                case TokenId.Schemabinding:
                    Advance();
                    node.SetProcedureOption(ProcedureOptionType.SchemaBinding);
                    break;
                case TokenId.Native_Compilation:
                    Advance();
                    node.SetProcedureOption(ProcedureOptionType.NativeCompilation);
                    break;
                default:
                    return false;
            }
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading token without checking and reads one or more comma-separated procedure
    /// options; a trailing comma fails because ParseProcedureOption rejects the token after it.
    /// </summary>
    private bool ParseProcedureOptionList(out OptionListNode2 node)
    {
        node = new OptionListNode2(LookAheadToken.TextRange);
        Advance();
        if (!ParseProcedureOption(out ProcedureOptionNode option)) return false;
        node.Items.Add(option);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseProcedureOption(out ProcedureOptionNode nextOption)) return false;
            node.Items.Add(nextOption);
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a parameter declaration: a raw-text name, optional AS, a required data type, then
    /// optional VARYING, nullability, '=' default, OUT or OUTPUT, and READONLY. The optional parts
    /// are tested once each in that fixed order, so READONLY written before OUTPUT leaves OUTPUT
    /// unconsumed for the caller.
    /// </summary>
    private bool ParseProcedureParameter(out OptionFlagsNode node)
    {
        Token firstToken = LookAheadToken;
        node = new OptionFlagsNode(firstToken.TextRange);
        if (!ParseRawTokenText(out SimpleName name)) return false;
        node.Target = name;
        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
        }
        if (!TryParseDataType(out DataTypeSpec dataType)) return false;
        node.Source = dataType;
        if (GetLookAheadTokenKind() == TokenId.Varying)
        {
            Advance();
            node.SetIsOriginal(true);
        }
        // NOT must be followed by NULL or the parameter fails; NULL and NOT NULL each call
        // SetIsNullable with a different value.
        if (GetLookAheadTokenKind() == TokenId.Null || GetLookAheadTokenKind() == TokenId.Not)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Not:
                    Advance();
                    if (!TryConsumeToken(TokenId.Null)) return false;
                    node.SetIsNullable(true);
                    break;
                case TokenId.Null:
                    Advance();
                    node.SetIsNullable(false);
                    break;
                default:
                    return false;
            }
        }
        // The default value is parsed with ParseOperand, not with the ParseBooleanExpression used
        // elsewhere in this file.
        if (GetLookAheadTokenKind() == TokenId.Equality)
        {
            Advance();
            if (!ParseOperand(out SqlExpression defaultValue)) return false;
            node.Value = defaultValue;
        }
        // OUT and OUTPUT are handled alike: both call SetIsIgnored(true).
        if (GetLookAheadTokenKind() == TokenId.Out || GetLookAheadTokenKind() == TokenId.Output)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Out:
                    Advance();
                    node.SetIsIgnored(true);
                    break;
                case TokenId.Output:
                    Advance();
                    node.SetIsIgnored(true);
                    break;
                default:
                    return false;
            }
        }
        // READONLY is recorded through SetIsClustered(true), just as VARYING above is recorded
        // through SetIsOriginal(true).
        if (GetLookAheadTokenKind() == TokenId.Readonly)
        {
            Advance();
            node.SetIsClustered(true);
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a name, a required AS, then either SQL or XQUERY followed by a string literal, and
    /// finally a required data type into Value. The SQL branch stores nothing, so Condition is set
    /// only for XQUERY.
    /// </summary>
    private bool ParseXmlSchemaBinding(out UpdateAssignment node)
    {
        Token firstToken = LookAheadToken;
        node = new UpdateAssignment(firstToken.TextRange);
        if (!ParseIdentifier2(out SimpleName name)) return false;
        node.Target = name;
        if (!TryConsumeToken(TokenId.As)) return false;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Sql:
                Advance();
                break;
            case TokenId.Xquery:
                Advance();
                if (!ParseStringLiteral(out QuotedStringLiteral schema)) return false;
                node.Condition = schema;
                break;
            default:
                return false;
        }
        if (!TryParseDataType(out DataTypeSpec dataType)) return false;
        node.Value = dataType;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one query-store policy setting as keyword = number and stores the number in one of
    /// four operand slots chosen by the keyword, so the filled slot identifies which setting was
    /// given. Any other keyword fails without consuming input.
    /// </summary>
    private bool ParseQueryStorePolicySetting(out FourChildNode node)
    {
        node = new FourChildNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Stale_Capture_Policy_Threshold:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseTokenValue(out NumericLiteral threshold)) return false;
                node.SecondOperand = threshold;
                // The stale-capture threshold also needs a unit token marked in TimeUnitTokens;
                // the unit is consumed but not stored. The break inside the if leaves the switch,
                // so a number with no unit reaches the return false.
                if (TimeUnitTokens[(int)LookAheadToken.Id] != 0)
                {
                    Advance();
                    break;
                }
                return false;
            case TokenId.Execution_Count:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseTokenValue(out NumericLiteral executionCount)) return false;
                node.FirstOperand = executionCount;
                break;
            case TokenId.Total_Compile_Cpu_Time_Ms:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseTokenValue(out NumericLiteral compileCpuTime)) return false;
                node.ThirdOperand = compileCpuTime;
                break;
            case TokenId.Total_Execution_Cpu_Time_Ms:
                Advance();
                if (!TryConsumeToken(TokenId.Equality)) return false;
                if (!ParseTokenValue(out NumericLiteral executionCpuTime)) return false;
                node.FourthOperand = executionCpuTime;
                break;
            default:
                return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a query expression that starts either with a parenthesized query expression, parsed
    /// recursively into Inner4, or with SELECT, parsed into Query; any other start fails.
    /// </summary>
    private bool ParseQueryExpression(out QueryExpression2 node)
    {
        Token firstToken = LookAheadToken;
        node = new QueryExpression2(firstToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.OpenParen:
                Advance();
                if (!ParseQueryExpression(out QueryExpression2 inner)) return false;
                node.Inner4 = inner;
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                // After a parenthesized query, a dot introduces query options, which are kept in
                // OrderBy.
                if (GetLookAheadTokenKind() == TokenId.Dot)
                {
                    Advance();
                    if (!ParseQueryOptions(out QueryOptionsNode options)) return false;
                    node.OrderBy = options;
                }
                break;
            case TokenId.Select:
                // SELECT is not consumed here, so ParseQuerySpecification starts on it.
                if (!ParseQuerySpecification(out QuerySpecification specification)) return false;
                node.Query = specification;
                break;
            default:
                return false;
        }
        // Set operators are appended to Clauses in source order, so at this level a chain of them
        // forms a flat list. The loop runs while the lookahead is marked in SetOperatorTokens, so
        // each ParseSetOperator call must consume tokens for the loop to move on.
        while (SetOperatorTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseSetOperator(out JoinClause2 setOperator)) return false;
            node.Clauses.Add(setOperator);
        }
        // After a chain of set operators, Token is the last token consumed by the final
        // ParseSetOperator, so the node spans the whole chain.
        node.EndOffset = Token.EndOffset;
        return true;
    }
}
