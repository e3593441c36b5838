/*
 * Parses procedure BEGIN...END blocks and the part of a CREATE statement that follows CREATE into
 * syntax nodes. Every method reads tokens from the shared LookAheadToken/Token cursor and returns
 * false at the first mismatch, which abandons the whole statement. ParseCreateStatement consumes
 * CREATE, resets IsReplacing and passes control to a sub-parser chosen by the next token or token
 * pair. The authorization and ordering parsers copy IsReplacing into their nodes.
 * ParseCompoundStatement is the only method that recovers from errors: it collects failed or
 * skipped tokens into a span held in si and di, reports that span through FlushErrors, and then
 * carries on. Each node starts at its first token's range and gets its EndOffset only on success.
 */
using System;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    // -------------------------------------------------------------------------
    // compound := (label ':')? BEGIN ATOMIC? REQUEST? (statement ';'?)* END ATOMIC? label?
    // -------------------------------------------------------------------------
    private bool ParseCompoundStatement(out TwoPartStatement stmt)
    {
        // The node is created before any label is read, so its range starts at the label when one
        // is present.
        var tk = LookAheadToken;
        stmt = new TwoPartStatement(tk.TextRange);
        // An optional leading label is stored in Left. A colon must follow it, otherwise the whole
        // block fails.
        if (IsAssignmentStart())
        {
            if (!ParseObjectName(out IdentifierNode label)) return false;
            stmt.Left = label;
            if (!ExpectToken(TokenId.Colon)) return false;
        }
        if (!ExpectToken(TokenId.Begin)) return false;
        // ATOMIC is consumed here but not recorded on the node.
        if (IsCurrentToken(TokenId.Atomic))
        {
            Advance();
        }
        // REQUEST is consumed as a name through ParseObjectName, and only the flag records that it
        // was there.
        if (IsCurrentToken(TokenId.Request))
        {
            if (!ParseObjectName(out IdentifierNode _)) return false;
            stmt.SetFlag(true);
        }
        // si and di hold the start and end offsets of a pending run of text that did not parse.
        // Both start at -1, meaning nothing is pending yet.
        int si = -1, di = -1;
        // The loop stops at END unless TRANSACTION follows it, because END TRANSACTION is a
        // statement inside the block. For example, in BEGIN ... END TRANSACTION; END the first END
        // stays in the loop and the second one closes the block.
        while (!IsAtEnd && (!IsCurrentToken(TokenId.End) || IsNextToken(TokenId.Transaction)))
        {
            // Empty statements, meaning bare semicolons, are consumed and ignored.
            if (PeekTokenKind() == TokenId.Semicolon) { Advance(); continue; }
            // starts is a table indexed by token id, where a nonzero entry marks a
            // statement-starting token. The explicit tests below add procedural keywords. A BEGIN
            // counts here only when TRANSACTION does not follow it.
            var starts = GetKeywordBitmaskA();
            if (starts[(int)LookAheadToken.Id] != 0
                || IsTokenOrAssignedToken(TokenId.While)
                || IsTokenOrAssignedToken(TokenId.Repeat)
                || IsTokenOrAssignedToken(TokenId.Loop)
                || IsTokenOrAssignedToken(TokenId.For)
                || (IsTokenOrAssignedToken(TokenId.Begin) && !IsNextToken(TokenId.Transaction))
                || IsCurrentToken(TokenId.Leave)
                || IsCurrentToken(TokenId.Iterate)
                || IsDeclareStatementStart()
                || IsCurrentToken(TokenId.If)
                || IsCurrentToken(TokenId.Signal)
                || IsCurrentToken(TokenId.Resignal)
                || IsCurrentToken(TokenId.Open)
                || IsCurrentToken(TokenId.Fetch)
                || IsCurrentToken(TokenId.Close)
                || IsCurrentToken(TokenId.Return)
                || IsCurrentToken(TokenId.Get)
                || IsCurrentToken(TokenId.Print)
                || IsDeclareCursorStart())
            {
                // The statement's start offset is kept so that, if parsing fails, the error span
                // can open where the statement began rather than where parsing stopped.
                var n = LookAheadToken.StartOffset;
                if (ParseStatement(out Statement st))
                {
                    stmt.Statements.Add(st);
                    // On success, any pending span from earlier skipped tokens is flushed, so the
                    // reported error ends before this good statement.
                    FlushErrors(CompilationUnit, ref si, ref di);
                }
                else
                {
                    // On failure, the span opens at the statement's start if none is open yet, and
                    // it extends to the last consumed token.
                    if (si == -1) si = n;
                    di = Math.Max(di, Token.EndOffset);
                    if (!IsAtEnd)
                    {
                        // The next token joins the same span, unless it is the block's closing
                        // END, which must be left for the ExpectToken after the loop.
                        if (!IsCurrentToken(TokenId.End) || IsNextToken(TokenId.Transaction))
                            SkipUnrecognizedToken(ref si, ref di);
                    }
                }
                // A semicolon after each statement is optional and is consumed when present.
                if (PeekTokenKind() == TokenId.Semicolon) { Advance(); }
            }
            else
                SkipUnrecognizedToken(ref si, ref di);
        }
        // Any span still open from the last statements is reported before END is required.
        FlushErrors(CompilationUnit, ref si, ref di);
        if (!ExpectToken(TokenId.End)) return false;
        if (IsCurrentToken(TokenId.Atomic))
        {
            Advance();
        }
        // An end label is stored in Right. It is not compared with the opening label.
        if (IsCurrentToken(TokenId.Identifier) || IsCurrentToken(TokenId.QuotedIdentifier))
        {
            if (!IsCurrentToken(TokenId.Atomic))
            {
                if (!ParseObjectName(out IdentifierNode endLabel)) return false;
                stmt.Right = endLabel;
            }
        }
        stmt.EndOffset = Token.EndOffset;
        return true;
    }

    // constraint_item := ','? (NOT NULL | NULL | VALUES '(' value (',' value)* ')'
    //                    | (INSERT | UPDATE | DELETE | SELECT) function_name)
    private bool ParseConstraintItem(out ConstraintNode item)
    {
        item = new ConstraintNode(LookAheadToken.TextRange);
        // A leading comma is consumed, and SetIsEnabled(true) records that this item was separated
        // from the previous one by a comma.
        if (PeekTokenKind() == TokenId.Comma)
        {
            Advance();
            item.SetIsEnabled(true);
        }
        switch (PeekTokenKind())
        {
            // NOT must be followed by NULL; NOT on its own fails the item.
            case TokenId.Not:
                Advance();
                if (!ExpectToken(TokenId.Null)) return false;
                item.SetConstraintKind(ConstraintItemKind.NotNull);
                break;
            case TokenId.Null:
                Advance();
                item.SetConstraintKind(ConstraintItemKind.Null);
                break;
            // VALUES needs a parenthesized list with at least one name:literal pair. More pairs
            // are read for as long as commas follow.
            case TokenId.Values:
                Advance();
                item.SetConstraintKind(ConstraintItemKind.Values);
                if (!ExpectToken(TokenId.OpenParen)) return false;
                if (!ParseConstraintValue(out var value)) return false;
                item.Items.Add(value);
                while (PeekTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseConstraintValue(out value)) return false;
                    item.Items.Add(value);
                }
                if (!ExpectToken(TokenId.CloseParen)) return false;
                break;
            default:
                {
                    // The action-token table gates entry. A token that passes the table but is not
                    // INSERT, UPDATE, DELETE or SELECT still fails in the inner switch.
                    var actions = GetConstraintActionTokens();
                    if (actions[(int)LookAheadToken.Id] == 0) return false;
                    switch (PeekTokenKind())
                    {
                        case TokenId.Insert: Advance(); item.SetConstraintKind(ConstraintItemKind.Insert); break;
                        case TokenId.Update: Advance(); item.SetConstraintKind(ConstraintItemKind.Update); break;
                        case TokenId.Delete: Advance(); item.SetConstraintKind(ConstraintItemKind.Delete); break;
                        case TokenId.Select: Advance(); item.SetConstraintKind(ConstraintItemKind.Select); break;
                        default: return false;
                    }
                    // The qualified function name after the action keyword goes into Constraint.
                    // For example, UPDATE chk_upd yields kind Update with Constraint set to
                    // chk_upd.
                    if (!ParseObjectName(out QualifiedNameExpression function)) return false;
                    item.Constraint = function;
                    break;
                }
        }
        item.EndOffset = Token.EndOffset;
        return true;
    }

    // value := name ':' literal
    private bool ParseConstraintValue(out OperandPairNode4 value)
    {
        // For active:'Y', Left becomes active and Right becomes the literal 'Y'. A missing colon
        // or a missing literal fails the pair.
        value = new OperandPairNode4(LookAheadToken.TextRange);
        if (!ParseObjectName(out IdentifierNode name)) return false;
        value.Left = name;
        if (!ExpectToken(TokenId.Colon)) return false;
        if (!ParseLiteral(out var literal)) return false;
        value.Right = literal;
        value.EndOffset = Token.EndOffset;
        return true;
    }

    // default := NULL | expression DEFAULT?
    private bool ParseDefaultClause(out ExpressionWithFlags clause)
    {
        clause = new ExpressionWithFlags(LookAheadToken.TextRange);
        // NULL sets FlagA and leaves Expression empty. Any other input must be an expression.
        if (IsCurrentToken(TokenId.Null))
        {
            Advance();
            clause.SetIsFlagA(true);
        }
        else
        {
            var starts = GetParseTable05();
            // The expression is parsed only when the token can start one: table 05 entries, CASE,
            // a colon, a plain column name, a select item or a subquery. Otherwise the method
            // returns false without consuming anything.
            if (starts[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.Case) || IsCurrentToken(TokenId.Colon)
                || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
            {
                if (!ParseOrExpression(out var expr)) return false;
                clause.Expression = expr;
                // A trailing DEFAULT sets FlagB. For example, 5 DEFAULT gives Expression 5 with
                // FlagB set, and plain 5 leaves FlagB unset.
                if (PeekTokenKind() == TokenId.Default)
                {
                    Advance();
                    clause.SetIsFlagB(true);
                }
            }
            else
                return false;
        }
        clause.EndOffset = Token.EndOffset;
        return true;
    }

    // -------------------------------------------------------------------------
    // CREATE dispatcher: picks the statement-specific parser from the token(s)
    // following CREATE.
    // -------------------------------------------------------------------------
    private bool ParseCreateStatement(out Statement stmt)
    {
        // The start offset is taken before CREATE is consumed, so the node's range includes the
        // keyword.
        var start = LookAheadToken.StartOffset;
        Advance();                              // CREATE
        stmt = new AlterObjectStatement(RangeFrom(start));
        // IsReplacing is reset, so sub-parsers that copy it record that a plain CREATE replaces
        // nothing.
        IsReplacing = false;
        var kinds = GetParseTable23();
        // The branches are tested in order. FOREIGN SERVER is checked first as a pair, then the
        // table, view, macro, index, type and user-object tests. A token found in more than one
        // start table therefore goes to the earliest matching branch.
        if (kinds[(int)LookAheadToken.Id] != 0 || IsCurrentTokenPair(TokenId.Foreign, TokenId.Server)
            || IsCurrentToken(TokenId.Profile) || IsNextToken(TokenId.Schema))
        {
            if (IsCurrentTokenPair(TokenId.Foreign, TokenId.Server))
            {
                // FOREIGN SERVER is handled by ParseDatabaseStatement.
                if (!ParseDatabaseStatement(out var server)) return false;
                stmt = server;
            }
            else if (GetTableStartTokens()[(int)LookAheadToken.Id] != 0)
            {
                if (!ParseCreateTable(out var table)) return false;
                stmt = table;
            }
            else if (PeekTokenKind() == TokenId.Recursive || PeekTokenKind() == TokenId.View)
            {
                if (!ParseCreateViewStatement(out CreateViewStatement4 view)) return false;
                stmt = view;
            }
            else if (PeekTokenKind() == TokenId.Macro)
            {
                if (!ParseMacro(out MacroStatement macro)) return false;
                stmt = macro;
            }
            else if (GetIndexStartTokens()[(int)LookAheadToken.Id] != 0)
            {
                if (!ParseIndexStatement(out IndexStatement index)) return false;
                stmt = index;
            }
            else if (PeekTokenKind() == TokenId.Type)
            {
                // TYPE is handled by ParseColumnDefinition.
                if (!ParseColumnDefinition(out ArrayStatement type)) return false;
                stmt = type;
            }
            else if (GetUserObjectStartTokens()[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.Profile))
            {
                if (!ParseCreateUserObject(out var userObject)) return false;
                stmt = userObject;
            }
            else
            {
                // The remaining single-keyword forms each map to one sub-parser. Every sub-parser
                // receives the keyword itself as its current token.
                switch (PeekTokenKind())
                {
                    case TokenId.Function:
                        if (!ParseFunction(out FunctionOptions function)) return false;
                        stmt = function;
                        break;
                    case TokenId.Procedure:
                        if (!ParseProcedure(out RoutineStatement procedure)) return false;
                        stmt = procedure;
                        break;
                    case TokenId.Authorization:
                        if (!ParseAuthorizationStatement(out var authorization)) return false;
                        stmt = authorization;
                        break;
                    case TokenId.Cast:
                        if (!ParseCastDefinition(out var cast)) return false;
                        stmt = cast;
                        break;
                    case TokenId.Ordering:
                        if (!ParseOrderingDefinition(out var ordering)) return false;
                        stmt = ordering;
                        break;
                    case TokenId.Transform:
                        if (!ParseCreateView(out var transform)) return false;
                        stmt = transform;
                        break;
                    case TokenId.Error:
                        if (!ParseErrorTableStatement(out var errorTable)) return false;
                        stmt = errorTable;
                        break;
                    case TokenId.Glop:
                        // GLOP is handled by ParseCommentStatement, which expects GLOP SET name.
                        if (!ParseCommentStatement(out var glop)) return false;
                        stmt = glop;
                        break;
                    case TokenId.Zone:
                        if (!ParseCreateRoot(out var zone)) return false;
                        stmt = zone;
                        break;
                    case TokenId.Constraint:
                        if (!ParseConstraintStatement(out var constraint)) return false;
                        stmt = constraint;
                        break;
                    default:
                        // When no keyword matched, the tests run in this order: any word followed
                        // by SCHEMA, then the function-start table, then TRIGGER, then MAP.
                        // Anything else fails the statement.
                        if (IsNextToken(TokenId.Schema))
                        {
                            if (!ParseRenameStatement(out var schema)) return false;
                            stmt = schema;
                        }
                        else if (GetFunctionStartTokens()[(int)LookAheadToken.Id] != 0)
                        {
                            if (!ParseCreateFunction(out CreateFunctionStatement4 functionStmt)) return false;
                            stmt = functionStmt;
                        }
                        else if (PeekTokenKind() == TokenId.Trigger)
                        {
                            if (!ParseCreateTrigger(out var trigger)) return false;
                            stmt = trigger;
                        }
                        else if (PeekTokenKind() == TokenId.Map)
                        {
                            // MAP is handled by ParseIndexDefinition.
                            if (!ParseIndexDefinition(out DistributionStatement map)) return false;
                            stmt = map;
                        }
                        else
                            return false;
                        break;
                }
            }
        }
        else
            return false;
        // EndOffset comes from the last token consumed by whichever sub-parser produced stmt.
        stmt.EndOffset = Token.EndOffset;
        return true;
    }

    // -------------------------------------------------------------------------
    // AUTHORIZATION (DEFINER | INVOKER)? name (AS (DEFINER | INVOKER) TRUSTED?)?
    //   (USER name (PASSWORD password)?)? (USING reference*)?
    // -------------------------------------------------------------------------
    private bool ParseAuthorizationStatement(out AuthorizationStatement stmt)
    {
        var tk = LookAheadToken;
        stmt = new AuthorizationStatement(tk.TextRange);
        // IsReplacing is copied into the node. When this is reached from ParseCreateStatement, the
        // value is false.
        stmt.SetEnabled(IsReplacing);
        Advance();                              // AUTHORIZATION
        TokenId x;
        // DEFINER or INVOKER before the name sets the owner. Without either, the owner is left
        // unset.
        if (PeekTokenKind() == TokenId.Definer || PeekTokenKind() == TokenId.Invoker)
        {
            x = PeekTokenKind();
            switch (x)
            {
                case TokenId.Definer:
                    Advance(); stmt.SetOwner(SecurityContext.Definer);
                    break;
                case TokenId.Invoker:
                    Advance(); stmt.SetOwner(SecurityContext.Invoker);
                    break;
                default: return false;
            }
        }
        // The target name is required.
        if (!ParseObjectName(out QualifiedNameExpression name))
        {
            return false;
        }
        stmt.Target = name;
        // After AS, DEFINER or INVOKER is required and sets the grantee. A following TRUSTED sets
        // the granted flag.
        if (PeekTokenKind() == TokenId.As)
        {
            Advance();
            x = PeekTokenKind();
            switch (x)
            {
                case TokenId.Definer:
                    Advance(); stmt.SetGrantee(SecurityContext.Definer);
                    break;
                case TokenId.Invoker:
                    Advance(); stmt.SetGrantee(SecurityContext.Invoker);
                    break;
                default: return false;
            }
            if (PeekTokenKind() == TokenId.Trusted)
            {
                Advance(); stmt.SetGranted(true);
            }
        }
        // USER name is stored in Source. PASSWORD is accepted only after USER, and its value is
        // stored in Destination. Both values are read with ParseNameToken.
        if (PeekTokenKind() == TokenId.User)
        {
            Advance(); if (!ParseNameToken(out var user)) return false; stmt.Source = user;
            if (PeekTokenKind() == TokenId.Password)
            {
                Advance(); if (!ParseNameToken(out var password)) return false; stmt.Destination = password;
            }
        }
        // USING reads identifier-started references first and string-started ones second. A string
        // followed by an identifier therefore leaves the identifier unconsumed. An empty USING
        // list is accepted.
        if (PeekTokenKind() == TokenId.Using)
        {
            Advance();
            while (IsCurrentToken(TokenId.Identifier) || IsCurrentToken(TokenId.QuotedIdentifier))
            {
                if (!TryParseNameAndType(out var external_file_ref)) return false; stmt.Items.Add(external_file_ref);
            }
            while (IsCurrentToken(TokenId.StringLiteral))
            {
                if (!TryParseNameAndType(out var external_file_ref)) return false; stmt.Items.Add(external_file_ref);
            }
        }
        stmt.EndOffset = Token.EndOffset;
        return true;
    }

    // CONSTRAINT name data_type constraint_item*
    private bool ParseConstraintStatement(out TeradataListStatement stmt)
    {
        // The constraint name is stored in Head and the data type in Tail. Items follow with no
        // separator other than their own optional leading commas.
        stmt = new TeradataListStatement(LookAheadToken.TextRange);
        Advance();                              // CONSTRAINT
        if (!ParseObjectName(out QualifiedNameExpression name)) return false;
        stmt.Head = name;
        if (!ParseDataType(out var dataType)) return false;
        stmt.Tail = dataType;
        // The loop tokens are the ones ParseConstraintItem can begin with. For c INTEGER NOT NULL,
        // VALUES (a:1), Entries gets a NotNull item and then a Values item whose comma flag is
        // set.
        while (IsCurrentToken(TokenId.Comma) || IsCurrentToken(TokenId.Not) || IsCurrentToken(TokenId.Null)
            || IsCurrentToken(TokenId.Values) || IsCurrentToken(TokenId.Insert) || IsCurrentToken(TokenId.Update)
            || IsCurrentToken(TokenId.Delete) || IsCurrentToken(TokenId.Select))
        {
            if (!ParseConstraintItem(out var item)) return false;
            stmt.Entries.Add(item);
        }
        stmt.EndOffset = Token.EndOffset;
        return true;
    }

    // ERROR TABLE error_table_name? FOR data_table_name (NO? RLS)?
    private bool ParseErrorTableStatement(out ConditionalStatement2 stmt)
    {
        stmt = new ConditionalStatement2(LookAheadToken.TextRange);
        Advance();                              // ERROR
        if (!ExpectToken(TokenId.Table)) return false;
        // The error table name is optional and is read only when TABLE is not directly followed by
        // FOR. It is stored in Condition, and the data table is stored in Body.
        if (!IsCurrentToken(TokenId.For))
        {
            if (!ParseObjectName(out QualifiedNameExpression errorTable)) return false;
            stmt.Condition = errorTable;
        }
        if (!ExpectToken(TokenId.For)) return false;
        if (!ParseObjectName(out QualifiedNameExpression dataTable)) return false;
        stmt.Body = dataTable;
        // The RLS clause is entered only for RLS or NO RLS. A NO followed by anything else is left
        // unconsumed. NO sets the negated flag, and the RLS keyword itself is parsed as a name
        // into Alternative.
        if ((IsCurrentToken(TokenId.No) && IsNextToken(TokenId.Rls)) || IsCurrentToken(TokenId.Rls))
        {
            if (PeekTokenKind() == TokenId.No)
            {
                Advance();
                stmt.SetFlag(true);
            }
            if (!ParseObjectName(out IdentifierNode rls)) return false;
            stmt.Alternative = rls;
        }
        stmt.EndOffset = Token.EndOffset;
        return true;
    }

    // FOREIGN SERVER name
    private bool ParseDatabaseStatement(out BlockStatement6 stmt)
    {
        // Only the server name is read and stored in Prologue. Nothing after the name belongs to
        // this statement.
        stmt = new BlockStatement6(LookAheadToken.TextRange);
        Advance();                              // FOREIGN
        if (!ExpectToken(TokenId.Server)) return false;
        if (!ParseObjectName(out QualifiedNameExpression name)) return false;
        stmt.Prologue = name;
        stmt.EndOffset = Token.EndOffset;
        return true;
    }

    // GLOP SET name
    private bool ParseCommentStatement(out TeradataBodyStatement stmt)
    {
        // The set name after GLOP SET is stored in Body.
        stmt = new TeradataBodyStatement(LookAheadToken.TextRange);
        Advance();                              // GLOP
        if (!ExpectToken(TokenId.Set)) return false;
        if (!ParseObjectName(out QualifiedNameExpression name)) return false;
        stmt.Body = name;
        stmt.EndOffset = Token.EndOffset;
        return true;
    }

    // =========================================================================
    // MAP name [FROM src] [CONTIGUOUS | SPARSE]
    //   [AMPCOUNT [=] n] [AMP BETWEEN n AND n]
    // =========================================================================
    private bool ParseIndexDefinition(out DistributionStatement stmt)
    {
        var tk = LookAheadToken;
        stmt = new DistributionStatement(tk.TextRange);
        Advance();                              // MAP
        if (!ParseObjectName(out QualifiedNameExpression name)) return false;
        // The map name is stored in PrimaryColumns, and the optional FROM source in
        // SecondaryColumns.
        stmt.PrimaryColumns = name;
        if (PeekTokenKind() == TokenId.From)
        {
            Advance();
            if (!ParseObjectName(out QualifiedNameExpression src)) return false;
            stmt.SecondaryColumns = src;
        }
        // CONTIGUOUS or SPARSE sets the distribution. When neither appears, the distribution is
        // left unset.
        if (PeekTokenKind() == TokenId.Contiguous || PeekTokenKind() == TokenId.Sparse)
        {
            switch (PeekTokenKind())
            {
                case TokenId.Contiguous: Advance(); stmt.SetDistribution(Distribution.Contiguous); break;
                case TokenId.Sparse:     Advance(); stmt.SetDistribution(Distribution.Sparse);     break;
                default: return false;
            }
        }
        // AMPCOUNT sets IsRowDistributed, and an optional '=' sets IsNoPrimaryIndex. So AMPCOUNT =
        // 4 and AMPCOUNT 4 differ only in that flag, and both store the literal 4 in FirstIndex.
        if (PeekTokenKind() == TokenId.Ampcount)
        {
            Advance();
            stmt.SetIsRowDistributed(true);
            if (PeekTokenKind() == TokenId.Equality)
            {
                Advance();
                stmt.SetIsNoPrimaryIndex(true);
            }
            if (!ParseLiteral(out var count)) return false;
            stmt.FirstIndex = count;
        }
        // AMP BETWEEN 0 AND 9 stores 0 in SecondIndex and 9 in ThirdIndex. The clauses are read
        // only in the written order, so an AMP clause placed before AMPCOUNT leaves AMPCOUNT
        // unconsumed.
        if (PeekTokenKind() == TokenId.Amp)
        {
            Advance();
            if (!ExpectToken(TokenId.Between)) return false;
            if (!ParseLiteral(out var low)) return false;
            stmt.SecondIndex = low;
            if (!ExpectToken(TokenId.And)) return false;
            if (!ParseLiteral(out var high)) return false;
            stmt.ThirdIndex = high;
        }
        stmt.EndOffset = Token.EndOffset;
        return true;
    }

    // =========================================================================
    // ORDERING FOR udt_name ORDER (FULL | PARTIAL) BY
    //   MAP WITH (FUNCTION | METHOD) name ['(' args ')'] [FOR name]
    //   | SPECIFIC (FUNCTION | METHOD) name
    //   | name
    // =========================================================================
    private bool ParseOrderingDefinition(out RoutineOrderingStatement stmt)
    {
        var tk = LookAheadToken;
        stmt = new RoutineOrderingStatement(tk.TextRange);
        // IsReplacing is copied into the ordered flag before any token is consumed.
        stmt.SetIsOrdered(IsReplacing);
        Advance();                              // ORDERING
        if (!ExpectToken(TokenId.For)) return false;
        if (!ParseObjectName(out QualifiedNameExpression udt)) return false;
        stmt.Target = udt;
        if (!ExpectToken(TokenId.Order)) return false;
        // ORDER must be followed by FULL or PARTIAL and then BY.
        switch (PeekTokenKind())
        {
            case TokenId.Full:     Advance(); stmt.SetOrderingKind(OrderingKind.Full);     break;
            case TokenId.Partial:  Advance(); stmt.SetOrderingKind(OrderingKind.Partial);  break;
            default: return false;
        }
        if (!ExpectToken(TokenId.By)) return false;
        switch (PeekTokenKind())
        {
            // The MAP WITH form requires FUNCTION or METHOD before the routine name, which is
            // stored in Source.
            case TokenId.Map:
                Advance(); stmt.SetByKind(ByKind.Map);
                if (!ExpectToken(TokenId.With)) return false;
                switch (PeekTokenKind())
                {
                    case TokenId.Function: Advance(); stmt.SetRoutineKind(RoutineKind.Function); break;
                    case TokenId.Method:   Advance(); stmt.SetRoutineKind(RoutineKind.Method);   break;
                    default: return false;
                }
                if (!ParseObjectName(out QualifiedNameExpression mfunc)) return false; stmt.Source = mfunc;
                // Parentheses set IsRecursive even when they are empty. When the first token
                // cannot start an expression, the argument list is skipped and the method goes
                // straight to the closing parenthesis.
                if (IsCurrentToken(TokenId.OpenParen))
                {
                    Advance(); stmt.SetIsRecursive(true);
                    var starts = GetParseTable05();
                    if (starts[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.Case) || IsCurrentToken(TokenId.Colon)
                        || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart())
                    {
                        // The arguments are comma-separated OR-expressions collected in
                        // Expressions, in source order.
                        if (!ParseOrExpression(out var arg)) return false; stmt.Expressions.Add(arg);
                        while (PeekTokenKind() == TokenId.Comma)
                        {
                            Advance(); if (!ParseOrExpression(out arg)) return false; stmt.Expressions.Add(arg);
                        }
                    }
                    if (!ExpectToken(TokenId.CloseParen)) return false;
                }
                // An optional FOR name is stored in Condition.
                if (PeekTokenKind() == TokenId.For)
                {
                    Advance(); if (!ParseObjectName(out QualifiedNameExpression corr)) return false; stmt.Condition = corr;
                }
                break;
            case TokenId.Specific:
                // SPECIFIC also requires FUNCTION or METHOD before the name, but takes no argument
                // list and no FOR clause.
                Advance(); stmt.SetByKind(ByKind.Specific);
                switch (PeekTokenKind())
                {
                    case TokenId.Function: Advance(); stmt.SetRoutineKind(RoutineKind.Function); break;
                    case TokenId.Method:   Advance(); stmt.SetRoutineKind(RoutineKind.Method);   break;
                    default: return false;
                }
                if (!ParseObjectName(out QualifiedNameExpression sfunc)) return false; stmt.Source = sfunc;
                break;
            default:
                {
                    // A bare routine name is accepted when the routine-name table, a colon or a
                    // plain column name allows it. Otherwise ORDER FULL BY fails.
                    var names = GetRoutineNameStartTokens();
                    if (names[(int)LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.Colon) || IsPlainColumnName())
                    {
                        if (!ParseObjectName(out QualifiedNameExpression rfunc)) return false; stmt.Source = rfunc;
                    }
                    else
                        return false;
                    break;
                }
        }
        stmt.EndOffset = Token.EndOffset;
        return true;
    }

    // word SCHEMA name AT 'location'
    private bool ParseRenameStatement(out CompoundStatement6 stmt)
    {
        // The first word is parsed as a name whatever it is, because the dispatcher only checked
        // that SCHEMA comes next. For CREATE kind SCHEMA s AT 'path', Source gets kind, Body gets
        // s and Alternative gets 'path'.
        stmt = new CompoundStatement6(LookAheadToken.TextRange);
        if (!ParseObjectName(out IdentifierNode kind)) return false;
        stmt.Source = kind;
        if (!ExpectToken(TokenId.Schema)) return false;
        if (!ParseObjectName(out QualifiedNameExpression name)) return false;
        stmt.Body = name;
        if (!ExpectToken(TokenId.At)) return false;
        // The location after AT is read with ParseNameToken and is required.
        if (!ParseNameToken(out var location)) return false;
        stmt.Alternative = location;
        stmt.EndOffset = Token.EndOffset;
        return true;
    }
}
