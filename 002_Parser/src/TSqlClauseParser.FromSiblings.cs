/*
 * Members of the Synapse parser that its own files call but hold no body for, taken from the
 * sibling T-SQL parser classes (AlterStatementParser, AlterStatementParser2, AlterStatementParser3)
 * and adapted to this class.
 */
using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class TSqlClauseParser
{
    /// <summary>
    /// Adapts the concrete Statement from ParseStatement to the IStatement interface; the out value
    /// is whatever ParseStatement produced, assigned even when the result is false.
    /// </summary>
    public override bool MatchStatement(out IStatement statement)
    {
        bool result = ParseStatement(out Statement parsedStatement);

        statement = parsedStatement;

        return result;
    }

    /// <summary>
    /// Same adaptation for expressions: ParseOrExpression's SqlExpression is handed back as
    /// IExpression, whether or not parsing succeeded.
    /// </summary>
    public override bool MatchExpression(out IExpression expression)
    {
        bool result = ParseOrExpression(out SqlExpression parsedExpression);

        expression = parsedExpression;

        return result;
    }

    /// <summary>
    /// Parse schema-qualified column_or_function_name (AlterStatementParser2.ParseMultiPartIdentifier;
    /// the ParseColumnReference(out ColumnReference) overload of this class reads an expression list).
    /// </summary>
    private bool ParseColumnReference(out FullyQualifiedNameNode node)
    {
        var startToken = LookAheadToken;
        node = new(startToken.TextRange);

        SimpleName? firstPart = null, secondPart = null, thirdPart = null, fourthPart = null;
        // A leading dot is skipped, so ".dbo.T" parses the same as "dbo.T".
        if (GetLookAheadTokenKind() == TokenId.Dot)
        {
            Advance();
        }

        // The first part may be an identifier, a local variable or a temp-var token; a lone "*" is
        // handled by the outer else branch instead.
        if (GetLookAheadTokenKind() is TokenId.LocalVar or TokenId.TempVar || AheadIsIdentifier())
        {
            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier(out firstPart))
                {
                    return false;
                }
            }
            else
            {
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.LocalVar:
                        if (!ParseStringIdentifier(out firstPart))
                        {
                            return false;
                        }
                        break;
                    case TokenId.TempVar:
                        // ParseTempVariableName reads temp-var parts here and in each later position.
                        if (!ParseTempVariableName(out firstPart))
                        {
                            return false;
                        }
                        break;
                    default:
                        return false;
                }
            }

            // Each later part is optional and introduced by a dot. From the second part on, "*" is
            // also accepted and is named from the consumed token, so "t.*" ends with "*" as its
            // last part.
            if (GetLookAheadTokenKind() == TokenId.Dot)
            {
                Advance();

                // If the token after this dot fits none of the listed kinds, the dot has already
                // been consumed and secondPart stays null without a failure.
                if (GetLookAheadTokenKind() is TokenId.TempVar or TokenId.Multiplication || AheadIsIdentifier())
                {
                    if (AheadIsIdentifier())
                    {
                        if (!ParseIdentifier(out secondPart))
                        {
                            return false;
                        }
                    }
                    else
                    {
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.TempVar:
                                if (!ParseTempVariableName(out secondPart))
                                {
                                    return false;
                                }
                                break;
                            case TokenId.Multiplication:
                                Advance();
                                secondPart = new(TokenText, Token.TextRange);
                                break;
                            default:
                                return false;
                        }
                    }
                }
            }

            // The third and fourth positions have no such guard: after their dot, anything other
            // than an identifier, a temp-var token or "*" fails.
            if (GetLookAheadTokenKind() == TokenId.Dot)
            {
                Advance();

                if (AheadIsIdentifier())
                {
                    if (!ParseIdentifier(out thirdPart))
                    {
                        return false;
                    }
                }
                else
                {
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.TempVar:
                            if (!ParseTempVariableName(out thirdPart))
                            {
                                return false;
                            }
                            break;
                        case TokenId.Multiplication:
                            Advance();
                            thirdPart = new(TokenText, Token.TextRange);
                            break;
                        default:
                            return false;
                    }
                }
            }

            if (GetLookAheadTokenKind() == TokenId.Dot)
            {
                Advance();

                if (AheadIsIdentifier())
                {
                    if (!ParseIdentifier(out fourthPart))
                    {
                        return false;
                    }
                }
                else
                {
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.TempVar:
                            if (!ParseTempVariableName(out fourthPart))
                            {
                                return false;
                            }
                            break;
                        case TokenId.Multiplication:
                            Advance();
                            fourthPart = new(TokenText, Token.TextRange);
                            break;
                        default:
                            return false;
                    }
                }
            }

            // An optional COLLATE with a collation name may follow the name; the collation is
            // stored in Inner.
            if (GetLookAheadTokenKind() == TokenId.Collate)
            {
                Advance();

                if (!ParseIdentifier(out var collation))
                {
                    return false;
                }
                node.Inner = collation;
            }
        }
        else if (GetLookAheadTokenKind() == TokenId.Multiplication)
        {
            // The lookahead was just checked to be "*"; it is consumed and its text becomes the
            // only part.
            if (!TryConsumeToken(TokenId.Multiplication))
            {
                return false;
            }
            firstPart = new(TokenText, Token.TextRange);
        }
        else
        {
            return false;
        }

        SimpleName? server = null, database = null, schema = null, objectName;
        // Parts are mapped right-aligned, with the last part given always becoming the object. "T"
        // gives object T, "dbo.T" gives schema dbo and object T, and "srv.db.dbo.T" fills server,
        // database, schema and object.
        if (secondPart == null && thirdPart == null && fourthPart == null)
        {
            objectName = firstPart;
        }
        else if (thirdPart == null && fourthPart == null)
        {
            schema = firstPart;
            objectName = secondPart;
        }
        else if (thirdPart != null && fourthPart != null)
        {
            server = firstPart;
            database = secondPart;
            schema = thirdPart;
            objectName = fourthPart;
        }
        else
        {
            // Three parts land here: "db.dbo.T" gives database db, schema dbo and object T.
            database = firstPart;
            schema = secondPart;
            objectName = thirdPart;
        }
        node.ServerIdentifier = server;
        node.DatabaseIdentifier = database;
        node.SchemaIdentifier = schema;
        node.ObjectIdentifier = objectName;

        // The end offset is that of the last consumed token, so it covers any COLLATE clause.
        var endToken = Token;
        node.EndOffset = endToken.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the current token without checking its kind and builds the name from its text and
    /// range, so a TempVar token must have been seen before calling. It always returns true.
    /// </summary>
    private bool ParseTempVariableName(out SimpleName a)
    {
        a = null;

        Advance();
        a = new SimpleName(TokenText, Token.TextRange);

        a.EndOffset = Token.EndOffset;

        return true;
    }
}
