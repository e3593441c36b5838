/*
 * Parts of the Teradata CREATE statements, written from their callers and the nodes they fill:
 * the FOREIGN KEY reference of a table constraint, the NORMALIZE item of a table, one option of a
 * USING list, one option of CREATE USER or CREATE DATABASE, and one method specification of
 * CREATE TYPE.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    /// <summary>
    /// FOREIGN KEY (columns) REFERENCES [WITH [NO] CHECK OPTION] table [(columns)]: the key
    /// columns go to Children and the referenced side to Head.
    /// </summary>
    private bool ParseForeignKeyReference(out ChildListNode foreignKey)
    {
        foreignKey = new ChildListNode(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Foreign) || !ExpectToken(TokenId.Key) || !ExpectToken(TokenId.OpenParen)) return false;
        do
        {
            if (foreignKey.Children.Count > 0)
                Advance(); // the comma
            if (!ParseObjectName(out IdentifierNode column)) return false;
            foreignKey.Children.Add(column);
        }
        while (PeekTokenKind() == TokenId.Comma);
        if (!ExpectToken(TokenId.CloseParen)) return false;

        var references = new NullableOptionNode(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.References)) return false;
        if (IsCurrentToken(TokenId.With))
        {
            Advance();
            var check = true;
            if (PeekTokenKind() == TokenId.No)
            {
                Advance();
                check = false;
            }
            if (!ExpectToken(TokenId.Check) || !ExpectToken(TokenId.Option)) return false;
            references.SetNullableFlag(check);
        }
        if (!ParseObjectName(out QualifiedNameExpression table)) return false;
        references.Expression = table;
        if (PeekTokenKind() == TokenId.OpenParen)
        {
            Advance();
            do
            {
                if (references.Arguments.Count > 0)
                    Advance(); // the comma
                if (!ParseObjectName(out IdentifierNode column)) return false;
                references.Arguments.Add(column);
            }
            while (PeekTokenKind() == TokenId.Comma);
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }
        references.EndOffset = Token.EndOffset;
        foreignKey.Head = references;
        foreignKey.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// NORMALIZE [ALL BUT (columns)] ON period_column [ON MEETS OR OVERLAPS | ON OVERLAPS [OR
    /// MEETS]]: the period column goes to SourceItem and the ALL BUT columns to Items.
    /// </summary>
    private bool ParseNormalizeClause(out NormalizeClauseNode normalize)
    {
        normalize = new NormalizeClauseNode(LookAheadToken.TextRange);
        if (!ExpectToken(TokenId.Normalize)) return false;
        if (IsCurrentTokenPair(TokenId.All, TokenId.But))
        {
            Advance();
            Advance();
            if (!ExpectToken(TokenId.OpenParen)) return false;
            do
            {
                if (normalize.Items.Count > 0)
                    Advance(); // the comma
                if (!ParseObjectName(out IdentifierNode column)) return false;
                normalize.Items.Add(column);
            }
            while (PeekTokenKind() == TokenId.Comma);
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }
        if (!ExpectToken(TokenId.On)) return false;
        if (!ParseObjectName(out IdentifierNode period)) return false;
        normalize.SourceItem = period;
        if (PeekTokenKind() == TokenId.On)
        {
            Advance();
            if (PeekTokenKind() == TokenId.Meets)
            {
                Advance();
                if (!ExpectToken(TokenId.Or) || !ExpectToken(TokenId.Overlaps)) return false;
                normalize.SetNormalizeType(NormalizeOnType.MeetsOrOverlaps);
            }
            else
            {
                if (!ExpectToken(TokenId.Overlaps)) return false;
                if (PeekTokenKind() == TokenId.Or)
                {
                    Advance();
                    if (!ExpectToken(TokenId.Meets)) return false;
                    normalize.SetNormalizeType(NormalizeOnType.OverlapsOrMeets);
                }
                else
                {
                    normalize.SetNormalizeType(NormalizeOnType.Overlaps);
                }
            }
        }
        normalize.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// One option of a USING list: a name, then an optional value in parentheses or after "=".
    /// </summary>
    private bool ParseUsingOption(out ExpressionListNode2 option)
    {
        option = new ExpressionListNode2(LookAheadToken.TextRange);
        if (!ParseObjectName(out IdentifierNode name)) return false;
        option.Target = name;
        if (PeekTokenKind() == TokenId.OpenParen)
        {
            Advance();
            if (PeekTokenKind() != TokenId.CloseParen)
            {
                do
                {
                    if (option.Arguments.Count > 0)
                        Advance(); // the comma
                    if (!ParseOrExpression(out Expression value)) return false;
                    option.Arguments.Add(value);
                }
                while (PeekTokenKind() == TokenId.Comma);
            }
            if (!ExpectToken(TokenId.CloseParen)) return false;
        }
        else if (PeekTokenKind() == TokenId.Equality)
        {
            Advance();
            if (!ParseOrExpression(out Expression value)) return false;
            option.Arguments.Add(value);
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// One option of CREATE/MODIFY USER or DATABASE (PERM = n, SPOOL = n, ACCOUNT = 'a',
    /// [NO] FALLBACK, DEFAULT DATABASE = d, ...). The option runs up to the next comma or the end
    /// of the statement; its leading keywords tell which option it is.
    /// </summary>
    private bool ParseDatabaseOption(out DatabaseOptions option)
    {
        option = new DatabaseOptions(LookAheadToken.TextRange);
        var first = PeekTokenKind();
        var second = (TokenId)GetLookAheadTokenId(1);
        option.SetOptionKind(first switch
        {
            TokenId.Perm or TokenId.Permanent => UserDatabaseOptionKind.Perm,
            TokenId.Spool => UserDatabaseOptionKind.Spool,
            TokenId.Temporary => UserDatabaseOptionKind.Temporary,
            TokenId.Account => UserDatabaseOptionKind.Account,
            TokenId.Password => UserDatabaseOptionKind.Password,
            TokenId.Startup => UserDatabaseOptionKind.Startup,
            TokenId.Collation => UserDatabaseOptionKind.Collation,
            TokenId.Profile => UserDatabaseOptionKind.Profile,
            TokenId.Dateform => UserDatabaseOptionKind.Dateform,
            TokenId.Fallback => UserDatabaseOptionKind.Fallback,
            TokenId.Transform => UserDatabaseOptionKind.Transform,
            TokenId.Constraint => UserDatabaseOptionKind.Constraint,
            TokenId.Time => UserDatabaseOptionKind.TimeZone,
            TokenId.No when second == TokenId.Fallback => UserDatabaseOptionKind.NoFallback,
            TokenId.No or TokenId.Dual or TokenId.Local or TokenId.Not or TokenId.Before or TokenId.After
                => UserDatabaseOptionKind.Journal,
            TokenId.Default => second switch
            {
                TokenId.Database => UserDatabaseOptionKind.DefaultDatabase,
                TokenId.Role => UserDatabaseOptionKind.DefaultRole,
                TokenId.Journal => UserDatabaseOptionKind.DefaultJournalTable,
                TokenId.Map => UserDatabaseOptionKind.DefaultMap,
                TokenId.Character => UserDatabaseOptionKind.DefaultCharacterSet,
                _ => UserDatabaseOptionKind.Invalid,
            },
            _ => UserDatabaseOptionKind.Invalid,
        });

        var start = Offset;
        var depth = 0;
        while (!IsAtEnd && !IsCurrentToken(TokenId.Semicolon) && (depth > 0 || !IsCurrentToken(TokenId.Comma)))
        {
            if (IsCurrentToken(TokenId.OpenParen)) depth++;
            else if (IsCurrentToken(TokenId.CloseParen))
            {
                if (depth == 0) break;
                depth--;
            }
            Advance();
        }
        if (Offset == start)
            return false;
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// One method specification of CREATE TYPE: [,] [INSTANCE | CONSTRUCTOR] METHOD name
    /// (parameter types) RETURNS data type [SPECIFIC name], then the routine characteristics up to
    /// the next comma or the end of the statement.
    /// </summary>
    private bool ParseConstraintDefinition(out ConstraintDefinition method)
    {
        if (PeekTokenKind() == TokenId.Comma)
            Advance();
        method = new ConstraintDefinition(LookAheadToken.TextRange);
        if (PeekTokenKind() == TokenId.Instance)
        {
            Advance();
            method.SetMethodKind(MethodKind.Instance);
        }
        else if (PeekTokenKind() == TokenId.Constructor)
        {
            Advance();
            method.SetMethodKind(MethodKind.Constructor);
        }
        if (!ExpectToken(TokenId.Method)) return false;
        if (!ParseObjectName(out IdentifierNode name)) return false;
        method.FirstOption = name;
        if (!ExpectToken(TokenId.OpenParen)) return false;
        if (PeekTokenKind() != TokenId.CloseParen)
        {
            do
            {
                if (method.Parameters.Count > 0)
                    Advance(); // the comma
                if (!ParseColumnTypeSpec(out FlaggedTriple parameter)) return false;
                method.Parameters.Add(parameter);
            }
            while (PeekTokenKind() == TokenId.Comma);
        }
        if (!ExpectToken(TokenId.CloseParen)) return false;
        if (!ExpectToken(TokenId.Returns)) return false;
        if (!ParseDataType(out DataTypeNode2 returnType)) return false;
        method.BodyName = returnType;
        if (PeekTokenKind() == TokenId.Specific)
        {
            Advance();
            if (!ParseObjectName(out IdentifierNode specificName)) return false;
            method.SecondOption = specificName;
        }
        while (!IsAtEnd && !IsCurrentToken(TokenId.Comma) && !IsCurrentToken(TokenId.Semicolon))
        {
            if (IsCurrentToken(TokenId.Deterministic))
                method.SetIsDeterministic(true);
            Advance();
        }
        method.EndOffset = Token.EndOffset;
        return true;
    }
}

internal sealed partial class TeradataSemanticParser
{
    /// <summary>
    /// One entry of CREATE TRANSFORM: TO SQL | FROM SQL WITH [SPECIFIC] FUNCTION | METHOD name.
    /// </summary>
    private bool ParseRoutineTransform(out RoutineTransformNode transform)
    {
        transform = new RoutineTransformNode(LookAheadToken.TextRange);
        if (IsCurrentToken(TokenId.To))
            transform.SetDirection(TransformDirection.To);
        else if (IsCurrentToken(TokenId.From))
            transform.SetDirection(TransformDirection.From);
        else
            return false;
        Advance();
        if (!ExpectToken(TokenId.Sql) || !ExpectToken(TokenId.With)) return false;
        if (IsCurrentToken(TokenId.Specific))
        {
            Advance();
            transform.SetFlag(true);
        }
        if (IsCurrentToken(TokenId.Function))
            transform.SetRoutineKind(RoutineKind.Function);
        else if (IsCurrentToken(TokenId.Method))
            transform.SetRoutineKind(RoutineKind.Method);
        else
            return false;
        Advance();
        if (!ParseObjectName(out QualifiedNameExpression name)) return false;
        transform.Body = name;
        transform.EndOffset = Token.EndOffset;
        return true;
    }
}

internal sealed partial class TeradataSemanticParser
{
    /// <summary>
    /// One USING reference of CREATE AUTHORIZATION: a name (Table) or a quoted string (Options).
    /// </summary>
    private bool TryParseNameAndType(out TableReference2 reference)
    {
        reference = new TableReference2(LookAheadToken.TextRange);
        if (IsCurrentToken(TokenId.StringLiteral))
        {
            if (!ParseNameToken(out StringLiteral2 text)) return false;
            reference.Options = text;
        }
        else
        {
            if (!ParseObjectName(out IdentifierNode name)) return false;
            reference.Table = name;
        }
        reference.EndOffset = Token.EndOffset;
        return true;
    }
}
