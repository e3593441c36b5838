/*
 * Routine definitions of TeradataSemanticParser, written from the CREATE and REPLACE dispatch and
 * the nodes they fill: MACRO, PROCEDURE, FUNCTION, the METHOD forms, CAST, the index forms and the
 * QUERY LOGGING options. CREATE and REPLACE share each rule; IsReplacing tells them apart. What a
 * node has no place for (routine characteristics, external names, index options) stays in the
 * statement's source range, which runs to the end of the statement.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    /// <summary>MACRO name [(parameters)] AS ( statement; ... )</summary>
    private bool ParseMacro(out MacroStatement macro)
    {
        macro = new MacroStatement(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Macro)) return false;
        if (!ParseObjectName(out QualifiedNameExpression name)) return false;
        macro.Header = name;
        if (IsCurrentToken(TokenId.OpenParen))
        {
            Advance();
            do
            {
                if (macro.Entries.Count > 0)
                    Advance(); // the comma
                if (!ParseViewDefinition(out ChildListNode4 parameter)) return false;
                macro.Entries.Add(parameter);
            }
            while (PeekTokenKind() == TokenId.Comma);
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }
        if (!ExpectToken(TokenId.As) || !ExpectToken(TokenId.OpenParen)) return false;
        while (!IsAtEnd && !IsCurrentToken(TokenId.CloseParen))
        {
            if (IsCurrentToken(TokenId.Semicolon))
            {
                Advance();
                continue;
            }
            if (!ParseStatement2(out Statement statement)) return false;
            macro.Statements.Add(statement);
        }
        if (!ExpectToken(TokenId.CloseParen)) return false;
        macro.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// PROCEDURE name ([IN | OUT | INOUT] parameter type, ...) [characteristics] body, where the
    /// body is one statement, usually a BEGIN ... END block.
    /// </summary>
    private bool ParseProcedure(out RoutineStatement procedure)
    {
        procedure = new RoutineStatement(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Procedure)) return false;
        if (!ParseObjectName(out QualifiedNameExpression name)) return false;
        procedure.Schema = name;
        if (!ExpectToken(TokenId.OpenParen)) return false;
        if (!IsCurrentToken(TokenId.CloseParen))
        {
            do
            {
                if (procedure.Options.Count > 0)
                    Advance(); // the comma
                if (!ParseParameterDeclaration(out ParameterDeclaration2 parameter)) return false;
                procedure.Options.Add(parameter);
            }
            while (PeekTokenKind() == TokenId.Comma);
        }
        if (!ExpectToken(TokenId.CloseParen)) return false;
        // Characteristics (SQL SECURITY ..., DYNAMIC RESULT SETS n, ...) come before the body.
        while (!IsAtEnd && !IsTokenOrAssignedToken(TokenId.Begin) && !IsCurrentToken(TokenId.Semicolon))
            Advance();
        if (!IsAtEnd && !IsCurrentToken(TokenId.Semicolon))
        {
            if (!ParseStatement(out Statement body)) return false;
            procedure.Body = body;
        }
        procedure.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// FUNCTION name (parameters) RETURNS type | TABLE (columns) ..., then the language, the
    /// external name or the RETURN expression up to the end of the statement.
    /// </summary>
    private bool ParseFunction(out FunctionOptions function)
    {
        function = new FunctionOptions(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Function)) return false;
        if (!ParseObjectName(out QualifiedNameExpression name)) return false;
        function.ReturnType = name;
        if (!ParseRoutineParameters(function.Parameters)) return false;
        if (!ExpectToken(TokenId.Returns)) return false;
        if (IsCurrentTokenPair(TokenId.Table, TokenId.OpenParen))
        {
            Advance();
            Advance();
            do
            {
                if (function.Options.Count > 0)
                    Advance(); // the comma
                if (!TryParseTargetClause(out ColumnDefinitionNode3 column)) return false;
                function.Options.Add(column);
            }
            while (PeekTokenKind() == TokenId.Comma);
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }
        else if (!ParseDataType(out DataTypeNode2 _))
        {
            return false;
        }
        SkipToStatementEnd();
        function.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// [SPECIFIC | INSTANCE | CONSTRUCTOR] METHOD or FUNCTION name (parameters) ...: the method
    /// forms of CREATE and REPLACE.
    /// </summary>
    private bool ParseCreateFunction(out CreateFunctionStatement4 function)
    {
        function = new CreateFunctionStatement4(LookAheadToken.TextRange);
        switch (PeekTokenKind())
        {
            case TokenId.Specific: Advance(); function.SetKind(MethodKind.Specific); break;
            case TokenId.Instance: Advance(); function.SetKind(MethodKind.Instance); break;
            case TokenId.Constructor: Advance(); function.SetKind(MethodKind.Constructor); break;
        }
        if (!IsCurrentToken(TokenId.Method) && !IsCurrentToken(TokenId.Function)) return false;
        Advance();
        if (!ParseObjectName(out QualifiedNameExpression name)) return false;
        function.FunctionName = name;
        if (IsCurrentToken(TokenId.OpenParen) && !ParseRoutineParameters(function.Parameters)) return false;
        SkipToStatementEnd();
        function.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>( [name] type, ... ) into FlaggedTriple items: the name in Left, the type in Middle.</summary>
    private bool ParseRoutineParameters(OwnedList<FlaggedTriple> parameters)
    {
        if (!ExpectToken(TokenId.OpenParen)) return false;
        if (!IsCurrentToken(TokenId.CloseParen))
        {
            var first = true;
            do
            {
                if (!first)
                    Advance(); // the comma
                first = false;
                var parameter = new FlaggedTriple(LookAheadToken.TextRange);
                if ((IsCurrentToken(TokenId.Identifier) || IsCurrentToken(TokenId.QuotedIdentifier))
                    && !IsNextToken(TokenId.Comma) && !IsNextToken(TokenId.CloseParen) && !IsNextToken(TokenId.Dot))
                {
                    if (!ParseObjectName(out IdentifierNode parameterName)) return false;
                    parameter.Left = parameterName;
                }
                if (!ParseDataType(out DataTypeNode2 type)) return false;
                parameter.Middle = type;
                parameter.EndOffset = Token.EndOffset;
                parameters.Add(parameter);
            }
            while (PeekTokenKind() == TokenId.Comma);
        }
        return ExpectToken(TokenId.CloseParen);
    }

    /// <summary>
    /// CAST (source type AS target type) WITH [SPECIFIC] FUNCTION | METHOD name [AS ASSIGNMENT]:
    /// the two types go to InputParameter and OutputParameter and the routine to Body.
    /// </summary>
    private bool ParseCastDefinition(out RoutineDefinition cast)
    {
        cast = new RoutineDefinition(LookAheadToken.TextRange);
        cast.SetIsReplace(IsReplacing);
        if (!ExpectToken(TokenId.Cast) || !ExpectToken(TokenId.OpenParen)) return false;
        if (!ParseDataType(out DataTypeNode2 source)) return false;
        cast.InputParameter = source;
        if (!ExpectToken(TokenId.As)) return false;
        if (!ParseDataType(out DataTypeNode2 target)) return false;
        cast.OutputParameter = target;
        if (!ExpectToken(TokenId.CloseParen) || !ExpectToken(TokenId.With)) return false;
        if (IsCurrentToken(TokenId.Specific))
            Advance();
        if (IsCurrentToken(TokenId.Function))
            cast.SetKind(RoutineKind.Function);
        else if (IsCurrentToken(TokenId.Method))
            cast.SetKind(RoutineKind.Method);
        else
            return false;
        Advance();
        if (!ParseObjectName(out QualifiedNameExpression routine)) return false;
        cast.Body = routine;
        SkipToStatementEnd();
        cast.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// [UNIQUE] INDEX [name] [ALL] (columns) [ORDER BY ...] ON table, JOIN INDEX name ... AS
    /// query, or HASH INDEX name (columns) ON table: the columns of the first parenthesized list go
    /// to Columns and the table after ON to SecondaryColumn; the rest stays in the source.
    /// </summary>
    private bool ParseIndexStatement(out IndexStatement statement)
    {
        statement = new IndexStatement(LookAheadToken.TextRange);
        var depth = 0;
        var columnsRead = false;
        while (!IsAtEnd && !(depth == 0 && IsCurrentToken(TokenId.Semicolon)))
        {
            if (depth == 0 && !columnsRead && IsCurrentToken(TokenId.OpenParen) && !IsSubqueryStart())
            {
                Advance();
                do
                {
                    if (statement.Columns.Count > 0)
                        Advance(); // the comma
                    if (!ParseObjectName(out QualifiedNameExpression column)) return false;
                    statement.Columns.Add(column);
                }
                while (PeekTokenKind() == TokenId.Comma);
                if (!ExpectToken(TokenId.CloseParen)) return false;
                columnsRead = true;
                continue;
            }
            if (depth == 0 && IsCurrentToken(TokenId.On) && statement.SecondaryColumn is null)
            {
                Advance();
                if (IsCurrentToken(TokenId.Temporary))
                    Advance();
                if (!ParseObjectName(out QualifiedNameExpression table)) return false;
                statement.SecondaryColumn = table;
                continue;
            }
            if (IsCurrentToken(TokenId.OpenParen)) depth++;
            else if (IsCurrentToken(TokenId.CloseParen)) depth--;
            Advance();
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The options of REPLACE QUERY LOGGING: an optional LIMIT SQLTEXT | SUMMARY | THRESHOLD
    /// clause is recorded; the WITH options and the ON list stay in the source.
    /// </summary>
    private bool ParseLoggingClause(out LimitClause2 clause)
    {
        clause = new LimitClause2(LookAheadToken.TextRange);
        while (!IsAtEnd && !IsCurrentToken(TokenId.Semicolon))
        {
            if (IsCurrentToken(TokenId.Limit))
            {
                Advance();
                switch (PeekTokenKind())
                {
                    case TokenId.Sqltext: clause.SetKind(LimitKind.Sqltext); break;
                    case TokenId.Summary: clause.SetKind(LimitKind.Summary); break;
                    case TokenId.Threshold: clause.SetKind(LimitKind.Threshold); break;
                }
                continue;
            }
            Advance();
        }
        clause.EndOffset = Token.EndOffset;
        return true;
    }
}
