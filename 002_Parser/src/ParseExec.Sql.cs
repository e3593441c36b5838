/*
 * Parses T-SQL EXECUTE statements and EXECUTE AS clauses into AST nodes, along with OR-chained
 * boolean expressions and comma-separated expression lists. Each Parse method reads the lookahead
 * token, consumes tokens with Advance or TryConsumeToken, and returns false at the first token
 * that does not fit. These methods never rewind tokens they have already consumed, so a false
 * result leaves the token stream part-way through the construct and the out node partly filled. On
 * success each method sets EndOffset from Token, the last token consumed. ParseExecuteStatement
 * hands WITH options to ParseExecuteOption, and ParseBooleanExpressionList and
 * ParseDefaultOrExpression both build on ParseBooleanExpression, which folds
 * ParseTopLevelExpression results into OR nodes.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using Parser.Base;
using Parser.TSQL.Base;
#nullable disable annotations
#pragma warning disable 0162   // CS0162:  Unreachable code detected.
#pragma warning disable 0219   // CS0219:  Variable is assigned but its value is never used.
#pragma warning disable 0168   // CS0168:  Variable is declared but never used.
#pragma warning disable 0169   // CS0169:  The private field is never used.
#pragma warning disable 1998   // CS1998:  This async method lacks 'await' operators and will run synchronously.
#pragma warning disable 8019   // CS8019:  Unnecessary using directive.
#pragma warning disable 8600   // CS8600:  Converting null literal or possible null value to non-nullable type.
#pragma warning disable 8601   // CS8601:  Possible null reference assignment.
#pragma warning disable 8602   // CS8602:  Dereference of a possibly null reference.
#pragma warning disable 8603   // CS8603:  Possible null reference return.
#pragma warning disable 8604   // CS8604:  Possible null reference argument.
#pragma warning disable 8619   // CS8619:  Nullability of reference types in value of type doesn't match target type.
#pragma warning disable 8620   // CS8620:  Argument cannot be used for parameter due to differences in the nullability of reference types.
#pragma warning disable 8625   // CS8625:  Cannot convert null literal to non-nullable reference type.
#pragma warning disable 8629   // CS8629:  Nullable value type may be null.
#pragma warning disable 8631   // CS8631:  The type cannot be used as type parameter in the generic type or method. Nullability of type argument doesn't match constraint type.
#pragma warning disable 8633   // CS8633:  Nullability in constraints for type parameter of method doesn't match implemented interface member.
#pragma warning disable CA2254 // CA2254: Template should be a static expression.
#pragma warning disable SA1010 // SA1010: Squiggly.
#pragma warning disable SA1101 // SA1101: Local reference is not prefixed with "this.".
#pragma warning disable SA1309 // SA1309: Field names should not begin with underscore.
#pragma warning disable SA1502 // SA1502: Element should not be on a single line.
#pragma warning disable SA1505 // SA1505: Opening braces should not be followed by blank line.
#pragma warning disable GlobalUsingsAnalyzer // Make file scoped.


internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead {

    /// <summary>
    /// ParseExecuteStatement
    /// </summary>
    // Rule: ExecuteStatement = Sec_Exec_Dtc ( ExecuteAs | ProcedureCall ExecuteOption* | ( Arguments ) ExecuteAs? ExecuteAt? )
    private bool ParseExecuteStatement(out ExecuteAsStatement result)
    {
        // The node is created from the lookahead range before the keyword is checked, so even a
        // false return hands back a non-null node whose fields may be only partly set.
        result = new ExecuteAsStatement(LookAheadToken.TextRange);
        {
            // BNF: Sec_Exec_Dtc
            if (ExecuteKeywordSet[(int)LookAheadToken.Id] != 0)
            {
                // ExecuteKeywordSet is indexed by token id, and any nonzero entry counts as the
                // execute keyword. After it, the next token picks one of three forms: AS for
                // impersonation, a procedure-call start, variable assignment or identifier for a
                // call, or an open parenthesis for the parenthesized form; anything else fails at
                // the final else.
                Advance(); // Sec_Exec_Dtc
            }
            else
            {
                return false;
            }

            // Execute as section
            TokenId tmpAs;
            if (GetLookAheadTokenKind() == TokenId.As)
            {
                Advance(); // AS
                tmpAs = GetLookAheadTokenKind();
                // USER and LOGIN both require '=' and a string literal. Any other token after AS
                // must be a bare string literal or CALLER.
                if (tmpAs == TokenId.User || tmpAs == TokenId.Login)
                {   // AS USER='username' | AS LOGIN='username'
                    tmpAs = GetLookAheadTokenKind();
                    switch (tmpAs)
                    {
                        case TokenId.User: Advance(); result.SetExecuteAsWhat(ExecuteAsWhat.User); break; // AS USER
                        case TokenId.Login: Advance(); result.SetExecuteAsWhat(ExecuteAsWhat.Login); break; // AS LOGIN
                        default: return false;
                    }

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }
                    if (!ParseStringLiteral(out var subq)) { return false; }
                    result.Alias = subq;
                }
                else
                {   // AS 'username'
                    tmpAs = GetLookAheadTokenKind();
                    switch (tmpAs)
                    {
                        case TokenId.StringLiteral:
                            if (!ParseStringLiteral(out var subq)) { return false; }
                            result.Alias = subq;
                            // A bare literal such as AS 'name' is recorded the same way as AS USER
                            // = 'name', except that no '=' is consumed.
                            result.SetExecuteAsWhat(ExecuteAsWhat.User);
                            break; // AS 'username'
                        case TokenId.Caller: Advance(); result.SetExecuteAsWhat(ExecuteAsWhat.Caller); break; // AS CALLER
                        default: return false;
                    }
                }
            }
            else if (ProcedureCallStartSet[(int)LookAheadToken.Id] != 0 || AheadIsLocalVariableAssign() || AheadIsIdentifier())
            {   // Procedure call, optionally with a return status variable.

                FullyQualifiedNameNode tmp8;
                // This is checked before the name is parsed so that in "@rc = dbo.proc" the
                // variable goes into Principal and the '=' is consumed. Without this check the
                // parser would try to read @rc as the procedure name.
                if (AheadIsLocalVariableAssign())
                { // @status = procedure
                    if (!ParseRawTokenText(out var tmp4)) { return false; }
                    result.Principal = tmp4;
                    if (!TryConsumeToken(TokenId.Equality)) { return false; }
                }

                // Get procedure name
                if (!ParseMultipartName(out tmp8)) { return false; }
                // The multipart procedure name is stored in Options, not Name.
                result.Options = tmp8;

                // Check for a list of arguments without parentheses
                if (ArgumentStartSet[(int)LookAheadToken.Id] != 0 || ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                    || AheadIsExpressionStart() || AheadIsLocalVariableAssign() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
                {   // 1..n Arguments

                    // Arguments are parsed only when the token after the name can start one; a
                    // call with no arguments goes straight to the WITH check. A trailing comma
                    // makes the next ParseProjectionItem fail and the whole statement fail.
                    if (!ParseProjectionItem(out var tmp5)) { return false; }
                    result.Arguments.Add(tmp5);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance(); // ,
                        if (!ParseProjectionItem(out var tmp6)) { return false; }
                        result.Arguments.Add(tmp6);
                    }
                }

                // ExecuteOption?; BNF: (WITH ExecuteOption (, ExecuteOption)*)?
                if (GetLookAheadTokenKind() == TokenId.With)
                {
                    // WITH must be followed by at least one option. For example, "WITH RECOMPILE,
                    // RESULT SETS NONE" adds two entries to Clauses, one per ParseExecuteOption
                    // call.
                    Advance(); // WITH
                    if (!ParseExecuteOption(out var tmp7)) { return false; }
                    result.Clauses.Add(tmp7);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance(); // ,
                        if (!ParseExecuteOption(out var tmp10)) { return false; }
                        result.Clauses.Add(tmp10);
                    }
                }
            }
            else if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {   // Procedure call as an expression with returnvalue.
                // In this form the arguments are optional, so "( )" with nothing inside is
                // accepted as long as the close parenthesis follows.
                Advance(); // OBP
                result.SetExecuteAsWhat(ExecuteAsWhat.Expression);
                if (ArgumentStartSet[(int)LookAheadToken.Id] != 0 || ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                    || AheadIsExpressionStart() || AheadIsLocalVariableAssign() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
                {   // Parentheses and arguments

                    if (!ParseProjectionItem(out var tmp5)) { return false; }
                    result.Arguments.Add(tmp5);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance(); // ,
                        if (!ParseProjectionItem(out var tmp6)) { return false; }
                        result.Arguments.Add(tmp6);
                    }
                }

                // Close
                if (!TryConsumeToken(TokenId.CloseParen)) { return false; }

                // After the parenthesized arguments, AS accepts only USER or LOGIN, each with '='
                // and a literal. The USER literal goes to Alias and the LOGIN literal to Name, and
                // CALLER is rejected here.
                if (GetLookAheadTokenKind() == TokenId.As)
                {
                    Advance(); // As
                    tmpAs = GetLookAheadTokenKind();
                    switch (tmpAs)
                    {
                        case TokenId.User:
                            Advance(); // user
                            if (!TryConsumeToken(TokenId.Equality)) { return false; }
                            if (!ParseStringLiteral(out var subq)) { return false; }
                            result.Alias = subq;
                            break;
                        case TokenId.Login:
                            Advance(); // login
                            if (!TryConsumeToken(TokenId.Equality)) { return false; }
                            if (!ParseStringLiteral(out var subq1)) { return false; }
                            result.Name = subq1;
                            break;
                        default: return false;
                    }
                }

                // Execute at section
                if (GetLookAheadTokenKind() == TokenId.At)
                {
                    // "AT DATA_SOURCE x" stores x in Source, while "AT x" stores it in
                    // Destination. AT followed by anything else fails.
                    Advance(); // AT
                    if (GetLookAheadTokenKind() == TokenId.Data_Source)
                    {
                        Advance(); // data_source
                        if (!ParseIdentifier2(out var tmp9)) { return false; }
                        result.Source = tmp9;
                    }
                    else if (AheadIsIdentifier())
                    {
                        if (!ParseIdentifier2(out var tmp9)) { return false; }
                        result.Destination = tmp9;
                    }
                    else
                    {
                        return false;
                    }
                }
            }
            else
            {
                return false;
            }
            // Token is the last consumed token, so the node spans from the execute keyword to the
            // end of whichever optional part came last.
            result.EndOffset = Token.EndOffset;
            return true;
        }
    }

    /// <summary>
    /// ParseExecuteAsClause
    /// </summary>
    // Rule: ExecuteAsClause = Sec_Exec_Dtc AS (Caller|Self|Owner|LiteralString)
    private bool ParseExecuteAsClause(out ExecuteAsClause result)
    {
        // Reads the execute keyword, then AS, then exactly one principal: CALLER, SELF, OWNER or a
        // string literal. Only the literal case also fills Principal, with type LiteralName.
        result = new ExecuteAsClause(LookAheadToken.TextRange);
        {
            // BNF: Sec_Exec_Dtc
            if (ExecuteKeywordSet[(int)LookAheadToken.Id] != 0)
            {
                Advance(); // Sec_Exec_Dtc
            }
            else
            {
                return false;
            }

            // BNF: EXECUTE AS (...)
            if (!TryConsumeToken(TokenId.As)) { return false; }

            switch (GetLookAheadTokenKind())
            {
                case TokenId.Caller: Advance(); result.SetExecuteAsType(ExecuteAsType.Caller); break; // CALLER
                case TokenId.Self: Advance(); result.SetExecuteAsType(ExecuteAsType.Self); break; // SELF
                case TokenId.Owner: Advance(); result.SetExecuteAsType(ExecuteAsType.Owner); break; // OWNER
                case TokenId.StringLiteral:
                    if (!ParseStringLiteral(out var litSub)) { return false; }
                    result.Principal = litSub;
                    result.SetExecuteAsType(ExecuteAsType.LiteralName);
                    break; // 'the sub'
                default: return false;
            }

            // Ast
            result.EndOffset = Token.EndOffset;
            return true;
        }
    }

    /// <summary>
    /// ParseExecuteOption
    /// </summary>
    // Rule: ExecuteOption = RECOMPILE | (RESULT SETS NONE) | (RESULT SETS UNDEFINED) | (RESULT SETS ( ResultSet (, ResultSet)* ))
    private bool ParseExecuteOption(out ExecuteOptionsNode result)
    {
        // RECOMPILE stands alone. RESULT must be followed by SETS and then by NONE, UNDEFINED or a
        // parenthesized list; any other token fails.
        result = new ExecuteOptionsNode(LookAheadToken.TextRange);
        {
            // Option
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Recompile: Advance(); result.SetOptionType(ExecuteOptionType.Recompile); break; // Recompile
                case TokenId.Result: // Result sets
                {
                    Advance();
                    if (!TryConsumeToken(TokenId.Sets)) { return false; }
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.None: Advance(); result.SetOptionType(ExecuteOptionType.ResultSetsNone); break;
                        case TokenId.OpenParen: // "("
                        {
                            Advance();
                            // The type is set before the list is parsed, so a failed list still
                            // leaves the node marked ResultSets. Each set comes from
                            // ParseResultSets and is added to Options, and at least one set plus
                            // the close parenthesis are required.
                            result.SetOptionType(ExecuteOptionType.ResultSets);
                            if (!ParseResultSets(out var tmpO1)) { return false; }
                            result.Options.Add(tmpO1);
                            while (GetLookAheadTokenKind() == TokenId.Comma)
                            {
                                Advance(); // ,
                                if (!ParseResultSets(out var tmpO2)) { return false; }
                                result.Options.Add(tmpO2);
                            }
                            if (!TryConsumeToken(TokenId.CloseParen)) { return false; }
                            break;
                        }
                        case TokenId.Undefined: Advance(); result.SetOptionType(ExecuteOptionType.ResultSetsUndefined); break;
                        default: return false;
                    }

                    break;
                }
                default: return false;
            }

            result.EndOffset = Token.EndOffset;
            return true;
        }
    }

    /// <summary>
    /// ParseParenthesizedOperand
    /// </summary>
    private bool ParseParenthesizedOperand(out WrappedNode2 result)
    {
        // The range starts at the current lookahead, and Advance then consumes that token whatever
        // it is, so the caller must already have checked it. The token after it must be an opening parenthesis,
        // followed by a query expression and a close parenthesis.
        result = new WrappedNode2(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen)) { return false; }
        if (!ParseQueryExpressionClauses(out var tmp0)) { return false; }
        result.Inner2 = tmp0;
        if (!TryConsumeToken(TokenId.CloseParen)) { return false; }

        // Ast
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// ParseBooleanExpression
    /// </summary>
    // Rule: BinaryOrCandidateExpression = Expr (Or^ Expr)*
    private bool ParseBooleanExpression(out SqlExpression result)
    {
        result = null;
        {
            // The start offset is captured before the left operand is parsed, so every OR node
            // built below covers the text from the first operand onward.
            var subStartPos = LookAheadToken.StartOffset;
            {
                { // Left
                    if (!ParseTopLevelExpression(out var subq1)) { return false; }
                    result = subq1;
                }

                // Chain
                while (GetLookAheadTokenKind() == TokenId.Or)
                {
                    // Each pass wraps everything parsed so far as the left side, which makes the
                    // tree lean left. For example, "a OR b OR c" becomes Or(Or(a, b), c), and both
                    // Or nodes start at a.
                    var subq2 = new BinaryExpression2(RangeFrom(subStartPos));
                    subq2.SetOperatorType(OperatorType.Or);
                    subq2.Left = result;
                    if (!TryConsumeToken(TokenId.Or)) { return false; }
                    if (!ParseTopLevelExpression(out var subq3)) { return false; }
                    subq2.Right = subq3;
                    result = subq2;
                }
                // When no OR follows, this sets EndOffset on the single operand's node itself
                // rather than on a wrapper.
                result.EndOffset = Token.EndOffset;
                return true;
            }
        }
    }

    /// <summary>
    /// ParseBooleanExpressionList
    /// </summary>
    // Rule: CommaSeparatedExpressions = BinaryOrCandidateExpression (Comma^ BinaryOrCandidateExpression)*
    private bool ParseBooleanExpressionList(out System.Collections.Generic.List<SqlExpression> result)
    {
        // Items are kept in source order. On failure the method returns false, and the list still
        // holds the items parsed before the failing one.
        result = new System.Collections.Generic.List<SqlExpression>();

        { // BNF: BinaryOrCandidateExpression
            if (!ParseBooleanExpression(out var subq1)) { return false; }
            result.Add(subq1);
        }

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance(); // ,
            if (!ParseBooleanExpression(out var subq2)) { return false; }
            result.Add(subq2);
        }

        return true;
    }

    /// <summary>
    /// ParseDefaultOrExpression
    /// </summary>
    // Rule: DeclareExpression = KW_Default | BinaryOrCandidateExpression
    private bool ParseDefaultOrExpression(out SqlExpression result)
    {
        result = null;
        {
            if (GetLookAheadTokenKind() == TokenId.Default)
            {
                Advance(); // DEFAULT
                // DEFAULT produces a SimpleNode over the keyword's range, with no other content to
                // tell it apart.
                result = new SimpleNode(Token.TextRange);
            }
            else if (ExpressionStartSet[(int)LookAheadToken.Id] != 0
                || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
            {
                // mssql: expression
                if (!ParseBooleanExpression(out var subq3)) { return false; }
                // Any token that can start an expression goes through the full OR-chain parser, so
                // "DEFAULT OR x" is not possible, but "a OR b" is.
                result = subq3;
            }
            else
            {
                // With neither DEFAULT nor an expression start ahead, result stays null and no
                // token is consumed.
                return false;
            }
            result.EndOffset = Token.EndOffset;
            return true;
        }
    }
}
