/*
 * The statements that start with BEGIN in the SQL Server dispatch (ParseStatement, which has
 * consumed BEGIN and sends every form but CONVERSATION, DIALOG and DISTRIBUTED here), into the
 * nodes AstConverter and the printers read: BEGIN TRAN[SACTION] [name [WITH MARK ['description']]]
 * as a BoolOptionStatement (the name in Option, WITH MARK in WithOverride, the description in
 * Value); BEGIN TRY ... END TRY BEGIN CATCH ... END CATCH as a BlockStatement (Body and Handler);
 * BEGIN [ATOMIC [WITH ( options )]] statements END as a StatementBlock3. Also the procedure call
 * written without EXEC (ParseImplicitExecuteStatement).
 */
using System.Collections.Generic;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser
{
    private bool ParseBlockStatement(out Statement statement)
    {
        statement = null;
        var start = Token.StartOffset;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Tran:
            case TokenId.Transaction:
            {
                Advance();
                var transaction = new BoolOptionStatement(RangeFrom(start));
                if (AheadIsIdentifier() || GetLookAheadTokenKind() == TokenId.LocalVar)
                {
                    if (!ParseVariable(out SimpleName name)) return false;
                    transaction.Option = name;
                    if (AheadIsTokenSequence(TokenId.With, TokenId.Mark))
                    {
                        Advance(2);
                        transaction.WithOverride = true;
                        if (GetLookAheadTokenKind() == TokenId.StringLiteral)
                        {
                            if (!ParseStringLiteral(out QuotedStringLiteral description)) return false;
                            transaction.Value = description;
                        }
                    }
                }
                statement = transaction;
                break;
            }
            case TokenId.Try:
            {
                Advance();
                var tryCatch = new BlockStatement(RangeFrom(start));
                if (!ParseStatementsUntilGo(out List<Statement> body)) return false;
                tryCatch.Body.AddRange(body);
                if (!TryConsumeTokenSequence(TokenId.End, TokenId.Try)) return false;
                if (!TryConsumeTokenSequence(TokenId.Begin, TokenId.Catch)) return false;
                if (!ParseStatementsUntilGo(out List<Statement> handler)) return false;
                tryCatch.Handler.AddRange(handler);
                if (!TryConsumeTokenSequence(TokenId.End, TokenId.Catch)) return false;
                statement = tryCatch;
                break;
            }
            default:
            {
                var block = new StatementBlock3(RangeFrom(start));
                if (TryConsumeToken(TokenId.Atomic) && TryConsumeToken(TokenId.With) && !SkipParenthesizedGroup())
                    return false;
                if (!ParseStatementsUntilGo(out List<Statement> statements)) return false;
                block.Statements.AddRange(statements);
                if (IsAtEnd || !TryConsumeToken(TokenId.End)) return false;
                statement = block;
                break;
            }
        }

        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A procedure call written without EXEC as the first statement of a batch: name [argument, ...]
    /// [WITH option, ...], into the ExecuteAsStatement slots ParseExecuteStatement fills for
    /// EXEC name ... (the name in Options, the arguments in Arguments, the options in Clauses).
    /// </summary>
    private bool ParseImplicitExecuteStatement(out ExecuteAsStatement execute)
    {
        execute = new ExecuteAsStatement(LookAheadToken.TextRange);
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode name)) return false;
        execute.Options = name;
        if (HasLookAheadToken && StatementStartTokens[(int) LookAheadToken.Id] == 0 && GetLookAheadTokenKind() != TokenId.With)
        {
            do
            {
                if (!ParseExecuteArgument(out FlaggedPairNode4 argument)) return false;
                execute.Arguments.Add(argument);
            } while (TryConsumeToken(TokenId.Comma));
        }
        if (TryConsumeToken(TokenId.With))
        {
            do
            {
                if (!ParseExecuteOption(out ExecuteOptionsNode option)) return false;
                execute.Clauses.Add(option);
            } while (TryConsumeToken(TokenId.Comma));
        }
        execute.EndOffset = Token.EndOffset;
        return true;
    }
}
