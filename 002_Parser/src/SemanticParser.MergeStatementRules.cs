/*
 * Turns the token stream into syntax tree nodes for MERGE statements and their WHEN clauses, and
 * for several smaller constructs: typed declarations, listener options, backup device lists,
 * numeric and ODBC literals, OFFSET/FETCH, OPEN targets, rowset functions with column lists, and
 * bulk rowset options. All the methods share one token cursor: LookAheadToken is the next token,
 * Advance and TryConsumeToken move past it, and Token is the token consumed last. Each method
 * returns false as soon as a required piece is missing and leaves the cursor where it stopped.
 * Many methods consume their leading keyword without checking it, so a caller must dispatch on the
 * lookahead first. ParseMergeStatement drives ParseMergeWhenClause, which in turn calls the action
 * parsers.
 */
using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

#nullable enable

/// <summary>
/// Partial class containing MERGE statement parsing rules.
/// This includes parsing of WHEN MATCHED and WHEN NOT MATCHED clauses, MERGE statements,
/// ODBC escape expressions, OFFSET..FETCH, OPEN statements, rowset functions and other miscellaneous clauses.
/// </summary>
internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    #region Parsing rules

    /// <summary>
    /// Parses a typed declaration item; ie: name [AS] data_type [NULL | NOT NULL] [= value].
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the typed declaration item.</param>
    /// <returns>Returns <b>true</b> if the typed declaration item was successfully parsed; otherwise, <b>false</b>.
    /// </returns>
    private bool ParseMergeSourceItem(out DeclaredTypeNode? ast)
    {
        TokenId tokenId;
        // The node is created before anything is read, so the out value is non-null even when
        // parsing fails partway; callers must go by the return value, not by a null test.
        ast = new DeclaredTypeNode(LookAheadToken.TextRange);
        if (!ParseStringIdentifier(out SimpleName? result))
        {
            return false;
        }

        ast.Identifier = result;
        // AS is optional, so "x AS int" and "x int" build the same node.
        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
        }

        // The data type is required; a name followed directly by NULL or "=" fails here.
        if (!ParseDataType(out DataTypeReference? result2))
        {
            return false;
        }

        ast.DataType = result2;
        tokenId = GetLookAheadTokenKind();
        // The nullability block runs only when NOT or NULL comes next; with neither, SetIsNullable
        // is never called and the node keeps whatever default it has.
        if (tokenId == TokenId.Not || tokenId == TokenId.Null)
        {
            tokenId = GetLookAheadTokenKind();
            bool newValue;
            switch (tokenId)
            {
                // NOT must be followed by NULL, or the whole item fails; NOT NULL passes true to
                // SetIsNullable and a bare NULL passes false.
                case TokenId.Not:
                    Advance();
                    if (!TryConsumeToken(TokenId.Null))
                    {
                        return false;
                    }

                    newValue = true;
                    break;
                case TokenId.Null:
                    Advance();
                    newValue = false;
                    break;
                default:
                    return false;
            }

            ast.SetIsNullable(newValue);
        }

        // An initial value follows "=" and is read with ParseOrExpression, the widest expression
        // rule in this file. For "@x int = 5 + 1" the whole expression "5 + 1" becomes Value.
        if (GetLookAheadTokenKind() == TokenId.Equality)
        {
            Advance();
            if (!ParseOrExpression(out SqlExpression? result3))
            {
                return false;
            }

            ast.Value = result3;
        }

        DeclaredTypeNode? declaredTypeNode = ast;
        // After the last Advance or TryConsumeToken, Token is the final token read, so the node
        // ends at the type, at NULL or at the value, whichever came last.
        Token token = Token;
        declaredTypeNode.EndOffset = token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a MERGE matched action; ie: UPDATE SET column = expression [, ...] | DELETE.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the MERGE matched action.</param>
    /// <returns>Returns <b>true</b> if the MERGE matched action was successfully parsed; otherwise, <b>false</b>.
    /// </returns>
    private bool ParseMergeMatchAction(out MergeAction? ast)
    {
        Token token = LookAheadToken;
        // The node's start comes from the lookahead, which is the UPDATE or DELETE keyword when
        // the call succeeds.
        ast = new MergeAction(token.TextRange);
        switch (GetLookAheadTokenKind())
        {
            // UPDATE must be followed by SET and at least one assignment; each comma adds one
            // more. "UPDATE SET a = 1, b = 2" gives two entries in Actions and the Set type.
            case TokenId.Update:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Set))
                    {
                        return false;
                    }

                    if (!ParseAssignmentSetClause(out AssignmentNode5? result))
                    {
                        return false;
                    }

                    ast.Actions.Add(result);
                    ast.SetMatchedType(MergeMatchedType.Set);
                    // The loop stops at the first token that is not a comma, so a following
                    // DELETE, UPDATE or WHEN is left for the caller.
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseAssignmentSetClause(out AssignmentNode5? result2))
                        {
                            return false;
                        }

                        ast.Actions.Add(result2);
                    }

                    break;
                }
            // DELETE takes no operands, so Actions stays empty for this type.
            case TokenId.Delete:
                Advance();
                ast.SetMatchedType(MergeMatchedType.Delete);
                break;
            // Any other token fails without being consumed, so the caller can tell that no action
            // starts here.
            default:
                return false;
        }

        MergeAction mergeAction = ast;
        token = Token;
        mergeAction.EndOffset = token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a MERGE WHEN [NOT] MATCHED [BY TARGET | BY SOURCE] [AND condition] THEN action clause.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the MERGE WHEN clause.
    /// </param>
    /// <returns>Returns <b>true</b> if the MERGE WHEN clause was successfully parsed;
    /// otherwise, <b>false</b>.</returns>
    private bool ParseMergeWhenClause(out MergeWhenClause? ast)
    {
        TokenId tokenId;
        TokenId tokenId2;
        Token token = LookAheadToken;
        ast = new MergeWhenClause(token.TextRange);
        // The leading token, WHEN in a MERGE, is consumed without being checked; the branch below
        // is chosen by whether NOT follows it.
        Advance();
        tokenId2 = GetLookAheadTokenKind();
        if (tokenId2 != TokenId.Not)
        {
            // Neither NOT nor MATCHED after WHEN fails the clause.
            if (tokenId2 != TokenId.Matched)
            {
                return false;
            }

            Advance();
            ast.SetMatchType(MergeMatchType.Matched);
            // The optional AND condition of a MATCHED clause is kept in ThenAction.
            if (GetLookAheadTokenKind() == TokenId.And)
            {
                Advance();
                if (!ParseOrExpression(out SqlExpression? result))
                {
                    return false;
                }

                ast.ThenAction = result;
            }

            // THEN is required even when no AND condition was given.
            if (!TryConsumeToken(TokenId.Then))
            {
                return false;
            }

            if (!ParseMergeMatchAction(out MergeAction? mergeAction))
            {
                return false;
            }

            ast.MatchedActions.Add(mergeAction);
            tokenId = GetLookAheadTokenKind();
            // Further actions are read for as long as DELETE or UPDATE comes next. For "THEN
            // UPDATE SET a = 1 DELETE", MatchedActions gets two entries. The loop ends at WHEN,
            // FOR, OUTPUT, OPTION or any other token.
            while (tokenId == TokenId.Delete || tokenId == TokenId.Update)
            {
                if (!ParseMergeMatchAction(out MergeAction? nextAction))
                {
                    return false;
                }

                ast.MatchedActions.Add(nextAction);
                tokenId = GetLookAheadTokenKind();
            }
        }
        else
        {
            // NOT is consumed and MATCHED must follow it.
            Advance();
            if (!TryConsumeToken(TokenId.Matched))
            {
                return false;
            }

            // Without BY the clause counts as NOT MATCHED BY TARGET. BY SOURCE switches the type,
            // BY TARGET keeps the default, and BY followed by anything else fails.
            ast.SetMatchType(MergeMatchType.NotMatchedByTarget);
            if (GetLookAheadTokenKind() == TokenId.By)
            {
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Source:
                        Advance();
                        ast.SetMatchType(MergeMatchType.NotMatchedBySource);
                        break;
                    case TokenId.Target:
                        Advance();
                        break;
                    default:
                        return false;
                }
            }

            // The optional AND condition of a NOT MATCHED clause is kept in ElseAction, not in
            // ThenAction as in the MATCHED branch.
            if (GetLookAheadTokenKind() == TokenId.And)
            {
                Advance();
                if (!ParseOrExpression(out SqlExpression? result2))
                {
                    return false;
                }

                ast.ElseAction = result2;
            }

            if (!TryConsumeToken(TokenId.Then))
            {
                return false;
            }

            // The match type chosen above decides the action. BY TARGET takes an insert action,
            // stored in Condition. BY SOURCE takes UPDATE/DELETE actions like the MATCHED branch.
            // For "WHEN NOT MATCHED BY SOURCE THEN DELETE", the type is NotMatchedBySource and
            // NotMatchedActions holds one Delete action.
            if (ast.GetMatchType() == MergeMatchType.NotMatchedByTarget)
            {
                if (!ParseMergeInsertAction(out MergeNotMatchedClause? result3))
                {
                    return false;
                }

                ast.Condition = result3;
            }
            else
            {
                if (!ParseMergeMatchAction(out MergeAction? mergeAction2))
                {
                    return false;
                }

                ast.NotMatchedActions.Add(mergeAction2);
                tokenId = GetLookAheadTokenKind();
                // As in the MATCHED branch, consecutive UPDATE or DELETE actions are collected
                // until another kind of token appears.
                while (tokenId == TokenId.Delete || tokenId == TokenId.Update)
                {
                    if (!ParseMergeMatchAction(out MergeAction? nextAction2))
                    {
                        return false;
                    }

                    ast.NotMatchedActions.Add(nextAction2);
                    tokenId = GetLookAheadTokenKind();
                }
            }
        }

        MergeWhenClause? mergeWhenClause = ast;
        token = Token;
        // The clause ends at the last token of its final action.
        mergeWhenClause.EndOffset = token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a MERGE INSERT [(column [, ...])] { DEFAULT VALUES | VALUES (expression [, ...]) } action.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the MERGE INSERT action.
    /// </param>
    /// <returns>Returns <b>true</b> if the MERGE INSERT action was successfully parsed;
    /// otherwise, <b>false</b>.</returns>
    private bool ParseMergeInsertAction(out MergeNotMatchedClause? ast)
    {
        // The leading token after THEN, the INSERT keyword, is consumed without being checked
        // against the expected kind.
        ast = new MergeNotMatchedClause(LookAheadToken.TextRange);
        Advance();
        // A column list is optional, but an opening parenthesis commits the parse to at least one
        // column reference and a closing parenthesis.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            if (!ParseColumnReference(out FullyQualifiedNameNode? result))
            {
                return false;
            }

            ast.Columns.Add(result);
            // Columns are comma-separated; "(a, b, c)" adds three names to Columns in source
            // order.
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseColumnReference(out FullyQualifiedNameNode? result2))
                {
                    return false;
                }

                ast.Columns.Add(result2);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        // After the optional column list, either DEFAULT VALUES or VALUES (...) must follow; any
        // other token fails the action.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Default:
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Values))
                    {
                        return false;
                    }

                    // DEFAULT VALUES leaves Actions empty, so the node's type is the only sign
                    // that default values were requested.
                    ast.SetMergeNotMatchedType(MergeNotMatchedType.DefaultValues);
                    break;
                }
            case TokenId.Values:
                {
                    Advance();
                    // The type is set before the list is read, so a node from a failed parse can
                    // already carry Values. For "INSERT (a, b) VALUES (1, 2)", Columns and Actions
                    // each hold two items.
                    ast.SetMergeNotMatchedType(MergeNotMatchedType.Values);
                    if (!TryConsumeToken(TokenId.OpenParen))
                    {
                        return false;
                    }

                    if (!ParseExpressionList(out List<SqlExpression>? result2))
                    {
                        return false;
                    }

                    ast.Actions.AddRange(result2);
                    if (!TryConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }

                    break;
                }
            default:
                return false;
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a MERGE statement.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the MERGE statement.</param>
    /// <returns>Returns <b>true</b> if the MERGE statement was successfully parsed; otherwise, <b>false</b>.
    /// </returns>
    private bool ParseMergeStatement(out MergeStatement8? ast)
    {
        Token token = LookAheadToken;
        // The node starts at the MERGE keyword, which the next Advance consumes unchecked.
        ast = new MergeStatement8(token.TextRange);
        Advance();
        // ParseTopClause is entered while TOP is still the lookahead; its result is stored in
        // WhenMatched.
        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            if (!ParseTopClause(out ToggleOptionNode? result))
            {
                return false;
            }

            ast.WhenMatched = result;
        }

        // INTO is optional, so "MERGE t" and "MERGE INTO t" produce the same target.
        if (GetLookAheadTokenKind() == TokenId.Into)
        {
            Advance();
        }

        // The target object name is required and is kept in Source.
        if (!ParseColumnReference(out FullyQualifiedNameNode? result2))
        {
            return false;
        }

        ast.Source = result2;
        // When WITH follows the target, ParseNameList consumes the WITH itself and its result is
        // stored in WhenNotMatched.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            if (!ParseNameList(out WithOptions? result3))
            {
                return false;
            }

            ast.WhenNotMatched = result3;
        }

        // An alias is looked for only when USING does not come right after the target. AS is
        // optional, and the alias must be an identifier or a TempVar token. Anything else fails
        // before USING is checked.
        if (!AheadIsTokenSequence(TokenId.Using))
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }

            if (AheadIsIdentifier())
            {
                if (!ParseObjectNameToken(out SimpleName? result4))
                {
                    return false;
                }

                ast.Subquery = result4;
            }
            else
            {
                if (GetLookAheadTokenKind() != TokenId.TempVar)
                {
                    return false;
                }

                if (!ParseIdentifier(out SimpleName? result5))
                {
                    return false;
                }

                ast.Subquery = result5;
            }
        }

        // USING is required. The table source after it goes to Predicate, and the ON search
        // condition goes to Alias.
        if (!TryConsumeToken(TokenId.Using))
        {
            return false;
        }

        if (!ParseTableSource(out TableSourceNode? result6))
        {
            return false;
        }

        ast.Predicate = result6;
        if (!TryConsumeToken(TokenId.On))
        {
            return false;
        }

        if (!ParseOrExpression(out SqlExpression? result7))
        {
            return false;
        }

        ast.Alias = result7;
        // At least one WHEN clause is required. More are read while WHEN is the lookahead and are
        // stored in Actions in source order.
        if (!ParseMergeWhenClause(out MergeWhenClause? result8))
        {
            return false;
        }

        ast.Actions.Add(result8);
        while (GetLookAheadTokenKind() == TokenId.When)
        {
            if (!ParseMergeWhenClause(out MergeWhenClause? result9))
            {
                return false;
            }

            ast.Actions.Add(result9);
        }

        // The trailing clauses are read in the fixed order FOR, OUTPUT, OPTION, each optional. A
        // clause out of that order, such as OPTION before OUTPUT, is left for the caller.
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            if (!ParseForClause(out ForClauseNode? result10))
            {
                return false;
            }

            ast.Filter = result10;
        }

        // OUTPUT is handed to ParseFetchStatement while still the lookahead, and its result is
        // kept in Ordering.
        if (GetLookAheadTokenKind() == TokenId.Output)
        {
            if (!ParseFetchStatement(out MultiListNode? result11))
            {
                return false;
            }

            ast.Ordering = result11;
        }

        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            if (!ParseOptionClause(out OptionClause? result12))
            {
                return false;
            }

            ast.QueryOption = result12;
        }

        // For "MERGE INTO t AS x USING s ON t.id = s.id WHEN MATCHED THEN DELETE" the node holds t
        // in Source, x in Subquery, s in Predicate, the ON condition in Alias and one clause in
        // Actions.
        MergeStatement8? mergeStatement = ast;
        Token token2 = Token;
        mergeStatement.EndOffset = token2.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a TO device [, ...] list of backup devices.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the device list.</param>
    /// <returns>Returns <b>true</b> if the device list was successfully parsed; otherwise, <b>false</b>.
    /// </returns>
    private bool ParseNameList(out EntriesNode? ast)
    {
        // The leading keyword is consumed unchecked, and TO must come right after it.
        ast = new EntriesNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.To))
        {
            return false;
        }

        // At least one backup device is required; there is no empty list.
        if (!ParseBackupDevice(out BackupDeviceNode? result))
        {
            return false;
        }

        ast.Entries.Add(result);
        // Devices are comma-separated, so "TO d1, d2" gives two Entries in order; the list ends at
        // the first token that is not a comma.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseBackupDevice(out BackupDeviceNode? result2))
            {
                return false;
            }

            ast.Entries.Add(result2);
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a MODIFY listener option; ie: ADD IP ('address') | PORT = number.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the MODIFY listener option.</param>
    /// <returns>Returns <b>true</b> if the MODIFY listener option was successfully parsed; otherwise, <b>false</b>.
    /// </returns>
    private bool ParseAlterListener(out ListenerOptionClause? ast)
    {
        ast = new ListenerOptionClause(LookAheadToken.TextRange);
        TokenId tokenId = GetLookAheadTokenKind();
        // Only ADD and PORT start an option; any other token fails without being consumed.
        switch (tokenId)
        {
            case TokenId.Add:
                Advance();
                // ADD must be followed by IP and a parenthesised quoted string, which is kept in
                // FirstOption.
                if (!TryConsumeToken(TokenId.Ip))
                {
                    return false;
                }

                ast.SetOptionType(ModifyListenerOptionType.AddIp);
                if (!TryConsumeToken(TokenId.OpenParen))
                {
                    return false;
                }

                if (!ParseStringOperand(out QuotedStringLiteral? result))
                {
                    return false;
                }

                ast.FirstOption = result;
                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }

                break;
            case TokenId.Port:
                Advance();
                // PORT must be followed by "=" and a number, read by ParseIdentifierToken as a
                // NumericLiteral into SecondOption. "PORT = 7000" stores the literal 7000.
                ast.SetOptionType(ModifyListenerOptionType.Port);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseIdentifierToken(out NumericLiteral? result2))
                {
                    return false;
                }

                ast.SecondOption = result2;
                break;
            default:
                return false;
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a Money literal.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the Money literal.</param>
    /// <returns>Returns <b>true</b> if the Money literal was successfully parsed; otherwise, <b>false</b>.</returns>
    private bool ParseMoneyLiteral(out NamedLiteral? ast)
    {
        // Nothing is checked here. The current token is consumed and wrapped with its text and
        // span, so the method always returns true, and callers must confirm the token kind first,
        // as ParseLiteral does.
        ast = null;
        Advance();
        ast = new NamedLiteral(TokenText, Token.TextRange);
        ast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a pair of references separated by TO.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the reference pair.
    /// </param>
    /// <returns>Returns <b>true</b> if the reference pair was successfully parsed;
    /// otherwise, <b>false</b>.</returns>
    private bool ParseAssignmentPair(out PairNode7? ast)
    {
        // Both sides must be column references joined by TO. In "a TO b", a goes to First and b to
        // Second, and a missing TO fails after the first reference has been consumed.
        ast = new PairNode7(LookAheadToken.TextRange);
        if (!ParseColumnReference(out FullyQualifiedNameNode? result))
        {
            return false;
        }

        ast.First = result;
        if (!TryConsumeToken(TokenId.To))
        {
            return false;
        }

        if (!ParseColumnReference(out FullyQualifiedNameNode? result2))
        {
            return false;
        }

        ast.Second = result2;
        ast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a function call with a single argument and an optional OVER clause.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the function call.</param>
    /// <returns>Returns <b>true</b> if the function call was successfully parsed; otherwise, <b>false</b>.
    /// </returns>
    private bool ParseOverCall(out WrappedOperandNode? ast)
    {
        // The function name token is consumed unchecked, and an opening parenthesis must follow
        // it.
        ast = new WrappedOperandNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        // Exactly one argument expression is read. A comma after it makes the closing-parenthesis
        // check fail.
        if (!ParseOrExpression(out SqlExpression? result))
        {
            return false;
        }

        ast.Operand = result;
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // OVER is optional. ParseWindowSpecification starts at the OVER token, and its result is
        // stored in Body.
        if (GetLookAheadTokenKind() == TokenId.Over)
        {
            if (!ParseWindowSpecification(out FourPartNode? result2))
            {
                return false;
            }

            ast.Body = result2;
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a single keyword literal token.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the literal token.</param>
    /// <returns>Returns <b>true</b> if the literal token was successfully parsed; otherwise, <b>false</b>.
    /// </returns>
    private bool ParseLiteralToken(out EmptyTypedNode? ast)
    {
        // Whatever single token is next is consumed; the node records only its span, and the
        // method always succeeds.
        ast = new EmptyTypedNode(LookAheadToken.TextRange);
        Advance();
        ast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an Unsigned Numeric Literal; ie: integer, hex integer, real or money literal.
    /// </summary>
    /// <param name="ast">A reference to the AST node that will be generated for the Unsigned Numeric
    /// Literal.</param>
    /// <returns>Returns <b>true</b> if the Unsigned Numeric Literal was successfully parsed; otherwise,
    /// <b>false</b>.</returns>
    private bool ParseLiteral(out NamedNode? ast)
    {
        // ast starts null and stays null when the lookahead is not one of the four literal kinds.
        // A leading sign is not one of them, so only unsigned literals are accepted here.
        ast = null;
        TokenId tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            // Integer and real literals both go through ParseIdentifierToken; the out variable's
            // type chooses the node built, NumericLiteral or RealLiteral2.
            case TokenId.IntegerLiteral:
                {
                    if (!ParseIdentifierToken(out NumericLiteral? result))
                    {
                        return false;
                    }

                    ast = result;
                    break;
                }
            case TokenId.RealLiteral:
                {
                    if (!ParseIdentifierToken(out RealLiteral2? result3))
                    {
                        return false;
                    }

                    ast = result3;
                    break;
                }
            // Hex integer literals are built by ParseStringLiteralToken as NamedNode3 rather than
            // as numeric literals.
            case TokenId.HexIntegerLiteral:
                {
                    if (!ParseStringLiteralToken(out NamedNode3? result2))
                    {
                        return false;
                    }

                    ast = result2;
                    break;
                }
            case TokenId.MoneyLiteral:
                {
                    if (!ParseMoneyLiteral(out NamedLiteral? result4))
                    {
                        return false;
                    }

                    ast = result4;
                    break;
                }
            default:
                return false;
        }

        // The sub-parser already consumed the literal, so this sets EndOffset to the same last
        // token again.
        ast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an ODBC escape expression; ie: { fn function_call }, { d 'date' }, { t 'time' } or { ts 'timestamp' }.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the ODBC escape expression.
    /// </param>
    /// <returns>Returns <b>true</b> if the ODBC escape expression was successfully parsed;
    /// otherwise, <b>false</b>.</returns>
    private bool ParseOdbcEscape(out OdbcExpressionNode? ast)
    {
        // The node starts at the opening curly bracket, which the next Advance consumes without
        // checking it.
        ast = new OdbcExpressionNode(LookAheadToken.TextRange);
        Advance();
        TokenId tokenId = GetLookAheadTokenKind();
        // The keyword after the bracket selects the form. fn reads a function call into
        // LeftOperand, while t, ts and d each read one quoted string into RightOperand. Any other
        // keyword fails.
        switch (tokenId)
        {
            case TokenId.Fn:
                {
                    Advance();
                    ast.SetExpressionType(OdbcExpressionType.Function);
                    if (!ParseFunctionCall(out QueryOptionsNode? result))
                    {
                        return false;
                    }

                    ast.LeftOperand = result;
                    break;
                }
            case TokenId.T:
                {
                    Advance();
                    ast.SetExpressionType(OdbcExpressionType.Time);
                    if (!ParseStringOperand(out QuotedStringLiteral? result3))
                    {
                        return false;
                    }

                    ast.RightOperand = result3;
                    break;
                }
            case TokenId.Ts:
                {
                    Advance();
                    ast.SetExpressionType(OdbcExpressionType.TimeStamp);
                    if (!ParseStringOperand(out QuotedStringLiteral? result4))
                    {
                        return false;
                    }

                    ast.RightOperand = result4;
                    break;
                }
            case TokenId.D:
                {
                    Advance();
                    ast.SetExpressionType(OdbcExpressionType.Date);
                    if (!ParseStringOperand(out QuotedStringLiteral? result2))
                    {
                        return false;
                    }

                    ast.RightOperand = result2;
                    break;
                }
            default:
                return false;
        }

        // Every form must end with a closing curly bracket. For "{ ts 'value' }" the type is
        // TimeStamp and the string is the right operand.
        if (!TryConsumeToken(TokenId.CloseBrace))
        {
            return false;
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an OFFSET expression ROW | ROWS [FETCH FIRST | NEXT expression ROW | ROWS ONLY] clause.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the OFFSET..FETCH clause.</param>
    /// <returns>Returns <b>true</b> if the OFFSET..FETCH clause was successfully parsed;
    /// otherwise, <b>false</b>.</returns>
    private bool ParseOffsetFetch(out OperandPairNode22? ast)
    {
        // The OFFSET keyword is consumed unchecked, and the row-count expression that follows goes
        // to Left.
        ast = new OperandPairNode22(LookAheadToken.TextRange);
        Advance();
        if (!ParseOrExpression(out SqlExpression? result))
        {
            return false;
        }

        ast.Left = result;
        // RowsKeywordTokens is indexed by token id, and a nonzero entry marks a token allowed here
        // as the ROW/ROWS word. A zero entry fails the clause.
        if (RowsKeywordTokens[(int)LookAheadToken.Id] == 0)
        {
            return false;
        }

        Advance();
        // FETCH is optional. When present it needs FIRST or NEXT, another expression, ROW or ROWS,
        // and ONLY. "OFFSET 10 ROWS FETCH NEXT 5 ROWS ONLY" stores 10 in Left and 5 in Right, and
        // without FETCH, Right stays unset.
        if (GetLookAheadTokenKind() == TokenId.Fetch)
        {
            Advance();
            // FirstNextKeywordTokens works like RowsKeywordTokens: a nonzero entry for the token
            // id accepts it as the FIRST/NEXT word.
            if (FirstNextKeywordTokens[(int)LookAheadToken.Id] == 0)
            {
                return false;
            }

            Advance();
            if (!ParseOrExpression(out SqlExpression? result2))
            {
                return false;
            }

            ast.Right = result2;
            if (RowsKeywordTokens[(int)LookAheadToken.Id] == 0)
            {
                return false;
            }

            Advance();
            if (!TryConsumeToken(TokenId.Only))
            {
                return false;
            }
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an ON | OFF.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the ON | OFF.</param>
    /// <returns>Returns <b>true</b> if the ON | OFF was successfully parsed; otherwise, <b>false</b>.
    /// </returns>
    private bool ParseOnOffOption(out OnOffOptionNode? ast)
    {
        Token token = LookAheadToken;
        ast = new OnOffOptionNode(token.TextRange);
        TokenId tokenId = GetLookAheadTokenKind();
        // Only ON or OFF is accepted. Any other token fails without being consumed, so the caller
        // can try another option form.
        switch (tokenId)
        {
            case TokenId.Off:
                Advance();
                ast.SetOnOff(OnOffType.Off);
                break;
            case TokenId.On:
                Advance();
                ast.SetOnOff(OnOffType.On);
                break;
            default:
                return false;
        }

        OnOffOptionNode onOffOptionNode = ast;
        token = Token;
        onOffOptionNode.EndOffset = token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an OPEN MASTER KEY | SYMMETRIC KEY | name statement.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the OPEN statement.</param>
    /// <returns>Returns <b>true</b> if the OPEN statement was successfully parsed;
    /// otherwise, <b>false</b>.</returns>
    private bool ParseKeyStatement(out Statement? ast)
    {
        // Unlike most methods here, the out value starts null and is set only by a successful
        // sub-parse. On failure it may be null.
        ast = null;
        // The OPEN keyword is consumed unchecked before the next token is examined.
        Advance();
        Token token;
        // MASTER and SYMMETRIC go to their own parsers, which start at that keyword. Any other
        // token is treated as a cursor-style name. The default label comes first but does not
        // change which case matches.
        switch (GetLookAheadTokenKind())
        {
            default:
                token = LookAheadToken;
                // KeyNameStartTokens is indexed by token id, and a nonzero entry, or any
                // identifier, allows the name parse. Otherwise the statement fails.
                if (KeyNameStartTokens[(int)token.Id] == 0 && !AheadIsIdentifier())
                {
                    return false;
                }

                if (!ParseGlobalVariableName(out NegatableStatement? result2))
                {
                    return false;
                }

                ast = result2;
                break;
            case TokenId.Master:
                {
                    if (!ParseOpenMasterKey(out MasterKeyStatement? result))
                    {
                        return false;
                    }

                    ast = result;
                    break;
                }
            case TokenId.Symmetric:
                {
                    if (!ParseOpenSymmetricKey(out DecryptionClauseStatement? result3))
                    {
                        return false;
                    }

                    ast = result3;
                    break;
                }
        }

        // Every successful branch stored a node in ast, so it is non-null when the end offset is
        // set.
        Statement statement = ast;
        token = Token;
        statement.EndOffset = token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses the target of an OPEN statement; ie: [GLOBAL] name | @local_variable | temporary name.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the OPEN statement.</param>
    /// <returns>Returns <b>true</b> if the OPEN statement was successfully parsed; otherwise, <b>false</b>.
    /// </returns>
    private bool ParseGlobalVariableName(out NegatableStatement? ast)
    {
        ast = new NegatableStatement(LookAheadToken.TextRange);
        // A leading GLOBAL is consumed and recorded with SetNegated(true). Without it the negated
        // flag is never set here.
        if (GetLookAheadTokenKind() == TokenId.Global)
        {
            Advance();
            ast.SetNegated(true);
        }

        // An identifier is read as an object name. Otherwise only a TempVar or LocalVar token is
        // accepted as the target.
        if (AheadIsIdentifier())
        {
            if (!ParseObjectNameToken(out SimpleName? result))
            {
                return false;
            }

            ast.Body = result;
        }
        else
        {
            TokenId tokenId = GetLookAheadTokenKind();
            switch (tokenId)
            {
                // A TempVar token is consumed and wrapped directly in a SimpleName built from its
                // raw text and span.
                case TokenId.TempVar:
                    Advance();
                    ast.Body = new SimpleName(TokenText, Token.TextRange);
                    break;
                case TokenId.LocalVar:
                    {
                        // A local variable goes through ParseStringIdentifier, the same rule used
                        // for declaration names.
                        if (!ParseStringIdentifier(out SimpleName? result2))
                        {
                            return false;
                        }

                        ast.Body = result2;
                        break;
                    }
                default:
                    return false;
            }
        }

        NegatableStatement negatableStatement = ast;
        Token token2 = Token;
        negatableStatement.EndOffset = token2.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a rowset function call; ie: function(expression [, 'path']) [WITH (column definitions)] [[AS] alias].
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the rowset function call.</param>
    /// <returns>Returns <b>true</b> if the rowset function call was successfully parsed; otherwise, <b>false</b>.
    /// </returns>
    private bool ParseOpenXmlClause(out TableOptionsNode5? ast)
    {
        // The function name token is consumed unchecked, and an opening parenthesis must follow
        // it.
        ast = new TableOptionsNode5(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        // The first argument can be any expression and is kept in Name. An optional second
        // argument after a comma must be a quoted string and goes to Value.
        if (!ParseOrExpression(out SqlExpression? result))
        {
            return false;
        }

        ast.Name = result;
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseStringOperand(out QuotedStringLiteral? result2))
            {
                return false;
            }

            ast.Value = result2;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // WITH opens a parenthesised list of at least one column definition, stored in Options in
        // order.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.OpenParen))
            {
                return false;
            }

            if (!ParseOpenXmlColumn(out SelectClauseNode? result3))
            {
                return false;
            }

            ast.Options.Add(result3);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseOpenXmlColumn(out SelectClauseNode? result4))
                {
                    return false;
                }

                ast.Options.Add(result4);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        // AheadIsAliasName decides whether an alias follows. AS is consumed only inside that
        // branch, and the alias goes to Owner. For "f(@j, 'path') WITH (id int 'p') AS r", Name is
        // @j, Value is 'path', Options holds one column and Owner is r.
        if (AheadIsAliasName())
        {
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance();
            }

            if (!ParseObjectNameToken(out SimpleName? result5))
            {
                return false;
            }

            ast.Owner = result5;
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a rowset column definition; ie: column_name data_type ['path'] [AS JSON].
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the rowset column definition.</param>
    /// <returns>Returns <b>true</b> if the rowset column definition was successfully parsed; otherwise,
    /// <b>false</b>.</returns>
    private bool ParseOpenXmlColumn(out SelectClauseNode? ast)
    {
        // The column name goes to Target and the required data type to Source.
        ast = new SelectClauseNode(LookAheadToken.TextRange);
        if (!ParseObjectNameToken(out SimpleName? result))
        {
            return false;
        }

        ast.Target = result;
        if (!ParseDataType(out DataTypeReference? result2))
        {
            return false;
        }

        ast.Source = result2;
        // A quoted path string is optional and is recognised only by its token kind; when present
        // it is kept in Filter.
        if (GetLookAheadTokenKind() == TokenId.StringLiteral)
        {
            if (!ParseStringOperand(out QuotedStringLiteral? result3))
            {
                return false;
            }

            ast.Filter = result3;
        }

        // AS must be followed by JSON. The pair is consumed but not recorded on the node, so
        // nothing in the node shows whether AS JSON was written.
        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Json))
            {
                return false;
            }
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an OPENQUERY.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the OPENQUERY.</param>
    /// <returns>Returns <b>true</b> if the OPENQUERY was successfully parsed; otherwise, <b>false</b>.</returns>
    private bool ParseParenthesizedPair(out PairedClauseNode? ast)
    {
        // The keyword is consumed unchecked. Then "(name, 'string')" is required in full: the name
        // goes to Source and the string to Destination.
        ast = new PairedClauseNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        if (!ParseColumnReference(out FullyQualifiedNameNode? result))
        {
            return false;
        }

        ast.Source = result;
        if (!TryConsumeToken(TokenId.Comma))
        {
            return false;
        }

        if (!ParseStringOperand(out QuotedStringLiteral? result2))
        {
            return false;
        }

        ast.Destination = result2;
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an OPENROWSET.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the OPENROWSET.</param>
    /// <returns>Returns <b>true</b> if the OPENROWSET was successfully parsed; otherwise, <b>false</b>.
    /// </returns>
    private bool ParseBulkInsertSource(out ScriptBlockNode? ast)
    {
        // The keyword is consumed unchecked and an opening parenthesis is required. The next token
        // then selects the string form or the BULK form.
        ast = new ScriptBlockNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        TokenId tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            // The string form needs two quoted strings separated by commas, kept in SecondPart and
            // ThirdPart, then a third comma.
            case TokenId.StringLiteral:
                {
                    if (!ParseStringOperand(out QuotedStringLiteral? result7))
                    {
                        return false;
                    }

                    ast.SecondPart = result7;
                    if (!TryConsumeToken(TokenId.Comma))
                    {
                        return false;
                    }

                    if (!ParseStringOperand(out QuotedStringLiteral? result8))
                    {
                        return false;
                    }

                    ast.ThirdPart = result8;
                    if (!TryConsumeToken(TokenId.Comma))
                    {
                        return false;
                    }

                    // After the third comma, an object name is tried before a string. A nonzero
                    // ObjectNameStartTokens entry or an identifier leads to a column reference in
                    // Extra. Only a quoted string is accepted otherwise, and it goes to SixthPart,
                    // so "('a', 'b', dbo.t)" fills Extra and "('a', 'b', 'q')" fills SixthPart.
                    if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
                    {
                        if (!ParseColumnReference(out FullyQualifiedNameNode? result10))
                        {
                            return false;
                        }

                        ast.Extra = result10;
                    }
                    else
                    {
                        if (GetLookAheadTokenKind() != TokenId.StringLiteral)
                        {
                            return false;
                        }

                        if (!ParseStringOperand(out QuotedStringLiteral? result9))
                        {
                            return false;
                        }

                        ast.SixthPart = result9;
                    }

                    break;
                }
            case TokenId.Bulk:
                {
                    // The BULK form needs a quoted string, kept in EighthPart, then a comma and
                    // one of the keywords handled below.
                    Advance();
                    if (!ParseStringOperand(out QuotedStringLiteral? result))
                    {
                        return false;
                    }

                    ast.EighthPart = result;
                    if (!TryConsumeToken(TokenId.Comma))
                    {
                        return false;
                    }

                    TokenId tokenId2 = GetLookAheadTokenKind();
                    switch (tokenId2)
                    {
                        // SINGLE_BLOB, SINGLE_CLOB and SINGLE_NCLOB are consumed without being
                        // recorded on the node, and no options may follow them, so the closing
                        // parenthesis must come next.
                        case TokenId.Single_Blob:
                            Advance();
                            break;
                        case TokenId.Single_Clob:
                            Advance();
                            break;
                        case TokenId.Single_Nclob:
                            Advance();
                            break;
                        case TokenId.Formatfile:
                            {
                                // FORMATFILE needs "=" and a quoted string in NinthPart. Each
                                // later comma introduces one bulk option, added to Items in order.
                                Advance();
                                if (!TryConsumeToken(TokenId.Equality))
                                {
                                    return false;
                                }

                                if (!ParseStringOperand(out QuotedStringLiteral? result2))
                                {
                                    return false;
                                }

                                ast.NinthPart = result2;
                                while (GetLookAheadTokenKind() == TokenId.Comma)
                                {
                                    Advance();
                                    if (!ParseBulkOpenRowsetOption(out OpenRowsetBulkNode? result3))
                                    {
                                        return false;
                                    }

                                    ast.Items.Add(result3);
                                }

                                break;
                            }
                        default:
                            return false;
                    }

                    break;
                }
            default:
                return false;
        }

        // Both forms must end with a closing parenthesis. In the FORMATFILE case the option loop
        // has already stopped at the first token that is not a comma.
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses an Open Rowset Bulk Option Clause.
    /// <p>
    /// See Microsoft SQL Server Books Online for syntax details.
    /// </p>
    /// </summary>
    /// <param name="ast">A reference to the AST node generated for the Open Rowset Bulk Option Clause.</param>
    /// <returns>Returns <b>true</b> if the Open Rowset Bulk Option Clause was successfully parsed; otherwise,
    /// <b>false</b>.</returns>
    private bool ParseBulkOpenRowsetOption(out OpenRowsetBulkNode? ast)
    {
        // Each option keyword sets its type first and then reads its value into the property
        // assigned in its case. Consumers must read the node by that type, since DATASOURCE and
        // FORMATFILE_DATA_SOURCE both use Provider.
        ast = new OpenRowsetBulkNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Datasource:
                Advance();
                ast.SetBulkOption(OpenRowsetBulkOptionType.Datasource);
                // Most options need "=" and a quoted string. A missing "=" fails after the keyword
                // has been consumed, with the type already set.
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringOperand(out QuotedStringLiteral? result))
                {
                    return false;
                }

                ast.Provider = result;
                break;
            case TokenId.Errorfile:
                Advance();
                ast.SetBulkOption(OpenRowsetBulkOptionType.Errorfile);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringOperand(out QuotedStringLiteral? result2))
                {
                    return false;
                }

                ast.Format = result2;
                break;
            case TokenId.Errorfile_Data_Source:
                Advance();
                ast.SetBulkOption(OpenRowsetBulkOptionType.ErrorfileDataSource);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringOperand(out QuotedStringLiteral? result3))
                {
                    return false;
                }

                ast.Query = result3;
                break;
            // MAXERRORS, FIRSTROW, LASTROW and ROWS_PER_BATCH take a general expression instead of
            // a string. "FIRSTROW = 2" stores 2 in Delimiter.
            case TokenId.Maxerrors:
                Advance();
                ast.SetBulkOption(OpenRowsetBulkOptionType.Maxerrors);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOrExpression(out SqlExpression? result4))
                {
                    return false;
                }

                ast.FieldTerminator = result4;
                break;
            case TokenId.Firstrow:
                Advance();
                ast.SetBulkOption(OpenRowsetBulkOptionType.Firstrow);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOrExpression(out SqlExpression? result5))
                {
                    return false;
                }

                ast.Delimiter = result5;
                break;
            case TokenId.Lastrow:
                Advance();
                ast.SetBulkOption(OpenRowsetBulkOptionType.Lastrow);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOrExpression(out SqlExpression? result6))
                {
                    return false;
                }

                ast.RowTerminator = result6;
                break;
            case TokenId.Rows_Per_Batch:
                Advance();
                ast.SetBulkOption(OpenRowsetBulkOptionType.RowsPerBatch);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOrExpression(out SqlExpression? result7))
                {
                    return false;
                }

                ast.EscapeCharacter = result7;
                break;
            // ORDER needs a parenthesised list of at least one sort specification, stored in
            // Columns in order. A UNIQUE after the closing parenthesis sets SetHasHeader(true).
            case TokenId.Order:
                Advance();
                ast.SetBulkOption(OpenRowsetBulkOptionType.Order);
                if (!TryConsumeToken(TokenId.OpenParen))
                {
                    return false;
                }

                if (!ParseSortSpecification(out ConstraintEntry? result8))
                {
                    return false;
                }

                ast.Columns.Add(result8);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseSortSpecification(out ConstraintEntry? result9))
                    {
                        return false;
                    }

                    ast.Columns.Add(result9);
                }

                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }

                if (GetLookAheadTokenKind() == TokenId.Unique)
                {
                    Advance();
                    ast.SetHasHeader(true);
                }

                break;
            case TokenId.Codepage:
                Advance();
                ast.SetBulkOption(OpenRowsetBulkOptionType.Codepage);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringOperand(out QuotedStringLiteral? result10))
                {
                    return false;
                }

                ast.DataSource = result10;
                break;
            case TokenId.Format:
                Advance();
                ast.SetBulkOption(OpenRowsetBulkOptionType.Format);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringOperand(out QuotedStringLiteral? result11))
                {
                    return false;
                }

                ast.FirstRow = result11;
                break;
            case TokenId.Fieldquote:
                Advance();
                ast.SetBulkOption(OpenRowsetBulkOptionType.FieldQuote);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringOperand(out QuotedStringLiteral? result12))
                {
                    return false;
                }

                ast.LastRow = result12;
                break;
            case TokenId.Formatfile:
                Advance();
                ast.SetBulkOption(OpenRowsetBulkOptionType.FormatFile);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringOperand(out QuotedStringLiteral? result13))
                {
                    return false;
                }

                ast.Codepage = result13;
                break;
            case TokenId.Formatfile_Data_Source:
                Advance();
                ast.SetBulkOption(OpenRowsetBulkOptionType.FormatFileDataSource);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseStringOperand(out QuotedStringLiteral? result14))
                {
                    return false;
                }

                ast.Provider = result14;
                break;
            // An unknown keyword fails without being consumed. The caller has already consumed the
            // comma, so a trailing comma before the closing parenthesis fails the whole rowset
            // source.
            default:
                return false;
        }

        ast.EndOffset = Token.EndOffset;
        return true;
    }
    #endregion
}
