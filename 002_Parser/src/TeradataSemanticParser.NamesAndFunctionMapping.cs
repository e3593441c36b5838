/*
 * Recursive-descent routines that turn the token stream into syntax-tree nodes for qualified
 * names, call arguments, function mapping items, parameter type specs, privileges, grouping items
 * and handler conditions. Each method builds its node from the current lookahead token's range and
 * consumes tokens through Advance and ExpectToken. It fills the node, then closes it with the end
 * offset of the last consumed token. Choices between alternatives come from PeekTokenKind,
 * IsCurrentToken and per-token-id byte tables, where a nonzero entry admits the lookahead. Every
 * method returns false at the first token that does not fit, leaving its node partly filled, and
 * each caller passes that false straight up. Most rules end in ParseObjectName or
 * ParseOrExpression, and the shared token position is the only state passed between them.
 */
using System;
using System.Text;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

/************************************************************
 Semantic Actions.
************************************************************/
internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    /// <summary>
    /// Reads a name of one to four parts into a QualifiedNameExpression, then assigns the parts to
    /// server, database, schema and object by how many were found.
    /// </summary>
    private bool ParseObjectName(out QualifiedNameExpression result)
    {
        bool isIdentifier;
        // The node starts at the lookahead token, so once EndOffset is set at the end its range
        // covers the whole name.
        result = new QualifiedNameExpression(LookAheadToken.TextRange);
        // The parts are filled left to right, and a part stays null when the name is shorter.
        IdentifierNode first = null;
        IdentifierNode second = null;
        IdentifierNode third = null;
        IdentifierNode fourth = null;
        // A single leading Dot is skipped, so .x is read the same as x.
        if (PeekTokenKind() == TokenId.Dot)
            Advance();
        TokenId kind = PeekTokenKind();
        // A part may start with an Identifier or QuotedIdentifier, an Identifier2 token, or any
        // token that IsPlainColumnName accepts.
        if (kind == TokenId.Identifier || kind == TokenId.QuotedIdentifier) isIdentifier = true; else isIdentifier = false;
        if (isIdentifier || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName())
        {
            // Each part is read by the IdentifierNode overload of ParseObjectName and then placed
            // into the qualified node.
            if (!ParseObjectName(out first)) return false;
            // A Dot that is not followed by OpenParen acts as the separator after the
            // first part. When OpenParen follows, the token is left for the caller and the name
            // keeps a single part.
            if (IsCurrentToken(TokenId.Dot) && !IsNextToken(TokenId.OpenParen))
            {
                Advance();
                ReadOnlySpan<byte> partStart = GetQualifiedPartStartSet();
                // The table is indexed by token id. When it has no entry for the lookahead and no
                // identifier form applies, second stays null and reading goes on at the Dot check
                // below.
                if (partStart[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName())
                {
                    kind = PeekTokenKind();
                    if (kind == TokenId.Identifier || kind == TokenId.QuotedIdentifier) isIdentifier = true; else isIdentifier = false;
                    if (isIdentifier || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName())
                    {
                        if (!ParseObjectName(out second)) return false;
                    }
                    else if (PeekTokenKind() == TokenId.Multiplication)
                    {
                        // A Multiplication token is taken as the all-columns marker and stored as
                        // a part whose name is the token's text.
                        if (!ExpectToken(TokenId.Multiplication)) return false;
                        string text = TokenText;
                        second = new IdentifierNode(text, Token.TextRange);
                    }
                    else return false;
                }
                // A third part needs a leading Dot. A Dot followed by neither an identifier form
                // nor Multiplication fails the whole name.
                if (PeekTokenKind() == TokenId.Dot)
                {
                    Advance();
                    kind = PeekTokenKind();
                    if (kind == TokenId.Identifier || kind == TokenId.QuotedIdentifier) isIdentifier = true; else isIdentifier = false;
                    if (isIdentifier || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName())
                    {
                        if (!ParseObjectName(out third)) return false;
                    }
                    else if (PeekTokenKind() == TokenId.Multiplication)
                    {
                        if (!ExpectToken(TokenId.Multiplication)) return false;
                        string text = TokenText;
                        third = new IdentifierNode(text, Token.TextRange);
                    }
                    else return false;
                }
                // A fourth part follows the same rule as the third, again behind a Dot.
                if (PeekTokenKind() == TokenId.Dot)
                {
                    Advance();
                    kind = PeekTokenKind();
                    if (kind == TokenId.Identifier || kind == TokenId.QuotedIdentifier) isIdentifier = true; else isIdentifier = false;
                    if (isIdentifier || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName())
                    {
                        if (!ParseObjectName(out fourth)) return false;
                    }
                    else if (PeekTokenKind() == TokenId.Multiplication)
                    {
                        if (!ExpectToken(TokenId.Multiplication)) return false;
                        string text = TokenText;
                        fourth = new IdentifierNode(text, Token.TextRange);
                    }
                    else return false;
                }
            }
        }
        else if (PeekTokenKind() == TokenId.Multiplication)
        {
            // A bare asterisk with no qualifier becomes the only part and is later mapped to the
            // object name.
            if (!ExpectToken(TokenId.Multiplication)) return false;
            string text = TokenText;
            first = new IdentifierNode(text, Token.TextRange);
        }
        else return false;
        IdentifierNode server = null;
        IdentifierNode database = null;
        IdentifierNode schema = null;
        IdentifierNode objectName;
        // Parts map from the right. One part is the object, two are schema and object, and four
        // are server, database, schema and object. Every other shape takes the last branch; for
        // example a.b.c gives database a, schema b and object c.
        if (second == null && third == null && fourth == null)
            objectName = first;
        else if (third == null && fourth == null)
        {
            schema = first;
            objectName = second;
        }
        else if (third != null && fourth != null)
        {
            server = first;
            database = second;
            schema = third;
            objectName = fourth;
        }
        else
        {
            database = first;
            schema = second;
            objectName = third;
        }
        // A name whose server or database part starts with either resolved prefix is rejected,
        // even though its tokens have already been consumed.
        if (server != null && (server.Name.StartsWith(StringResolver.GetString(-322505900)) || server.Name.StartsWith(StringResolver.GetString(-322521094))) || database != null && (database.Name.StartsWith(StringResolver.GetString(-322505900)) || database.Name.StartsWith(StringResolver.GetString(-322521094)))) return false;
        result.Server = server;
        result.Database = database;
        result.Schema = schema;
        result.ObjectName = objectName;
        // Token is the last consumed token, so the node ends exactly where the name ends.
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads name(arg, ...) into an ExtractFunctionExpression. The parentheses are required but the
    /// list may be empty, so f() leaves Arguments with no entries.
    /// </summary>
    private bool ParseValueAssignment(out ExtractFunctionExpression result)
    {
        result = new ExtractFunctionExpression(LookAheadToken.TextRange);
        QualifiedNameExpression name;
        if (!ParseObjectName(out name)) return false;
        result.Name = name;
        if (!ExpectToken(TokenId.OpenParen)) return false;
        ReadOnlySpan<byte> argumentStart = GetKeywordBitmaskF();
        // The list is entered only when the lookahead can start an expression; otherwise the
        // closing parenthesis must come next.
        if (argumentStart[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.ScopingOperatorLeft) || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
        {
            Expression argument;
            ReadOnlySpan<byte> prefix = GetParseTable14();
            // One optional token marked in this table may come before the first argument; it is
            // consumed and not stored.
            if (prefix[(int)LookAheadToken.Id] != 0) Advance();
            if (!ParseOrExpression(out argument)) return false;
            result.Arguments.Add(argument);
            ReadOnlySpan<byte> suffix = GetParseTable19();
            // After each argument, one token marked in the suffix table is skipped. That way it
            // never reaches the Comma check and cannot end the list early.
            if (suffix[(int)LookAheadToken.Id] != 0) Advance();
            while (PeekTokenKind() == TokenId.Comma)
            {
                Advance();
                Expression nextArgument;
                if (!ParseOrExpression(out nextArgument)) return false;
                result.Arguments.Add(nextArgument);
                ReadOnlySpan<byte> nextSuffix = GetParseTable19();
                if (nextSuffix[(int)LookAheadToken.Id] != 0) Advance();
            }
        }
        // Every argument path ends here, so a list without its closing parenthesis fails the whole
        // call.
        if (!ExpectToken(TokenId.CloseParen)) return false;
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one function mapping item and picks its kind from the first token. Every branch but
    /// the default consumes that keyword before reading the rest.
    /// </summary>
    private bool ParseFunctionMapping(out FunctionMappingItem result)
    {
        result = new FunctionMappingItem(LookAheadToken.TextRange);
        TokenId kind = PeekTokenKind();
        switch (kind)
        {
        // SERVER must be followed by a qualified name, which becomes Target.
        case TokenId.Server:
            {
                Advance();
                result.SetKind(FunctionMappingItemKind.Server);
                QualifiedNameExpression target;
                if (!ParseObjectName(out target)) return false;
                result.Target = target;
                break;
            }

        case TokenId.External:
            {
                Advance();
                // EXTERNAL must be followed by SECURITY. The DEFINER or INVOKER context after it
                // is optional.
                if (!ExpectToken(TokenId.Security)) return false;
                result.SetKind(FunctionMappingItemKind.Security);
                TokenId context = PeekTokenKind();
                if (context == TokenId.Definer || context == TokenId.Invoker)
                {
                    if (context == TokenId.Definer)
                    {
                        Advance();
                        result.SetSecurityContext(SecurityContext.Definer);
                    }
                    else
                    {
                        Advance();
                        result.SetSecurityContext(SecurityContext.Invoker);
                    }
                    // TRUSTED is looked for only after a DEFINER or INVOKER context, so without a
                    // context it is not consumed here.
                    if (PeekTokenKind() == TokenId.Trusted)
                    {
                        Advance();
                        result.SetInvoker(true);
                    }
                }
                // A qualified name is required whether or not a context was given.
                QualifiedNameExpression target;
                if (!ParseObjectName(out target)) return false;
                result.Target = target;
                break;
            }

        case TokenId.Using:
            {
                Advance();
                result.SetKind(FunctionMappingItemKind.Using);
                // After USING, a TableId token marks the item deterministic in place of a name.
                // Any other start must be a qualified name, or the item fails.
                if (IsCurrentToken(TokenId.TableId))
                {
                    Advance();
                    result.SetDeterministic(true);
                }
                else
                {
                    ReadOnlySpan<byte> nameStart = GetObjectNameStartSet();
                    if (nameStart[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName())
                    {
                        QualifiedNameExpression target;
                        if (!ParseObjectName(out target)) return false;
                        result.Target = target;
                    }
                    else return false;
                }
                // The parenthesized list is optional and may be empty. TD_TRIGGER2 to TD_TRIGGER4
                // start a select statement, which is stored as ReturnType; anything else starts a
                // comma-separated expression list.
                if (IsCurrentToken(TokenId.OpenParen))
                {
                    Advance();
                    ReadOnlySpan<byte> argumentStart = GetParseTable05();
                    if (argumentStart[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.TD_TRIGGER2) || IsCurrentToken(TokenId.TD_TRIGGER3) || IsCurrentToken(TokenId.TD_TRIGGER4) || IsCurrentToken(TokenId.ScopingOperatorLeft) || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
                    {
                        if (IsCurrentToken(TokenId.TD_TRIGGER2) || IsCurrentToken(TokenId.TD_TRIGGER3) || IsCurrentToken(TokenId.TD_TRIGGER4))
                        {
                            SubqueryExpression subquery;
                            if (!ParseSelectStatement(out subquery)) return false;
                            result.ReturnType = subquery;
                        }
                        else
                        {
                            // With the trigger tokens ruled out, the same start test decides
                            // whether an expression list follows.
                            ReadOnlySpan<byte> expressionStart = GetParseTable05();
                            if (expressionStart[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.ScopingOperatorLeft) || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
                            {
                                Expression argument;
                                if (!ParseOrExpression(out argument)) return false;
                                result.Arguments.Add(argument);
                                while (PeekTokenKind() == TokenId.Comma)
                                {
                                    Advance();
                                    Expression nextArgument;
                                    if (!ParseOrExpression(out nextArgument)) return false;
                                    result.Arguments.Add(nextArgument);
                                }
                            }
                            else return false;
                        }
                    }
                    if (!ExpectToken(TokenId.CloseParen)) return false;
                }
                // The outer check lets only In or Out reach the switch, and the chosen keyword
                // must be followed by a ParameterId token.
                if (IsCurrentToken(TokenId.In) || IsCurrentToken(TokenId.Out))
                {
                    switch (PeekTokenKind())
                    {
                    case TokenId.In: Advance(); result.SetInOutKeyword(InOutKw.In); break;
                    case TokenId.Out: Advance(); result.SetInOutKeyword(InOutKw.Out); break;
                    default: return false;
                    }
                    if (!ExpectToken(TokenId.ParameterId)) return false;
                }
                break;
            }

        case TokenId.For:
            {
                Advance();
                // FOR takes a qualified name and nothing else.
                result.SetKind(FunctionMappingItemKind.For);
                QualifiedNameExpression target;
                if (!ParseObjectName(out target)) return false;
                result.Target = target;
                break;
            }

        case TokenId.Map:
            {
                Advance();
                // MAP must be followed by JSON and then exactly one parenthesized expression.
                if (!ExpectToken(TokenId.Json)) return false;
                result.SetKind(FunctionMappingItemKind.MapJson);
                if (!ExpectToken(TokenId.OpenParen)) return false;
                Expression argument;
                if (!ParseOrExpression(out argument)) return false;
                result.Arguments.Add(argument);
                if (!ExpectToken(TokenId.CloseParen)) return false;
                break;
            }

        default:
            {
                // With no leading keyword, a TableId token starts a deterministic UsingParam item.
                // It takes the same optional argument list and In/Out suffix as the USING branch.
                if (IsCurrentToken(TokenId.TableId))
                {
                    Advance();
                    result.SetDeterministic(true);
                    result.SetKind(FunctionMappingItemKind.UsingParam);
                    if (IsCurrentToken(TokenId.OpenParen))
                    {
                        Advance();
                        ReadOnlySpan<byte> argumentStart = GetParseTable05();
                        if (argumentStart[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.TD_TRIGGER2) || IsCurrentToken(TokenId.TD_TRIGGER3) || IsCurrentToken(TokenId.TD_TRIGGER4) || IsCurrentToken(TokenId.ScopingOperatorLeft) || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
                        {
                            if (IsCurrentToken(TokenId.TD_TRIGGER2) || IsCurrentToken(TokenId.TD_TRIGGER3) || IsCurrentToken(TokenId.TD_TRIGGER4))
                            {
                                SubqueryExpression subquery;
                                if (!ParseSelectStatement(out subquery)) return false;
                                result.ReturnType = subquery;
                            }
                            else
                            {
                                ReadOnlySpan<byte> expressionStart = GetParseTable05();
                                if (expressionStart[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.ScopingOperatorLeft) || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
                                {
                                    Expression argument;
                                    if (!ParseOrExpression(out argument)) return false;
                                    result.Arguments.Add(argument);
                                    while (PeekTokenKind() == TokenId.Comma)
                                    {
                                        Advance();
                                        Expression nextArgument;
                                        if (!ParseOrExpression(out nextArgument)) return false;
                                        result.Arguments.Add(nextArgument);
                                    }
                                }
                                else return false;
                            }
                        }
                        if (!ExpectToken(TokenId.CloseParen)) return false;
                    }
                    if (IsCurrentToken(TokenId.In) || IsCurrentToken(TokenId.Out))
                    {
                        switch (PeekTokenKind())
                        {
                        case TokenId.In: Advance(); result.SetInOutKeyword(InOutKw.In); break;
                        case TokenId.Out: Advance(); result.SetInOutKeyword(InOutKw.Out); break;
                        default: return false;
                        }
                        if (!ExpectToken(TokenId.ParameterId)) return false;
                    }
                }
                else
                {
                    // Otherwise a qualified name must start a UsingParam item. A lookahead that is
                    // neither TableId nor a name start fails the item.
                    ReadOnlySpan<byte> nameStart = GetObjectNameStartSet();
                    if (nameStart[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName())
                    {
                        QualifiedNameExpression target;
                        if (!ParseObjectName(out target)) return false;
                        result.Target = target;
                        result.SetKind(FunctionMappingItemKind.UsingParam);
                        // The argument list and In/Out suffix follow the same rules as in the
                        // USING branch: the list is optional and may be empty, and an In or Out
                        // keyword must be followed by ParameterId.
                        if (IsCurrentToken(TokenId.OpenParen))
                        {
                            Advance();
                            ReadOnlySpan<byte> argumentStart = GetParseTable05();
                            if (argumentStart[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.TD_TRIGGER2) || IsCurrentToken(TokenId.TD_TRIGGER3) || IsCurrentToken(TokenId.TD_TRIGGER4) || IsCurrentToken(TokenId.ScopingOperatorLeft) || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
                            {
                                if (IsCurrentToken(TokenId.TD_TRIGGER2) || IsCurrentToken(TokenId.TD_TRIGGER3) || IsCurrentToken(TokenId.TD_TRIGGER4))
                                {
                                    SubqueryExpression subquery;
                                    if (!ParseSelectStatement(out subquery)) return false;
                                    result.ReturnType = subquery;
                                }
                                else
                                {
                                    ReadOnlySpan<byte> expressionStart = GetParseTable05();
                                    if (expressionStart[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.ScopingOperatorLeft) || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
                                    {
                                        Expression argument;
                                        if (!ParseOrExpression(out argument)) return false;
                                        result.Arguments.Add(argument);
                                        while (PeekTokenKind() == TokenId.Comma)
                                        {
                                            Advance();
                                            Expression nextArgument;
                                            if (!ParseOrExpression(out nextArgument)) return false;
                                            result.Arguments.Add(nextArgument);
                                        }
                                    }
                                    else return false;
                                }
                            }
                            if (!ExpectToken(TokenId.CloseParen)) return false;
                        }
                        if (IsCurrentToken(TokenId.In) || IsCurrentToken(TokenId.Out))
                        {
                            switch (PeekTokenKind())
                            {
                            case TokenId.In: Advance(); result.SetInOutKeyword(InOutKw.In); break;
                            case TokenId.Out: Advance(); result.SetInOutKeyword(InOutKw.Out); break;
                            default: return false;
                            }
                            if (!ExpectToken(TokenId.ParameterId)) return false;
                        }
                    }
                    else return false;
                }
                break;
            }
        }
        // Each branch leaves Token on its last consumed token, so every item kind ends at the
        // right offset.
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a parameter type in a fixed order: an optional name, an optional LOCATOR flag, a
    /// required data type, an optional AS RESULTSET flag and an optional CHARACTER SET name.
    /// </summary>
    private bool ParseColumnTypeSpec(out FlaggedTriple result)
    {
        result = new FlaggedTriple(LookAheadToken.TextRange);
        DataTypeNode2 dataType;
        if (IsCurrentToken(TokenId.ReadOnly) || IsCurrentToken(TokenId.Replace))
        {
            // A name is read only when the lookahead is ReadOnly or Replace. If that token is
            // followed by RightParenthesis or FOR_ALL, no name is read at all.
            if (!IsCurrentTokenPair(TokenId.ReadOnly, TokenId.CloseParen) && !IsCurrentTokenPair(TokenId.ReadOnly, TokenId.FOR_ALL) && !IsCurrentTokenPair(TokenId.Replace, TokenId.CloseParen) && !IsCurrentTokenPair(TokenId.Replace, TokenId.FOR_ALL))
            {
                IdentifierNode name;
                // This uses the IdentifierNode overload of ParseObjectName, so Left holds an
                // IdentifierNode rather than a qualified name.
                if (!ParseObjectName(out name)) return false;
                result.Left = name;
            }
        }
        // LOCATOR before the data type sets the Enabled flag.
        if (PeekTokenKind() == TokenId.Locator)
        {
            Advance();
            result.SetEnabled(true);
        }
        // The data type is the only required part, and a failure here fails the whole spec.
        if (!ParseDataType(out dataType)) return false;
        result.Middle = dataType;
        if (PeekTokenKind() == TokenId.As)
        {
            Advance();
            // AS must be followed by ResultSet, and the pair sets the Forced flag.
            if (!ExpectToken(TokenId.ResultSet)) return false;
            result.SetForced(true);
        }
        if (PeekTokenKind() == TokenId.Character)
        {
            Advance();
            // CHARACTER must be followed by SET and then a name, which is stored as Right.
            if (!ExpectToken(TokenId.Set)) return false;
            IdentifierNode characterSet;
            if (!ParseObjectName(out characterSet)) return false;
            result.Right = characterSet;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one privilege, trying the forms in order: ALL, a privilege from the table-16 group
    /// with an optional object kind, a plain data privilege, and finally a qualified name stored as
    /// Target.
    /// </summary>
    private bool ParsePrivilegeSpec(out PrivilegeStatement result)
    {
        result = new PrivilegeStatement(LookAheadToken.TextRange);
        if (PeekTokenKind() == TokenId.All)
        {
            Advance();
            result.Action = Privilege.All;
        }
        else
        {
            ReadOnlySpan<byte> ddlPrivilegeStart = GetParseTable16();
            // Table 16 gates the first group. If it marks a token that the switch does not list,
            // the default case fails the privilege.
            if (ddlPrivilegeStart[(int)LookAheadToken.Id] != 0)
            {
                switch (PeekTokenKind())
                {
                case TokenId.Create: Advance(); result.Action = Privilege.Create; break;
                case TokenId.Drop: Advance(); result.Action = Privilege.Drop; break;
                case TokenId.Alter: Advance(); result.Action = Privilege.Alter; break;
                case TokenId.Execute: Advance(); result.Action = Privilege.Execute; break;
                case TokenId.Checkpoint: Advance(); result.Action = Privilege.Checkpoint; break;
                case TokenId.Dump: Advance(); result.Action = Privilege.Dump; break;
                default: return false;
                }
                // The object kind is optional, and when table 26 does not mark the lookahead the
                // privilege ends here. For example, CREATE TABLE sets both Create and Table, while
                // DROP alone sets only Drop.
                ReadOnlySpan<byte> objectKindStart = GetParseTable26();
                if (objectKindStart[(int)LookAheadToken.Id] != 0)
                {
                    switch (PeekTokenKind())
                    {
                    case TokenId.Procedure: Advance(); result.Object = ObjectKind.Procedure; break;
                    case TokenId.Function: Advance(); result.Object = ObjectKind.Function; break;
                    case TokenId.Macro: Advance(); result.Object = ObjectKind.Macro; break;
                    case TokenId.View: Advance(); result.Object = ObjectKind.View; break;
                    case TokenId.Table: Advance(); result.Object = ObjectKind.Table; break;
                    case TokenId.Trigger: Advance(); result.Object = ObjectKind.Trigger; break;
                    case TokenId.Database: Advance(); result.Object = ObjectKind.Database; break;
                    case TokenId.User: Advance(); result.Object = ObjectKind.User; break;
                    case TokenId.Role: Advance(); result.Object = ObjectKind.Role; break;
                    case TokenId.Profile: Advance(); result.Object = ObjectKind.Profile; break;
                    case TokenId.Authorization: Advance(); result.Object = ObjectKind.Authorization; break;
                    case TokenId.Type: Advance(); result.Object = ObjectKind.Type; break;
                    case TokenId.Method: Advance(); result.Object = ObjectKind.Method; break;
                    default: return false;
                    }
                }
            }
            else
            {
                switch (PeekTokenKind())
                {
                case TokenId.Select: Advance(); result.Action = Privilege.Select; break;
                case TokenId.Insert: Advance(); result.Action = Privilege.Insert; break;
                case TokenId.Update: Advance(); result.Action = Privilege.Update; break;
                case TokenId.Delete: Advance(); result.Action = Privilege.Delete; break;
                case TokenId.References: Advance(); result.Action = Privilege.References; break;
                case TokenId.Index: Advance(); result.Action = Privilege.Index; break;
                default:
                    {
                        // Any other token must start a name, which becomes Target, and no
                        // Privilege value is set in that case.
                        ReadOnlySpan<byte> nameStart = GetObjectNameStartSet();
                        if (nameStart[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName())
                        {
                            QualifiedNameExpression target;
                            if (!ParseObjectName(out target)) return false;
                            result.Target = target;
                        }
                        else return false;
                        break;
                    }
                }
            }
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a grouping item list that is introduced by two tokens.
    /// </summary>
    private bool ParseRankingClause(out ColumnList2 result)
    {
        result = new ColumnList2(LookAheadToken.TextRange);
        Expression withExpression = null;
        Expression byExpression = null;
        // The first token is consumed without a check, so the caller must already have matched it.
        // The second token must be HelpStmt.
        Advance();
        if (!ExpectToken(TokenId.HelpStmt)) return false;
        GroupByClauseNode item;
        // At least one grouping item is required, and further items follow after commas. Each one
        // is added to Columns.
        if (!ParseGroupingItem(out item)) return false;
        result.Columns.Add(item);
        while (PeekTokenKind() == TokenId.Comma)
        {
            Advance();
            GroupByClauseNode nextItem;
            if (!ParseGroupingItem(out nextItem)) return false;
            result.Columns.Add(nextItem);
        }
        // Any number of WITH lists may follow, each optionally with a BY list. Their expressions
        // are consumed through ParseOrExpression, and only the grouping items are added to result.
        while (PeekTokenKind() == TokenId.With)
        {
            Advance();
            if (!ParseOrExpression(out withExpression)) return false;
            while (PeekTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseOrExpression(out withExpression)) return false;
            }
            if (PeekTokenKind() == TokenId.By)
            {
                Advance();
                if (!ParseOrExpression(out byExpression)) return false;
                while (PeekTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseOrExpression(out byExpression)) return false;
                }
            }
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one GROUP BY element. It is either ROLLUP or CUBE with a non-empty parenthesized
    /// expression list, GROUPING SETS with a parenthesized list of grouping sets, or a single
    /// expression.
    /// </summary>
    private bool ParseGroupingItem(out GroupByClauseNode result)
    {
        result = new GroupByClauseNode(LookAheadToken.TextRange);
        TokenId kind = PeekTokenKind();
        switch (kind)
        {
        case TokenId.Rollup:
            {
                Advance();
                // For example, ROLLUP(a, b) sets the kind to Rollup and leaves two entries in
                // SimpleExpressions.
                result.SetGroupByKind(GroupByClauseItemKind.Rollup);
                if (!ExpectToken(TokenId.OpenParen)) return false;
                Expression expression;
                if (!ParseOrExpression(out expression)) return false;
                result.SimpleExpressions.Add(expression);
                while (PeekTokenKind() == TokenId.Comma)
                {
                    Advance();
                    Expression nextExpression;
                    if (!ParseOrExpression(out nextExpression)) return false;
                    result.SimpleExpressions.Add(nextExpression);
                }
                if (!ExpectToken(TokenId.CloseParen)) return false;
                break;
            }

        case TokenId.Cube:
            {
                Advance();
                // CUBE follows the same rules as ROLLUP: at least one expression, with more after
                // commas.
                result.SetGroupByKind(GroupByClauseItemKind.Cube);
                if (!ExpectToken(TokenId.OpenParen)) return false;
                Expression expression;
                if (!ParseOrExpression(out expression)) return false;
                result.SimpleExpressions.Add(expression);
                while (PeekTokenKind() == TokenId.Comma)
                {
                    Advance();
                    Expression nextExpression;
                    if (!ParseOrExpression(out nextExpression)) return false;
                    result.SimpleExpressions.Add(nextExpression);
                }
                if (!ExpectToken(TokenId.CloseParen)) return false;
                break;
            }

        case TokenId.Grouping:
            {
                Advance();
                // GROUPING must be followed by SETS, and the list between the parentheses needs at
                // least one set.
                if (!ExpectToken(TokenId.Sets)) return false;
                result.SetGroupByKind(GroupByClauseItemKind.GroupingSets);
                if (!ExpectToken(TokenId.OpenParen)) return false;
                ExpressionListNode7 groupingSet;
                // Each element is read by ParseGroupingSet, which accepts either a parenthesized
                // list or a bare expression.
                if (!ParseGroupingSet(out groupingSet)) return false;
                result.GroupingSets.Add(groupingSet);
                while (PeekTokenKind() == TokenId.Comma)
                {
                    Advance();
                    ExpressionListNode7 nextGroupingSet;
                    if (!ParseGroupingSet(out nextGroupingSet)) return false;
                    result.GroupingSets.Add(nextGroupingSet);
                }
                if (!ExpectToken(TokenId.CloseParen)) return false;
                break;
            }

        default:
            {
                ReadOnlySpan<byte> expressionStart = GetParseTable05();
                // A lone expression is stored as PrimaryExpression, and SimpleExpressions and
                // GroupingSets get no entries.
                if (expressionStart[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.ScopingOperatorLeft) || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
                {
                    Expression expression;
                    if (!ParseOrExpression(out expression)) return false;
                    result.PrimaryExpression = expression;
                }
                else return false;
                break;
            }
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one element of a GROUPING SETS list: either a parenthesized, possibly empty expression
    /// list, or a single bare expression.
    /// </summary>
    private bool ParseGroupingSet(out ExpressionListNode7 result)
    {
        result = new ExpressionListNode7(LookAheadToken.TextRange);
        if (PeekTokenKind() == TokenId.OpenParen)
        {
            Advance();
            // The flag is set only for the parenthesized form, including the empty one. For
            // example, GROUPING SETS ((a, b), c, ()) gives three sets with two, one and zero
            // expressions, and the first and third are flagged.
            result.SetDistinct(true);
            ReadOnlySpan<byte> expressionStart = GetParseTable05();
            // For an empty pair of parentheses the list is skipped, and control goes straight to
            // the RightParenthesis check.
            if (expressionStart[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.ScopingOperatorLeft) || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
            {
                Expression expression;
                if (!ParseOrExpression(out expression)) return false;
                result.Expressions.Add(expression);
                while (PeekTokenKind() == TokenId.Comma)
                {
                    Advance();
                    Expression nextExpression;
                    if (!ParseOrExpression(out nextExpression)) return false;
                    result.Expressions.Add(nextExpression);
                }
            }
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }
        else
        {
            // Without a parenthesis, the set must be exactly one expression, and a comma after it
            // belongs to the enclosing list.
            ReadOnlySpan<byte> expressionStart = GetParseTable05();
            if (expressionStart[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.ScopingOperatorLeft) || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
            {
                Expression expression;
                if (!ParseOrExpression(out expression)) return false;
                result.Expressions.Add(expression);
            }
            else return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads the condition of an error handler. The branches are tried in a fixed order, and the
    /// first match sets the condition kind.
    /// </summary>
    private bool ParseHandlerCondition(out HandlerClause result)
    {
        result = new HandlerClause(LookAheadToken.TextRange);
        if (IsCurrentToken(TokenId.Sqlstate))
        {
            Advance();
            result.SetConditionKind(HandlerConditionKind.SqlState);
            // VALUE after SQLSTATE is optional and is not recorded. The state itself is read by
            // ParseNameToken into Condition.
            if (IsCurrentToken(TokenId.Value))
            {
                Advance();
            }
            StringLiteral2 state;
            if (!ParseNameToken(out state)) return false;
            result.Condition = state;
        }
        else if (IsCurrentToken(TokenId.Sqlexception))
        {
            Advance();
            result.SetConditionKind(HandlerConditionKind.SqlException);
        }
        else if (IsCurrentToken(TokenId.Sqlwarning))
        {
            Advance();
            result.SetConditionKind(HandlerConditionKind.SqlWarning);
        }
        else if (IsCurrentToken(TokenId.IntegerLiteral))
        {
            // An IntValue token must be followed by Found, and the pair sets the NotFound kind.
            Advance();
            if (!ExpectToken(TokenId.Found)) return false;
            result.SetConditionKind(HandlerConditionKind.NotFound);
        }
        else
        {
            TokenId kind = PeekTokenKind();
            // Any other identifier form is read through the IdentifierNode overload and stored as
            // Body with kind Named. A token that fits none of the forms fails the condition.
            if (kind == TokenId.Identifier || kind == TokenId.QuotedIdentifier || IsCurrentToken(TokenId.Identifier2) || IsPlainColumnName())
            {
                IdentifierNode name;
                if (!ParseObjectName(out name)) return false;
                result.Body = name;
                result.SetConditionKind(HandlerConditionKind.Named);
            }
            else return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

}
