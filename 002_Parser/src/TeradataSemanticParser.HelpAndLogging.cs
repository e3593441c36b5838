/*
 * Recursive-descent routines that turn the token stream into syntax nodes for HELP requests,
 * logging rules and statements, joins, interval literals, assignments, range alterations,
 * user/profile/database specs and argument lists. Every method builds its node starting at the
 * lookahead token's range and consumes tokens with Advance or ExpectToken. It fills child slots by
 * calling the other Parse methods, then stamps EndOffset from the last consumed token, so each
 * node spans exactly the tokens it used. All methods share one token cursor: each must be entered
 * with the cursor on its first token, and it leaves the cursor on the first token it did not take.
 * Failure is reported by returning false without restoring the cursor, and the out node may be
 * partly filled. Optional parts are chosen by peeking one token or a token pair, sometimes through
 * token-indexed tables where a nonzero entry means the token may begin that part.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic {
    /// <summary>
    /// Records the kind of object asked about with SetHelpKind and puts its main name in Subject.
    /// Depending on the kind, extra parts go to Expressions (columns), Object (a FROM or FOR
    /// source), Arguments (further sources) or Options (parameter types).
    /// </summary>
    private bool ParseHelpStatement(out HelpStatement2 statement) {
        statement = new HelpStatement2(LookAheadToken.TextRange);
        IdentifierNode column = null;
        // Consumes the introducing token without checking its kind, so the cursor must already sit
        // on it.
        Advance();
        // The schema form is recognised with IsNextToken before any name is read. It takes a
        // leading name into Body, requires the Schema keyword, and then reads the schema name as
        // the Subject.
        if (IsNextToken(TokenId.Schema)) {
            if (!ParseObjectName(out IdentifierNode body)) {
                return false;
            }
            statement.Body = body;
            if (!ExpectToken(TokenId.Schema)) {
                return false;
            }
            statement.SetHelpKind(HelpKind.Schema);
            if (!ParseObjectName(out QualifiedNameExpression schema)) {
                return false;
            }
            statement.Subject = schema;
        } else {
            // A zero entry in this token-indexed table means the lookahead cannot begin any of the
            // forms below, so the method fails before consuming anything more.
            if (GetParseTable35()[(int)LookAheadToken.Id] == 0) {
                return false;
            }
            // These locals are shared by the cases below; each case overwrites them before use, so
            // no value carries between branches.
            QualifiedNameExpression name;
            Expression item;
            DataTypeNode2 parameterType;
            switch (PeekTokenKind()) {
                case TokenId.Table:
                    Advance();
                    statement.SetHelpKind(HelpKind.Table);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    break;
                // VOLATILE must be followed by TABLE and is stored as the plain Table kind, so
                // nothing on the node tells a volatile request from an ordinary one.
                case TokenId.Volatile:
                    Advance();
                    if (!ExpectToken(TokenId.Table)) {
                        return false;
                    }
                    statement.SetHelpKind(HelpKind.Table);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    break;
                case TokenId.View:
                    Advance();
                    statement.SetHelpKind(HelpKind.View);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    break;
                // Takes one or more comma-separated select items, then an optional FROM list. The
                // first source goes to Object and the rest to Arguments: COLUMN a, b FROM t1, t2
                // gives Expressions [a, b], Object t1 and Arguments [t2].
                case TokenId.Column:
                    Advance();
                    statement.SetHelpKind(HelpKind.Column);
                    if (!ParseSelectItem(out item)) {
                        return false;
                    }
                    statement.Expressions.Add(item);
                    while (PeekTokenKind() == TokenId.Comma) {
                        Advance();
                        if (!ParseSelectItem(out item)) {
                            return false;
                        }
                        statement.Expressions.Add(item);
                    }
                    // Without FROM, Object and Arguments stay empty and the statement ends after
                    // the last select item.
                    if (PeekTokenKind() == TokenId.From) {
                        Advance();
                        if (!ParseObjectName(out name)) {
                            return false;
                        }
                        statement.Object = name;
                        while (PeekTokenKind() == TokenId.Comma) {
                            Advance();
                            if (!ParseObjectName(out name)) {
                                return false;
                            }
                            statement.Arguments.Add(name);
                        }
                    }
                    break;
                // JOIN must be followed by INDEX. The optional parenthesised list after the name
                // must hold at least one name and close with a parenthesis, otherwise the whole
                // parse fails.
                case TokenId.Join:
                    Advance();
                    if (!ExpectToken(TokenId.Index)) {
                        return false;
                    }
                    statement.SetHelpKind(HelpKind.JoinIndex);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    if (PeekTokenKind() == TokenId.OpenParen) {
                        Advance();
                        if (!ParseObjectName(out column)) {
                            return false;
                        }
                        while (PeekTokenKind() == TokenId.Comma) {
                            Advance();
                            if (!ParseObjectName(out column)) {
                                return false;
                            }
                        }
                        if (!ExpectToken(TokenId.CloseParen)) {
                            return false;
                        }
                    }
                    break;
                // Same shape as the join-index form: HASH requires INDEX, then a name and an
                // optional non-empty parenthesised name list.
                case TokenId.Hash:
                    Advance();
                    if (!ExpectToken(TokenId.Index)) {
                        return false;
                    }
                    statement.SetHelpKind(HelpKind.HashIndex);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    if (PeekTokenKind() == TokenId.OpenParen) {
                        Advance();
                        if (!ParseObjectName(out column)) {
                            return false;
                        }
                        while (PeekTokenKind() == TokenId.Comma) {
                            Advance();
                            if (!ParseObjectName(out column)) {
                                return false;
                            }
                        }
                        if (!ExpectToken(TokenId.CloseParen)) {
                            return false;
                        }
                    }
                    break;
                // A bare INDEX reads the name directly, with the same optional parenthesised list
                // as the two forms above.
                case TokenId.Index:
                    Advance();
                    statement.SetHelpKind(HelpKind.Index);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    if (PeekTokenKind() == TokenId.OpenParen) {
                        Advance();
                        if (!ParseObjectName(out column)) {
                            return false;
                        }
                        while (PeekTokenKind() == TokenId.Comma) {
                            Advance();
                            if (!ParseObjectName(out column)) {
                                return false;
                            }
                        }
                        if (!ExpectToken(TokenId.CloseParen)) {
                            return false;
                        }
                    }
                    break;
                case TokenId.Statistics:
                    Advance();
                    statement.SetHelpKind(HelpKind.Statistics);
                    // ON is optional noise: STATISTICS ON t and STATISTICS t give the same node. A
                    // FROM name, if present, goes to Object.
                    if (PeekTokenKind() == TokenId.On) {
                        Advance();
                    }
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    if (PeekTokenKind() == TokenId.From) {
                        Advance();
                        if (!ParseObjectName(out name)) {
                            return false;
                        }
                        statement.Object = name;
                    }
                    break;
                case TokenId.Database:
                    Advance();
                    statement.SetHelpKind(HelpKind.Database);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    break;
                case TokenId.User:
                    Advance();
                    statement.SetHelpKind(HelpKind.User);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    break;
                case TokenId.Macro:
                    Advance();
                    statement.SetHelpKind(HelpKind.Macro);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    break;
                case TokenId.Procedure:
                    Advance();
                    statement.SetHelpKind(HelpKind.Procedure);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    // Table 22 marks one optional trailing token that is consumed after the
                    // procedure name without changing the node.
                    if (GetParseTable22()[(int)LookAheadToken.Id] != 0) {
                        Advance();
                    }
                    break;
                case TokenId.Trigger:
                    Advance();
                    statement.SetHelpKind(HelpKind.Trigger);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    break;
                case TokenId.Specific:
                    Advance();
                    if (!ExpectToken(TokenId.Method)) {
                        return false;
                    }
                    statement.SetHelpKind(HelpKind.SpecificMethod);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    break;
                case TokenId.Method:
                    Advance();
                    statement.SetHelpKind(HelpKind.Method);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    // The parameter list may be empty. Types are parsed only when the token can
                    // start a data type, meaning a table hit or an identifier-like token that is
                    // neither a column attribute nor RETURNS. So METHOD m() adds no Options, while
                    // METHOD m(INTEGER, x) adds two.
                    if (IsCurrentToken(TokenId.OpenParen)) {
                        Advance();
                        if (GetParseTable28()[(int)LookAheadToken.Id] != 0 || (IsCurrentToken(TokenId.Identifier) || IsCurrentToken(TokenId.QuotedIdentifier) || IsPlainColumnName()) && (!IsColumnAttribute() && !IsCurrentToken(TokenId.Returns))) {
                            if (!ParseDataType(out parameterType)) {
                                return false;
                            }
                            statement.Options.Add(parameterType);
                            while (PeekTokenKind() == TokenId.Comma) {
                                Advance();
                                if (!ParseDataType(out parameterType)) {
                                    return false;
                                }
                                statement.Options.Add(parameterType);
                            }
                        }
                        if (!ExpectToken(TokenId.CloseParen)) {
                            return false;
                        }
                    }
                    // An optional FOR clause names the type the method belongs to and stores it in
                    // Object.
                    if (PeekTokenKind() == TokenId.For) {
                        Advance();
                        if (!ParseObjectName(out name)) {
                            return false;
                        }
                        statement.Object = name;
                    }
                    break;
                case TokenId.Function:
                    Advance();
                    statement.SetHelpKind(HelpKind.Function);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    break;
                case TokenId.Type:
                    Advance();
                    statement.SetHelpKind(HelpKind.Type);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    // As with procedures, one token marked by table 21 may trail the type name and
                    // is skipped.
                    if (GetParseTable21()[(int)LookAheadToken.Id] != 0) {
                        Advance();
                    }
                    break;
                case TokenId.Cast:
                    Advance();
                    statement.SetHelpKind(HelpKind.Cast);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    // Table 94 marks an optional token after the cast name that is consumed
                    // without changing the node.
                    if (GetParseTable94()[(int)LookAheadToken.Id] != 0) {
                        Advance();
                    }
                    break;
                case TokenId.Transform:
                    Advance();
                    statement.SetHelpKind(HelpKind.Transform);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    break;
                case TokenId.Constraint:
                    Advance();
                    statement.SetHelpKind(HelpKind.Constraint);
                    if (!ParseObjectName(out name)) {
                        return false;
                    }
                    statement.Subject = name;
                    break;
                // The session form takes no name, so Subject stays unset. A following CONSTRAINT
                // keyword is swallowed but not recorded.
                case TokenId.Session:
                    Advance();
                    statement.SetHelpKind(HelpKind.Session);
                    if (PeekTokenKind() == TokenId.Constraint) {
                        Advance();
                    }
                    break;
                // Reached when table 35 admits a token that no case handles; the parse then fails
                // after the earlier checks succeeded.
                default:
                    return false;
            }
        }
        // Token is the last consumed token here, so the span ends after whatever optional tail the
        // chosen form read.
        statement.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Accepts one name in four shapes, tried in this order: a quoted identifier, a variable, a
    /// plain identifier, or a keyword allowed as a column name. Any other token fails with the
    /// cursor unmoved.
    /// </summary>
    private bool ParseObjectName(out IdentifierNode name) {
        name = new IdentifierNode(LookAheadToken.TextRange);
        if (PeekTokenKind() == TokenId.QuotedIdentifier) {
            Advance();
            // Only the one leading and one trailing delimiting quote are removed, so a token "Sales"
            // becomes Sales and the node is marked delimited so later stages keep its exact case.
            name.SetIsDelimited(true);
            name.SetName(TokenText.Substring(1, TokenText.Length - 2));
        } else if (IsCurrentToken(TokenId.Variable)) {
            // ReadQualifiedName returns its own node, which replaces the preallocated one, so the
            // starting range comes from that reader.
            name = ReadQualifiedName();
        } else if (PeekTokenKind() == TokenId.Identifier) {
            Advance();
            // Built from the consumed token's own text and range, replacing the placeholder
            // created from the lookahead.
            name = new IdentifierNode(TokenText, Token.TextRange);
        } else if (IsPlainColumnName()) {
            name = ReadIdentifier();
        } else {
            return false;
        }
        // Applied to whichever node ended up in name, so a multi-part variable name still spans up
        // to its last token.
        name.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses name = expression. With x = a + 1 OR b, x goes to Column and the whole or-level
    /// expression goes to Value, because ParseOrExpression takes the widest expression level.
    /// </summary>
    private bool ParseColumnAssignment(out AssignmentNode assignment) {
        assignment = new AssignmentNode(LookAheadToken.TextRange);
        if (!ParseObjectName(out QualifiedNameExpression column)) {
            return false;
        }
        assignment.Column = column;
        // The equals sign is required; a bare name without it fails after the name has been
        // consumed.
        if (!ExpectToken(TokenId.Equality)) {
            return false;
        }
        if (!ParseOrExpression(out Expression value)) {
            return false;
        }
        assignment.Value = value;
        assignment.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses an optional target name with '=', then an expression, then an optional parenthesised
    /// trailer holding a data type, an AS name and column attributes. The out value is the parsed
    /// expression itself.
    /// </summary>
    private bool ParseExpressionWithAlias(out Expression expression) {
        expression = null;
        QualifiedNameExpression target = null;
        DataTypeNode2 dataType = null;
        IdentifierNode alias = null;
        ColumnDefinition3 attribute = null;
        // Once IsQualifiedNameStart admits a name and it is read, the '=' becomes mandatory, so a
        // lone column reference must not look like a qualified-name start here.
        if (IsQualifiedNameStart()) {
            if (!ParseObjectName(out target)) {
                return false;
            }
            if (!ExpectToken(TokenId.Equality)) {
                return false;
            }
        }
        if (!ParseOrExpression(out Expression value)) {
            return false;
        }
        expression = value;
        // IsParenthesizedTypeStart decides whether a trailer follows, and Advance consumes its
        // opening token.
        if (IsParenthesizedTypeStart()) {
            Advance();
            // The data type is optional: if the trailer opens with FORMAT, TITLE, NAMED or AS, no
            // type is parsed. Otherwise a type must parse or the method fails.
            if (!IsCurrentToken(TokenId.Format) && !IsCurrentToken(TokenId.Title) && !IsCurrentToken(TokenId.Named) && !IsCurrentToken(TokenId.As) && !ParseDataType(out dataType)) {
                return false;
            }
            if (PeekTokenKind() == TokenId.As) {
                Advance();
                if (!ParseObjectName(out alias)) {
                    return false;
                }
            }
            // Loops while the token can begin a column attribute. That means a table 33 hit, a
            // constraint keyword that does not start a full constraint definition, an AS that
            // opens a temporal clause, UPPERCASE, NO UPPERCASE, NO COMPRESS, a character-length
            // clause or a format clause.
            while (GetParseTable33()[(int)LookAheadToken.Id] != 0 || (!IsConstraintDefinitionStart() && (IsCurrentToken(TokenId.Constraint) || IsCurrentToken(TokenId.Unique) || IsCurrentToken(TokenId.Primary) || IsCurrentToken(TokenId.Check) || IsCurrentToken(TokenId.References))) || (IsCurrentToken(TokenId.As) && IsTemporalAsClause() || (IsCurrentToken(TokenId.Uppercase) || (IsCurrentTokenPair(TokenId.No, TokenId.Uppercase) || (IsCurrentTokenPair(TokenId.No, TokenId.Compress) || (IsCharacterLengthStart() || IsFormatClauseStart())))))) {
                // A comma between attributes is optional, so (INTEGER FORMAT 'x' TITLE 'y') and
                // (INTEGER, FORMAT 'x', TITLE 'y') parse the same way.
                if (PeekTokenKind() == TokenId.Comma) {
                    Advance();
                }
                if (!ParseColumnOption(out attribute)) {
                    return false;
                }
            }
            if (!ExpectToken(TokenId.CloseParen)) {
                return false;
            }
        }
        // Widens the value's span to the last consumed token, so when a trailer was read the
        // expression covers the closing parenthesis too.
        expression.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes one token of any kind and wraps its text and range, always returning true, so
    /// callers must check the token before calling.
    /// </summary>
    private bool ParseTextLiteral(out IntegerLiteralNode literal) {
        Advance();
        literal = new IntegerLiteralNode(TokenText, Token.TextRange);
        literal.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses an optional sign, a magnitude via ParseNameToken, a start field and an optional TO
    /// end field. For INTERVAL '3' DAY TO HOUR the start field is Day and the end field is Hour.
    /// </summary>
    private bool ParseIntervalLiteral(out IntervalExpression2 interval) {
        interval = new IntervalExpression2(LookAheadToken.TextRange);
        // Consumes the introducing token unchecked.
        Advance();
        // The switch's default cannot be reached while isSigned tests the same two kinds. A plus
        // is consumed with no effect, while a minus also sets a flag on the node.
        bool isSigned = PeekTokenKind() is TokenId.Addition or TokenId.Subtraction;
        if (isSigned) {
            switch (PeekTokenKind()) {
                case TokenId.Addition:
                    Advance();
                    break;
                case TokenId.Subtraction:
                    Advance();
                    interval.SetHasPrecision(true);
                    break;
                default:
                    return false;
            }
        }
        if (!ParseNameToken(out StringLiteral2 magnitude)) {
            return false;
        }
        interval.Magnitude = magnitude;
        // The field families stay separate. After a Year or Month start, only Year or Month may
        // follow TO; after a day-time start, only Day through Second may. So YEAR TO HOUR fails at
        // the end field.
        bool isYearMonth = PeekTokenKind() is TokenId.Month or TokenId.Year;
        if (isYearMonth) {
            switch (PeekTokenKind()) {
                case TokenId.Month:
                    Advance();
                    interval.SetStartField(IntervalType.Month);
                    break;
                case TokenId.Year:
                    Advance();
                    interval.SetStartField(IntervalType.Year);
                    break;
                default:
                    return false;
            }
            if (PeekTokenKind() == TokenId.To) {
                Advance();
                switch (PeekTokenKind()) {
                    case TokenId.Month:
                        Advance();
                        interval.SetEndField(IntervalType.Month);
                        break;
                    case TokenId.Year:
                        Advance();
                        interval.SetEndField(IntervalType.Year);
                        break;
                    default:
                        return false;
                }
            }
        } else {
            // Table 67 guards the day-time branch, so a token that starts neither family fails
            // here instead of in the switch.
            if (GetParseTable67()[(int)LookAheadToken.Id] == 0) {
                return false;
            }
            switch (PeekTokenKind()) {
                case TokenId.Day:
                    Advance();
                    interval.SetStartField(IntervalType.Day);
                    break;
                case TokenId.Hour:
                    Advance();
                    interval.SetStartField(IntervalType.Hour);
                    break;
                case TokenId.Minute:
                    Advance();
                    interval.SetStartField(IntervalType.Minute);
                    break;
                case TokenId.Second:
                    Advance();
                    interval.SetStartField(IntervalType.Second);
                    break;
                default:
                    return false;
            }
            // Without TO, the end field is left at whatever the node holds by default, so a
            // single-field interval such as '5' MINUTE sets only the start.
            if (PeekTokenKind() == TokenId.To) {
                Advance();
                switch (PeekTokenKind()) {
                    case TokenId.Day:
                        Advance();
                        interval.SetEndField(IntervalType.Day);
                        break;
                    case TokenId.Hour:
                        Advance();
                        interval.SetEndField(IntervalType.Hour);
                        break;
                    case TokenId.Minute:
                        Advance();
                        interval.SetEndField(IntervalType.Minute);
                        break;
                    case TokenId.Second:
                        Advance();
                        interval.SetEndField(IntervalType.Second);
                        break;
                    default:
                        return false;
                }
            }
        }
        interval.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes the introducing token and stores the single name that follows in Body.
    /// </summary>
    private bool ParseNamedReference(out RoutineBodyStatement statement) {
        statement = new RoutineBodyStatement(LookAheadToken.TextRange);
        Advance();
        IdentifierNode name;
        if (!ParseObjectName(out name)) {
            return false;
        }
        statement.Body = name;
        statement.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// An optional join-type keyword admitted by table 59 comes first, then JOIN, a table reference
    /// and an optional ON condition. LEFT OUTER JOIN t ON a = b gives LeftOuter, Table t and
    /// Condition a = b.
    /// </summary>
    private bool ParseJoinClause(out TableJoin join) {
        TableReferenceNode2 table;
        join = new TableJoin(LookAheadToken.TextRange);
        if (GetParseTable59()[(int)LookAheadToken.Id] != 0) {
            switch (PeekTokenKind()) {
                case TokenId.Inner:
                    Advance();
                    join.SetJoinType(TableJoinType.Inner);
                    break;
                case TokenId.Left:
                    Advance();
                    join.SetJoinType(TableJoinType.LeftOuter);
                    // OUTER is optional after LEFT, RIGHT and FULL but is not accepted after INNER
                    // or CROSS, where it would be left for the JOIN check to reject.
                    if (PeekTokenKind() == TokenId.Outer) {
                        Advance();
                    }
                    break;
                case TokenId.Right:
                    Advance();
                    join.SetJoinType(TableJoinType.RightOuter);
                    if (PeekTokenKind() == TokenId.Outer) {
                        Advance();
                    }
                    break;
                case TokenId.Full:
                    Advance();
                    join.SetJoinType(TableJoinType.FullOuter);
                    if (PeekTokenKind() == TokenId.Outer) {
                        Advance();
                    }
                    break;
                case TokenId.Cross:
                    Advance();
                    join.SetJoinType(TableJoinType.Cross);
                    break;
                default:
                    return false;
            }
        }
        // With no type keyword, the join type keeps the TableJoin constructor's value and only
        // JOIN itself is required.
        if (!ExpectToken(TokenId.Join)) {
            return false;
        }
        if (!ParseTableReference(out table)) {
            return false;
        }
        join.Table = table;
        // ON is optional for every join type, including CROSS; without it Condition stays unset.
        if (PeekTokenKind() == TokenId.On) {
            Advance();
            if (!ParseOrExpression(out Expression condition)) {
                return false;
            }
            join.Condition = condition;
        }
        join.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Same shape as ParseNamedReference, but the name is stored as the wrapper's Inner node.
    /// </summary>
    private bool ParseObjectReference(out TeradataWrapperStatement statement) {
        statement = new TeradataWrapperStatement(LookAheadToken.TextRange);
        Advance();
        IdentifierNode name;
        if (!ParseObjectName(out name)) {
            return false;
        }
        statement.Inner = name;
        statement.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads one operation keyword, optionally preceded by a comma. The comma is recorded with
    /// SetIsLogged(true), so in INSERT, DELETE the first entry has the flag clear and the second
    /// has it set.
    /// </summary>
    private bool ParseLoggingOption(out LoggingClause2 option) {
        option = new LoggingClause2(LookAheadToken.TextRange);
        if (PeekTokenKind() == TokenId.Comma) {
            Advance();
            option.SetIsLogged(true);
        }
        switch (PeekTokenKind()) {
            case TokenId.Insert:
                Advance();
                option.SetOperationName(LoggingOperationName.Insert);
                break;
            case TokenId.Delete:
                Advance();
                option.SetOperationName(LoggingOperationName.Delete);
                break;
            case TokenId.Update:
                Advance();
                option.SetOperationName(LoggingOperationName.Update);
                break;
            case TokenId.Select:
                Advance();
                option.SetOperationName(LoggingOperationName.Select);
                break;
            case TokenId.Grant:
                Advance();
                option.SetOperationName(LoggingOperationName.Grant);
                break;
            case TokenId.Drop:
                Advance();
                option.SetOperationName(LoggingOperationName.Drop);
                break;
            case TokenId.Create:
                Advance();
                option.SetOperationName(LoggingOperationName.Create);
                break;
            case TokenId.Override:
                Advance();
                option.SetOperationName(LoggingOperationName.Override);
                break;
            case TokenId.Dump:
                Advance();
                option.SetOperationName(LoggingOperationName.Dump);
                break;
            case TokenId.Checkpoint:
                Advance();
                option.SetOperationName(LoggingOperationName.Checkpoint);
                break;
            case TokenId.Database:
                Advance();
                option.SetOperationName(LoggingOperationName.Database);
                break;
            case TokenId.Macro:
                Advance();
                option.SetOperationName(LoggingOperationName.Macro);
                break;
            case TokenId.Method:
                Advance();
                option.SetOperationName(LoggingOperationName.Method);
                break;
            case TokenId.Function:
                Advance();
                option.SetOperationName(LoggingOperationName.Function);
                break;
            case TokenId.Procedure:
                Advance();
                option.SetOperationName(LoggingOperationName.Procedure);
                break;
            case TokenId.Udttype:
                Advance();
                option.SetOperationName(LoggingOperationName.Udttype);
                break;
            case TokenId.Udtusage:
                Advance();
                option.SetOperationName(LoggingOperationName.Udtusage);
                break;
            case TokenId.Udtmethod:
                Advance();
                option.SetOperationName(LoggingOperationName.Udtmethod);
                break;
            case TokenId.User:
                Advance();
                option.SetOperationName(LoggingOperationName.User);
                break;
            case TokenId.All:
                Advance();
                option.SetOperationName(LoggingOperationName.All);
                break;
            // Any other token fails; if the comma was consumed, the cursor has already moved past
            // it.
            default:
                return false;
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes the leading token and requires EACH or FIRST as the scope. It then collects
    /// operations while table 13 admits the lookahead, so a rule with no operations is accepted.
    /// </summary>
    private bool ParseLoggingRule(out LoggingNode rule) {
        LoggingClause2 option;
        rule = new LoggingNode(LookAheadToken.TextRange);
        Advance();
        switch (PeekTokenKind()) {
            case TokenId.Each:
                Advance();
                rule.SetLoggingScope(LoggingScope.Each);
                break;
            case TokenId.First:
                Advance();
                rule.SetLoggingScope(LoggingScope.First);
                break;
            default:
                return false;
        }
        // The loop stops at the first token table 13 rejects. Stopping there is what hands later
        // tokens such as FOR, BY or ON back to ParseLoggingStatement.
        while (GetParseTable13()[(int)LookAheadToken.Id] != 0) {
            if (!ParseLoggingOption(out option)) {
                return false;
            }
            rule.Entries.Add(option);
        }
        rule.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// The optional parts must come in this fixed order: a Denials flag, WITH TEXT, any number of
    /// ON EACH/ON FIRST rules, FOR CONSTRAINT name into Name, BY name into Body, and an ON object
    /// list into Items. A part written out of order is left unconsumed.
    /// </summary>
    private bool ParseLoggingStatement(out ObjectDefinitionNode statement) {
        QualifiedNameExpression name;
        statement = new ObjectDefinitionNode(LookAheadToken.TextRange);
        if (PeekTokenKind() == TokenId.Denials) {
            Advance();
            statement.SetIsReplace(true);
        }
        if (PeekTokenKind() == TokenId.With) {
            Advance();
            // WITH must be followed by TEXT, and the pair is recorded only as a flag on the node.
            if (!ExpectToken(TokenId.Text)) {
                return false;
            }
            statement.SetIsVolatile(true);
        }
        // Checking the token pair separates a rule's ON from the object list's ON below: ON
        // followed by EACH or FIRST starts a rule, and any other ON falls through to the object
        // list.
        while (IsCurrentTokenPair(TokenId.On, TokenId.Each) || IsCurrentTokenPair(TokenId.On, TokenId.First)) {
            if (!ParseLoggingRule(out LoggingNode rule)) {
                return false;
            }
            statement.Attributes.Add(rule);
        }
        if (PeekTokenKind() == TokenId.For) {
            Advance();
            if (!ExpectToken(TokenId.Constraint)) {
                return false;
            }
            if (!ParseObjectName(out name)) {
                return false;
            }
            statement.Name = name;
        }
        if (PeekTokenKind() == TokenId.By) {
            Advance();
            if (!ParseObjectName(out name)) {
                return false;
            }
            statement.Body = name;
        }
        if (PeekTokenKind() == TokenId.On) {
            Advance();
            // The object-kind keyword is optional: ON TABLE t1, t2 sets Table and adds two Items,
            // while ON t1 adds one Item and leaves the kind unset.
            if (GetParseTable64()[(int)LookAheadToken.Id] != 0) {
                switch (PeekTokenKind()) {
                    case TokenId.Table:
                        Advance();
                        statement.SetObjectKind(ObjectKind.Table);
                        break;
                    case TokenId.Database:
                        Advance();
                        statement.SetObjectKind(ObjectKind.Database);
                        break;
                    case TokenId.Type:
                        Advance();
                        statement.SetObjectKind(ObjectKind.Type);
                        break;
                    default:
                        return false;
                }
            }
            if (!ParseObjectName(out name)) {
                return false;
            }
            statement.Items.Add(name);
            while (PeekTokenKind() == TokenId.Comma) {
                Advance();
                if (!ParseObjectName(out name)) {
                    return false;
                }
                statement.Items.Add(name);
            }
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Requires ADD or DROP, where ADD sets the negation flag and DROP leaves it clear. Then comes
    /// either the RANGE keyword or a name, an optional BETWEEN spec list or WHERE condition, and an
    /// optional trailing token of the Unknown kind.
    /// </summary>
    private bool ParseRangeAlteration(out PredicateClause clause) {
        PartitionSpec range;
        clause = new PredicateClause(LookAheadToken.TextRange);
        switch (PeekTokenKind()) {
            case TokenId.Add:
                Advance();
                clause.SetNegated(true);
                break;
            case TokenId.Drop:
                Advance();
                break;
            default:
                return false;
        }
        if (PeekTokenKind() == TokenId.Range) {
            Advance();
            clause.SetDistinct(true);
        } else {
            // These are the token shapes ParseObjectName accepts, so a token outside them fails
            // here before anything else is consumed.
            bool isIdentifier = PeekTokenKind() is TokenId.Identifier or TokenId.QuotedIdentifier;
            if (isIdentifier || IsCurrentToken(TokenId.Variable) || IsPlainColumnName()) {
                if (!ParseObjectName(out IdentifierNode subject)) {
                    return false;
                }
                clause.Subject = subject;
            } else {
                return false;
            }
        }
        // BETWEEN and WHERE exclude each other: specs go to Branches, while a condition goes to
        // Fallback.
        bool hasCondition = PeekTokenKind() is TokenId.Between or TokenId.Where;
        if (hasCondition) {
            switch (PeekTokenKind()) {
                case TokenId.Between:
                    Advance();
                    if (!ParsePartitionSpec(out range)) {
                        return false;
                    }
                    clause.Branches.Add(range);
                    // Every comma continues the spec list, so a comma that belongs to an enclosing
                    // construct cannot follow a BETWEEN list.
                    while (IsCurrentToken(TokenId.Comma)) {
                        Advance();
                        if (!ParsePartitionSpec(out range)) {
                            return false;
                        }
                        clause.Branches.Add(range);
                    }
                    break;
                case TokenId.Where:
                    Advance();
                    if (!ParseOrExpression(out Expression condition)) {
                        return false;
                    }
                    clause.Fallback = condition;
                    break;
                default:
                    return false;
            }
        }
        if (PeekTokenKind() == TokenId.Unknown) {
            Advance();
            clause.SetEscaped(true);
        }
        clause.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes the introducing token and sets the kind from DATABASE, PROFILE or USER, which is
    /// required. It then reads the name and an optional AS followed by database options.
    /// </summary>
    private bool ParseUserObjectSpec(out CreateUserStatement statement) {
        QualifiedNameExpression name;
        statement = new CreateUserStatement(LookAheadToken.TextRange);
        Advance();
        switch (PeekTokenKind()) {
            case TokenId.Database:
                Advance();
                statement.SetKind(UserObjectKind.Database);
                break;
            case TokenId.Profile:
                Advance();
                statement.SetKind(UserObjectKind.Profile);
                break;
            case TokenId.User:
                Advance();
                statement.SetKind(UserObjectKind.User);
                break;
            default:
                return false;
        }
        if (!ParseObjectName(out name)) {
            return false;
        }
        statement.Name = name;
        if (PeekTokenKind() == TokenId.As) {
            Advance();
            // Options are read while the bitmask admits the token or the token is a variable or
            // plain column name. An AS followed by none of these leaves Clauses empty and still
            // succeeds.
            while (GetKeywordBitmaskC()[(int)LookAheadToken.Id] != 0 || (IsCurrentToken(TokenId.Variable) || IsPlainColumnName())) {
                // Commas between options are optional and are not recorded, so a, b and a b give
                // the same Clauses.
                if (PeekTokenKind() == TokenId.Comma) {
                    Advance();
                }
                if (!ParseDatabaseOption(out DatabaseOptions option)) {
                    return false;
                }
                statement.Clauses.Add(option);
            }
        }
        statement.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes the introducing token, reads a function name and then a parenthesised argument list
    /// that may be empty. Each argument may be followed by AS and a name: f(a AS x, b) gives
    /// Arguments [a, b].
    /// </summary>
    private bool ParseValuesClause(out ExtractFunctionExpression expression) {
        QualifiedNameExpression name;
        Expression argument;
        expression = new ExtractFunctionExpression(LookAheadToken.TextRange);
        IdentifierNode alias = null;
        Advance();
        if (!ParseObjectName(out name)) {
            return false;
        }
        expression.Name = name;
        if (!ExpectToken(TokenId.OpenParen)) {
            return false;
        }
        // If the token cannot begin an expression, the argument list is skipped and only the
        // closing parenthesis is expected, so f() parses with no Arguments.
        if (GetParseTable05()[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.Case) || IsCurrentToken(TokenId.Variable) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart()) {
            if (!ParseOrExpression(out argument)) {
                return false;
            }
            expression.Arguments.Add(argument);
            if (PeekTokenKind() == TokenId.As) {
                Advance();
                if (!ParseObjectName(out alias)) {
                    return false;
                }
            }
            while (PeekTokenKind() == TokenId.Comma) {
                Advance();
                if (!ParseOrExpression(out argument)) {
                    return false;
                }
                expression.Arguments.Add(argument);
                if (PeekTokenKind() == TokenId.As) {
                    Advance();
                    if (!ParseObjectName(out alias)) {
                        return false;
                    }
                }
            }
        }
        // A missing closing parenthesis fails the parse after all the arguments have been
        // consumed.
        if (!ExpectToken(TokenId.CloseParen)) {
            return false;
        }
        expression.EndOffset = Token.EndOffset;
        return true;
    }
}
