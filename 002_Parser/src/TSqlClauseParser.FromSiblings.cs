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

    // from AlterStatementParser2 (AlterStatementParser2.bea.cs)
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
                if (!ParseStringOperand(out var column_string))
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
            if (!ParseWindowSpecification(out var column_over))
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
                if (!ParseStringOperand(out var column_alias_name_string))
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

    // from AlterStatementParser2 (AlterStatementParser2.ForAndFullTextClauses.cs)
    /// <summary>
    /// Parse for_clause:
    ///   FOR BROWSE
    ///   | FOR XML
    ///       { RAW [ ( 'ElementName' ) ]
    ///       | AUTO
    ///       | EXPLICIT
    ///       | PATH [ ( 'ElementName' ) ]
    ///       }
    ///       [ , { BINARY BASE64
    ///           | TYPE
    ///           | ROOT [ ( 'RootName' ) ] 
    ///           | XMLDATA
    ///           | XMLSCHEMA ( 'http://schemas.microsoft.com/sqlserver/2001/TargetNamespace' )
    ///           | ELEMENTS { XSINIL | ABSENT }       
    ///           }
    ///           [ ,...n ]
    ///        ]
    ///   | FOR JSON
    ///       { AUTO | PATH }
    ///       [ , { ROOT [ ( 'RootName' ) ] | INCLUDE_NULL_VALUES | WITHOUT_ARRAY_WRAPPER } ]
    /// </summary>
    private bool ParseForClause(out ForClauseNode node)
    {
        node = new(LookAheadToken.TextRange);

        // Advance consumes FOR; the next token must then be BROWSE, XML or JSON, and anything else
        // fails.
        Advance();

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Browse:
                Advance();
                node.SetForClauseType(ForClauseType.Browse);
                break;
            case TokenId.Xml:
                Advance();
                node.SetForClauseType(ForClauseType.Xml);

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Path:
                        Advance();
                        node.SetForClauseXml(ForClauseXmlType.Path);

                        // The parenthesised element name is optional for PATH and RAW. When "(" is
                        // present, a string literal and ")" must follow, and the name is stored in
                        // Source.
                        if (GetLookAheadTokenKind() == TokenId.OpenParen)
                        {
                            Advance();
                            if (!ParseStringOperand(out var pathElementName))
                            {
                                return false;
                            }
                            node.Source = pathElementName;

                            if (!TryConsumeToken(TokenId.CloseParen))
                            {
                                return false;
                            }
                        }
                        break;
                    case TokenId.Raw:
                        Advance();
                        node.SetForClauseXml(ForClauseXmlType.Raw);

                        if (GetLookAheadTokenKind() == TokenId.OpenParen)
                        {
                            Advance();
                            if (!ParseStringOperand(out var rawElementName))
                            {
                                return false;
                            }
                            node.Source = rawElementName;

                            if (!TryConsumeToken(TokenId.CloseParen))
                            {
                                return false;
                            }
                        }
                        break;
                    case TokenId.Auto:
                        Advance();
                        node.SetForClauseXml(ForClauseXmlType.Auto);
                        break;
                    case TokenId.Explicit:
                        Advance();
                        node.SetForClauseXml(ForClauseXmlType.Explicit);
                        break;
                    default:
                        return false;
                }

                // The directive list starts only at a comma. Each loop pass begins with Advance,
                // which consumes the comma the previous check saw, then reads one directive, and
                // the loop ends when the next token is not a comma. For example, ", TYPE,
                // ROOT('r')" adds Type and then Root and sets Filter to 'r'.
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    while (true)
                    {
                        Advance();

                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.Binary:
                                Advance();

                                // BINARY is valid only as BINARY BASE64, which is recorded as the
                                // single Base64 directive.
                                if (!TryConsumeToken(TokenId.Base64))
                                {
                                    return false;
                                }
                                node.XmlDirectives.Add(ForXmlDirective.Base64);
                                break;
                            case TokenId.Type:
                                Advance();
                                node.XmlDirectives.Add(ForXmlDirective.Type);
                                break;
                            case TokenId.Root:
                                Advance();
                                // The Root directive is added before its optional name is read;
                                // the name in parentheses goes to Filter.
                                node.XmlDirectives.Add(ForXmlDirective.Root);

                                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                                {
                                    Advance();

                                    if (!ParseStringOperand(out var rootName))
                                    {
                                        return false;
                                    }
                                    node.Filter = rootName;

                                    if (!TryConsumeToken(TokenId.CloseParen))
                                    {
                                        return false;
                                    }
                                }
                                break;
                            case TokenId.Xmldata:
                                Advance();
                                node.XmlDirectives.Add(ForXmlDirective.XmlData);
                                break;
                            case TokenId.Xmlschema:
                                Advance();
                                // The optional namespace string after XMLSCHEMA is stored in
                                // Condition; the directive is added whether or not it is present.
                                node.XmlDirectives.Add(ForXmlDirective.XmlSchema);

                                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                                {
                                    Advance();

                                    if (!ParseStringOperand(out var targetNamespace))
                                    {
                                        return false;
                                    }
                                    node.Condition = targetNamespace;

                                    if (!TryConsumeToken(TokenId.CloseParen))
                                    {
                                        return false;
                                    }
                                }
                                break;
                            case TokenId.Elements:
                                Advance();
                                node.XmlDirectives.Add(ForXmlDirective.Elements);

                                // The XSINIL or ABSENT modifier is optional. This switch has no
                                // default, so ELEMENTS alone leaves the modifier unset and parsing
                                // continues.
                                switch (GetLookAheadTokenKind())
                                {
                                    case TokenId.Xsinil:
                                        Advance();
                                        node.SetForClauseElements(ForClauseElementsModifierType.XsInil);
                                        break;
                                    case TokenId.Absent:
                                        Advance();
                                        node.SetForClauseElements(ForClauseElementsModifierType.Absent);
                                        break;
                                }
                                break;
                            default:
                                // An unknown directive after a comma fails; this includes a
                                // trailing comma with nothing valid after it.
                                return false;
                        }

                        if (GetLookAheadTokenKind() != TokenId.Comma)
                        {
                            break;
                        }
                    }
                }
                break;
            case TokenId.Json:
                Advance();
                node.SetForClauseType(ForClauseType.Json);

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Auto:
                        Advance();
                        node.SetForClauseJson(ForClauseJsonType.Auto);
                        break;
                    case TokenId.Path:
                        Advance();
                        node.SetForClauseJson(ForClauseJsonType.Path);
                        break;
                    default:
                        return false;
                }

                // Options after AUTO or PATH are read by ParseJsonDirective. Each comma must be
                // followed by a valid directive, and every directive read is added to Items.
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    if (!ParseJsonDirective(out var firstDirective))
                    {
                        return false;
                    }
                    node.Items.Add(firstDirective);

                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseJsonDirective(out var nextDirective))
                        {
                            return false;
                        }
                        node.Items.Add(nextDirective);
                    }
                }
                break;
            default:
                return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    // from AlterStatementParser2 (AlterStatementParser2.ForAndFullTextClauses.cs)
    /// <summary>
    /// Parse fetch_cursor:
    ///   FETCH
    ///   [ [ NEXT | PRIOR | FIRST | LAST
    ///       | ABSOLUTE { n | @nvar }
    ///       | RELATIVE { n | @nvar }
    ///     ]
    ///     FROM
    ///   ]
    ///   [ GLOBAL ] cursor_name | @cursor_variable
    ///   [ INTO @variable_name [ ,...n ] ]
    /// </summary>
    private bool ParseFetchClause(out FetchStatement node)
    {
        node = new(LookAheadToken.TextRange);

        // Advance consumes FETCH itself; the caller is expected to have matched it.
        Advance();

        // The entry in bcya for the lookahead's token id decides whether an orientation-and-FROM
        // prefix is present. When it is zero, parsing goes straight to the optional GLOBAL and the
        // cursor name.
        if (bcya[(int)LookAheadToken.Id] != 0)
        {
            // bcyb then selects whether an orientation keyword is present. When bcya admits the
            // token but bcyb does not, the switch is skipped and FROM alone must follow.
            if (bcyb[(int)LookAheadToken.Id] != 0)
            {
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Next:
                        Advance();
                        node.SetFetchMode(FetchMode.Next);
                        break;
                    case TokenId.Prior:
                        Advance();
                        node.SetFetchMode(FetchMode.Prior);
                        break;
                    case TokenId.First:
                        Advance();
                        node.SetFetchMode(FetchMode.First);
                        break;
                    case TokenId.Last:
                        Advance();
                        node.SetFetchMode(FetchMode.Last);
                        break;
                    case TokenId.Absolute:
                        Advance();
                        node.SetFetchMode(FetchMode.Absolute);

                        // ABSOLUTE and RELATIVE take an expression, so both a literal such as 5
                        // and a variable such as @n are read by ParseOrExpression and stored in
                        // VariableNode.
                        if (!ParseOrExpression(out var absolutePosition))
                        {
                            return false;
                        }
                        node.VariableNode = absolutePosition;
                        break;
                    case TokenId.Relative:
                        Advance();
                        node.SetFetchMode(FetchMode.Relative);

                        if (!ParseOrExpression(out var relativePosition))
                        {
                            return false;
                        }
                        node.VariableNode = relativePosition;
                        break;
                    default:
                        return false;
                }
            }

            // FROM is required whenever the prefix was entered; "FETCH NEXT c" without FROM
            // returns false at this point.
            if (!TryConsumeToken(TokenId.From))
            {
                return false;
            }
        }

        // GLOBAL is optional and is recorded through SetIsAbsolute(true).
        if (GetLookAheadTokenKind() == TokenId.Global)
        {
            Advance();
            node.SetIsAbsolute(true);
        }

        // The cursor is either a plain identifier or a temp-var token, both stored in
        // CursorExpression, or a local variable, stored in OffsetExpression. Any other token
        // fails.
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier(out var cursorName))
            {
                return false;
            }
            node.CursorExpression = cursorName;
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                    // ParseStringIdentifier is given the local-variable token directly, with no
                    // Advance before it, so it consumes the variable itself.
                    if (!ParseStringIdentifier(out var cursorVariable))
                    {
                        return false;
                    }
                    node.OffsetExpression = cursorVariable;
                    break;
                case TokenId.TempVar:
                    Advance();
                    // After Advance, Token is the temp-var token, so its text and range build the
                    // name directly.
                    node.CursorExpression = new SimpleName(TokenText, Token.TextRange);
                    break;
                default:
                    return false;
            }
        }

        // INTO is optional, but once present at least one variable must follow and each comma
        // requires another. For example, "INTO @a, @b" adds two entries to Variables.
        if (GetLookAheadTokenKind() == TokenId.Into)
        {
            Advance();

            if (!ParseStringIdentifier(out var firstVariable))
            {
                return false;
            }
            node.Variables.Add(firstVariable);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseStringIdentifier(out var nextVariable))
                {
                    return false;
                }
                node.Variables.Add(nextVariable);
            }
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A scalar expression is read as a full OR-level expression (AlterStatementParser2.ParseScalarExpression);
    /// its end is moved to the last consumed token.
    /// </summary>
    private bool ParseScalarExpression(out SqlExpression output)
    {
        output = null;
        if (!ParseOrExpression(out SqlExpression expression))
        {
            return false;
        }
        output = expression;
        output.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// (AlterStatementParser2.ParseSequenceOption.)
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
    /// (AlterStatementParser2.ParseGroupingSpecification.)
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
    /// (AlterStatementParser2.ParsePartitionByClause.)
/// Requires BY after the skipped keyword and appends every expression that is returned. The call
/// passes a List out argument, so it binds to a different ParseExpressionList overload than the
/// StatementList one further down.
/// </summary>
bool ParsePartitionByClause(out ExpressionList2 ret) {
  ret = new ExpressionList2(LookAheadToken.TextRange);
  Advance();
  if (!TryConsumeToken(TokenId.By)) return false;
  List<SqlExpression> s1; if (!ParseExpressionList(out s1)) return false;
  ret.Items.AddRange(s1);
  ret.EndOffset = Token.EndOffset;
  return true;
}

    /// <summary>
    /// (AlterStatementParser2.ParseSelectElementList.)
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
}
