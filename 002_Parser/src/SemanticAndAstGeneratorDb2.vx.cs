/*
 * Turns a Db2 token stream into syntax-tree nodes by recursive descent. MatchCompilationUnit loops
 * over top-level statements. ParseCreateStatement reads CREATE [OR REPLACE] and hands the object
 * keyword to one parser per kind, and each parser fills one node and returns false at the first
 * token it cannot accept. All methods share the base class cursor: CurrentTokenId and
 * LookAheadToken look at the next token, Advance and ConsumeToken step over it, and Token is the
 * last one consumed, whose EndOffset closes each node. Tables such as StatementStartTokens are
 * indexed by token id, and a nonzero entry means the token can begin that construct.
 */
using Parser.Db2;
using Parser.Db2.Ast;
using Db2TokenId = Parser.Db2.TokenId;

internal sealed partial class Db2SemanticParser : Parser.Base.BaseSemantic
{
    /// <summary>
    /// Parses "name IS string" into a ListItem, with the name as Left and the ParseHostVariable
    /// result as Right. Any missing part makes it fail, leaving the node only partly filled.
    /// </summary>
    private bool ParseIdentifierPair(out ListItem a)
    {
        // The node starts where the lookahead token starts and is given its end only after every
        // part is consumed. Nearly every method below uses the same start/end pattern.
        a = new ListItem(LookAheadToken.TextRange);
        IdentifierExpression b;
        if (!ParseName(out b))
        {
            return false;
        }
        a.Left = b;
        if (!ConsumeToken(Db2TokenId.Is)) { return false; }
        StringLiteralNode c;
        if (!ParseHostVariable(out c))
        {
            return false;
        }
        a.Right = c;
        // Token is the last consumed token, so the node ends at the close of the string literal.
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one column inside CREATE NICKNAME (...). It reads an optional leading keyword from
    /// OptionalColumnKeywordTokens, a required identifier, an optional data type, and then any
    /// number of column options.
    /// </summary>
    private bool ParseNicknameDefinition(out ColumnDefinitionNode8 a)
    {
        a = new ColumnDefinitionNode8(LookAheadToken.TextRange);
        // The optional keyword is dropped without being recorded, so "COLUMN c INT" and "c INT"
        // produce the same node.
        if (OptionalColumnKeywordTokens[(int)LookAheadToken.Id] != 0)
        {
            Advance();
        }
        IdentifierExpression b;
        if (!ParseIdentifier(out b)) { return false; }
        a.ColumnName = b;

        // The data type is optional; the column can go straight from its name to options or to the
        // comma or parenthesis that ends it.
        if (DataTypeStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseDataType(out DataTypeNode d)) { return false; }
            a.DataType = d;
        }

        // Besides the ordinary option starters, COMPACT and LOGGED also start an option, as does a
        // NOT that NextTokenIn pairs with one of them. A NOT followed by anything else ends the
        // loop and is left for the caller.
        while (ColumnOptionStartTokens[(int)LookAheadToken.Id] != 0 ||
            CurrentTokenId() is Db2TokenId.Compact or Db2TokenId.Logged ||
            LookAheadIs2(Db2TokenId.Not) && NextTokenIn(new[] { Db2TokenId.Compact, Db2TokenId.Logged }))
        {
            if (!ParseColumnOption(out ColumnConstraintNode2 c)) { return false; }
            a.ColumnOptions.Add(c);
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Handles the clause after a leading keyword that the caller has already matched, which
    /// Advance skips unchecked. WORK is optional and HOLD is optional. Either, both or neither may
    /// follow, but only in that order.
    /// </summary>
    private bool ParseWorkHold(out CommitTransactionStatement a)
    {
        a = new CommitTransactionStatement(LookAheadToken.TextRange);
        Advance();
        if (CurrentTokenId() == Db2TokenId.Work)
        {
            Advance();
        }
        if (CurrentTokenId() == Db2TokenId.Hold)
        {
            Advance();
            a.SetHasWork(true);
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Top-level loop with error recovery. It always returns true. Tokens that cannot start a
    /// statement, and statements that fail to parse, are collected into one pending error span
    /// between errorStart and errorEnd, and FlushErrors hands that span to the unit. Good
    /// statements are added in source order.
    /// </summary>
    public override bool MatchCompilationUnit(out Parser.Base.BaseCompilationUnit a)
    {
        CompilationUnit = a = new Parser.Db2.Ast.CompilationUnit(LookAheadToken.TextRange);
        Statement b = null;
        // A value of -1 in both markers means no error span is pending. SkipUnrecognizedToken
        // opens or extends the span, and FlushErrors closes it through its ref arguments.
        int errorStart = -1;
        int errorEnd = -1;
        while (!IsAtEnd)
        {
            // A statement can begin with a statement keyword or with a label, meaning a
            // non-reserved word followed by a colon, as in "L1: BEGIN ...".
            if (StatementStartTokens[(int)LookAheadToken.Id] != 0 ||
                IsNonReservedWord() && IsSecondTokenId(Db2TokenId.Colon))
            {
                if (ParseStatement(out b))
                {
                    // The pending error span is flushed before the new statement is added, so an
                    // error region always comes before the statement that follows it.
                    FlushErrors(a, ref errorStart, ref errorEnd);
                    // Success can still yield a null statement, which is not added.
                    if (b != null)
                    {
                        a.AddStatement(b);
                    }
                }
                else
                {
                    // A failed parse can still return the partial node it built. The error span is
                    // stretched to that node's end so the skipped text covers what was consumed,
                    // and then one more token is skipped so the loop always moves forward.
                    if (b != null)
                    {
                        errorEnd = b.TextRange.EndOffset;
                    }
                    SkipUnrecognizedToken(ref errorStart, ref errorEnd);
                }
            }
            else
            {
                SkipUnrecognizedToken(ref errorStart, ref errorEnd);
            }
        }
        // Reports any error span that runs to the end of the input.
        FlushErrors(a, ref errorStart, ref errorEnd);
        // The unit's end is only updated when Token is something other than the base NullValue
        // token. Otherwise the range from the constructor is kept.
        if (Token.Id != Parser.Base.Token.NullValue.Id)
        {
            a.EndOffset = Token.EndOffset;
        }
        return true;
    }

    /// <summary>
    /// Parses a compound block after its opening keyword. It reads optional ATOMIC or NOT ATOMIC,
    /// then statements up to END, then an optional end label.
    /// </summary>
    private bool ParseCompoundStatement(out CompoundStatement9 a)
    {
        a = new CompoundStatement9(LookAheadToken.TextRange);
        Advance();
        // Without ATOMIC or NOT, atomicity is left at the node's default. NOT must be followed by
        // ATOMIC, or the whole block fails.
        switch (CurrentTokenId())
        {
            case Db2TokenId.Atomic:
                Advance();
                a.SetAtomicity(CompoundAtomicity.Atomic);
                break;
            case Db2TokenId.Not:
                Advance();
                if (!ConsumeToken(Db2TokenId.Atomic)) { return false; }
                a.SetAtomicity(CompoundAtomicity.NotAtomic);
                break;
        }

        // There is no separator check between statements, and each statement parser decides how
        // much it takes. Any failure inside aborts the block.
        while (!LookAheadIs2(Db2TokenId.End))
        {
            if (!ParseStatement(out Statement b)) { return false; }
            a.Statements.Add(b);
        }

        if (!ConsumeToken(Db2TokenId.End)) { return false; }
        // A non-reserved word after END is read as the closing label, for example "END L1".
        if (IsNonReservedWord())
        {
            if (!ParseIdentifier(out IdentifierExpression c)) { return false; }
            a.EndLabel = c;
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// After the leading keyword it needs NO or YES, and any other token fails. YES may be refined
    /// by STATIC or ADAPTIVE. For example, "YES ADAPTIVE" first sets Yes and then overwrites it
    /// with YesAdaptive.
    /// </summary>
    private bool ParseCompressOption(out CompressionNode a)
    {
        a = new CompressionNode(LookAheadToken.TextRange);
        Advance();
        switch (CurrentTokenId())
        {
            case Db2TokenId.No:
                Advance();
                a.SetCompressType(CompressType.No);
                break;
            case Db2TokenId.Yes:
                Advance();
                a.SetCompressType(CompressType.Yes);
                switch (CurrentTokenId())
                {
                    case Db2TokenId.Static:
                        Advance();
                        a.SetCompressType(CompressType.YesStatic);
                        break;
                    case Db2TokenId.Adaptive:
                        Advance();
                        a.SetCompressType(CompressType.YesAdaptive);
                        break;
                }
                break;
            default:
                return false;
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword, then requires TRANSACTION. No other content is recorded.
    /// </summary>
    private bool ParseEndTransaction(out Db2OtherStatement a)
    {
        a = new Db2OtherStatement(LookAheadToken.TextRange);
        Advance();
        if (!ConsumeToken(Db2TokenId.Transaction)) { return false; }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// After the leading keyword, RESET marks the node as negated. TO starts a chain of optional
    /// parts in which each one is only tried when the one before it was present: "TO q [USER q
    /// [USING e [NEW e CONFIRM e]]]". Any other token leaves the node empty but still succeeds.
    /// </summary>
    private bool ParseResetOrSetUser(out ConditionalStatement4 a)
    {
        a = new ConditionalStatement4(LookAheadToken.TextRange);
        Advance();
        switch (CurrentTokenId())
        {
            case Db2TokenId.Reset:
                Advance();
                a.SetIsNegated(true);
                break;
            case Db2TokenId.To:
                Advance();
                if (!ParseQualifiedName(out QualifiedName2 b)) { return false; }
                a.FirstTarget = b;
                if (CurrentTokenId() == Db2TokenId.User)
                {
                    Advance();
                    if (!ParseQualifiedName(out QualifiedName2 c)) { return false; }
                    a.SecondTarget = c;
                    if (CurrentTokenId() == Db2TokenId.Using)
                    {
                        Advance();
                        if (!ParseOrExpression(out Expression d)) { return false; }
                        a.FirstExpression = d;
                        // NEW must be followed by CONFIRM and a third expression. After NEW,
                        // nothing is optional any more.
                        if (CurrentTokenId() == Db2TokenId.New)
                        {
                            Advance();
                            if (!ParseOrExpression(out Expression e)) { return false; }
                            a.SecondExpression = e;
                            if (!ConsumeToken(Db2TokenId.Confirm)) { return false; }
                            if (!ParseOrExpression(out Expression f)) { return false; }
                            a.ThirdExpression = f;
                        }
                    }
                }
                break;
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Needs at least one alteration item. Further items are read while the lookahead is in
    /// AlterationItemStartTokens, and no separator is used.
    /// </summary>
    private bool ParseStatementList(out ValueListNode3 a)
    {
        a = new ValueListNode3(LookAheadToken.TextRange);
        ConstraintAlterationItem b;
        if (!ParseAlterationItem(out b)) { return false; }
        a.Values.Add(b);
        while (AlterationItemStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseAlterationItem(out ConstraintAlterationItem c)) { return false; }
            a.Values.Add(c);
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Same loop as ParseStatementList, but zero items is allowed, which gives an empty Clauses
    /// list that still succeeds.
    /// </summary>
    private bool ParseStatementBlock(out ConstraintOptions a)
    {
        a = new ConstraintOptions(LookAheadToken.TextRange);
        while (AlterationItemStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseAlterationItem(out ConstraintAlterationItem c)) { return false; }
            a.Clauses.Add(c);
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "[AS] alias [(name, ...)]". The alias goes to Head and the column names to Rest. If a
    /// parenthesis is present, it must hold at least one name.
    /// </summary>
    private bool ParseAliasWithColumns(out ArgumentListNode2 a)
    {
        a = new ArgumentListNode2(LookAheadToken.TextRange);
        if (CurrentTokenId() == Db2TokenId.As)
        {
            Advance();
        }
        IdentifierExpression b;
        if (!ParseIdentifier(out b)) { return false; }
        a.Head = b;
        if (CurrentTokenId() == Db2TokenId.OpenParen)
        {
            Advance();
            if (!ParseName(out IdentifierExpression d)) { return false; }
            a.Rest.Add(d);
            while (CurrentTokenId() == Db2TokenId.Comma)
            {
                Advance();
                IdentifierExpression c;
                if (!ParseName(out c)) { return false; }
                a.Rest.Add(c);
            }
            if (!ConsumeToken(Db2TokenId.CloseParen)) { return false; }
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Dispatches CREATE statements. The object keyword is still current when a sub-parser is
    /// called, so each sub-parser steps over it itself, except ParseCreateIndex, which has to see
    /// UNIQUE. A keyword that is not listed returns false with the output still null.
    /// </summary>
    private bool ParseCreateStatement(out Statement a)
    {
        a = null;
        int startOffset = LookAheadToken.StartOffset;
        bool orReplace = false;
        Advance();
        // OR must be followed by REPLACE. The flag is held until the object kind is known.
        if (CurrentTokenId() == Db2TokenId.Or)
        {
            Advance();
            if (!ConsumeToken(Db2TokenId.Replace)) { return false; }
            orReplace = true;
        }

        switch (CurrentTokenId())
        {
            case Db2TokenId.Table:
                if (!ParseCreateTable(out CreateTableStatement2 table)) { return false; }
                a = table;
                break;
            case Db2TokenId.View:
                if (!ParseCreateView(out CreateViewStatement5 view)) { return false; }
                a = view;
                break;
            case Db2TokenId.Index:
            // UNIQUE is routed to the index parser, which reads "UNIQUE INDEX ...".
            case Db2TokenId.Unique:
                if (!ParseCreateIndex(out CreateIndexStatement index)) { return false; }
                a = index;
                break;
            case Db2TokenId.Role:
                if (!ParseCreateRole(out CreateRoleStatement role)) { return false; }
                a = role;
                break;
            case Db2TokenId.Schema:
                if (!ParseCreateSchema(out CreateSchemaStatement schema)) { return false; }
                a = schema;
                break;
            case Db2TokenId.Sequence:
                if (!ParseCreateSequence(out CreateSequenceStatement sequence)) { return false; }
                a = sequence;
                break;
            case Db2TokenId.Nickname:
                if (!ParseCreateNickname(out NicknameStatement nickname)) { return false; }
                a = nickname;
                break;
            case Db2TokenId.Wrapper:
                if (!ParseCreateWrapper(out MergeStatement7 wrapper)) { return false; }
                a = wrapper;
                break;
            case Db2TokenId.Server:
                if (!ParseCreateServer(out CompoundStatement10 server)) { return false; }
                a = server;
                break;
            case Db2TokenId.Type:
                if (!ParseCreateType(out CreateTypeStatement type)) { return false; }
                a = type;
                break;
            case Db2TokenId.User:
                if (!ParseCreateUser(out AlterItemsStatement user)) { return false; }
                a = user;
                break;
            case Db2TokenId.Variable:
                if (!ParseCreateVariable(out AccessControlStatement variable)) { return false; }
                a = variable;
                break;
            case Db2TokenId.Procedure:
                if (!ParseCreateProcedure(out CreateProcedureStatement2 procedure)) { return false; }
                a = procedure;
                break;
            case Db2TokenId.Function:
                if (!ParseCreateFunction(out CreateFunctionStatement3 function)) { return false; }
                a = function;
                break;
            case Db2TokenId.Trigger:
                if (!ParseCreateTrigger(out TriggerDefinition trigger)) { return false; }
                a = trigger;
                break;
            default:
                return false;
        }

        a.StartOffset = startOffset;
        // OR REPLACE is only stored for views, procedures, functions and triggers. For the other
        // kinds it is accepted and then dropped.
        if (orReplace)
        {
            if (a is CreateViewStatement5 b)
            {
                b.SetOrReplace(true);
            }
            else if (a is CreateProcedureStatement2 c)
            {
                c.SetIsOrReplace(true);
            }
            else if (a is CreateFunctionStatement3 d)
            {
                d.SetFlag(true);
            }
            else if (a is TriggerDefinition e)
            {
                e.SetReplaceFlag(true);
            }
        }
        // Any end offset the sub-parser set is overwritten with the same last-token end.
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses the rest of CREATE FUNCTION: name, optional parameter list, required RETURNS,
    /// characteristics, and an optional body.
    /// </summary>
    private bool ParseCreateFunction(out CreateFunctionStatement3 a)
    {
        a = new CreateFunctionStatement3(LookAheadToken.TextRange);
        Advance();
        QualifiedName2 b;
        if (!ParseQualifiedName(out b))
        {
            return false;
        }
        a.Name = b;

        if (CurrentTokenId() == Db2TokenId.OpenParen)
        {
            Advance();
            // "f()" is allowed. The parameter list is only read when the first token can start a
            // parameter. Otherwise the closing parenthesis is expected straight away.
            if (ParameterStartTokens[(int)LookAheadToken.Id] != 0)
            {
                if (!ParseParameterDeclaration(out ArgumentDefinition d)) { return false; }
                a.Parameters.Add(d);
                while (CurrentTokenId() == Db2TokenId.Comma)
                {
                    Advance();
                    ArgumentDefinition c;
                    if (!ParseParameterDeclaration(out c)) { return false; }
                    a.Parameters.Add(c);
                }
            }

            if (!ConsumeToken(Db2TokenId.CloseParen)) { return false; }
        }

        if (!ConsumeToken(Db2TokenId.Returns)) { return false; }

        // RETURNS TABLE needs at least one column in parentheses. Any other return form must start
        // a data type, and if neither fits the function fails.
        if (CurrentTokenId() == Db2TokenId.Table)
        {
            Advance();
            if (!ConsumeToken(Db2TokenId.OpenParen)) { return false; }
            if (!ParseParameterDeclaration(out ArgumentDefinition e)) { return false; }
            a.ReturnColumns.Add(e);
            while (CurrentTokenId() == Db2TokenId.Comma)
            {
                Advance();
                if (!ParseParameterDeclaration(out ArgumentDefinition f)) { return false; }
                a.ReturnColumns.Add(f);
            }
            if (!ConsumeToken(Db2TokenId.CloseParen)) { return false; }
        }
        else if (DataTypeStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseDataType(out DataTypeNode g)) { return false; }
            a.ReturnType = g;
        }
        else
        {
            return false;
        }

        // Characteristics come before the body and are kept in source order in Attributes.
        while (RoutineCharacteristicStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseRoutineCharacteristic(out RoutineCharacteristicClause h)) { return false; }
            a.Attributes.Add(h);
        }

        // The body is optional. It is either SOURCE with a name and an optional list of argument
        // types, or any statement, a labelled one included. For example, "SOURCE f(INTEGER,
        // VARCHAR(10))" sets SpecificName to f and puts two data types in BodyOptions.
        if (FunctionBodyStartTokens[(int)LookAheadToken.Id] != 0 ||
            IsNonReservedWord() && IsSecondTokenId(Db2TokenId.Colon))
        {
            if (CurrentTokenId() == Db2TokenId.Source)
            {
                Advance();
                if (!ParseQualifiedName(out QualifiedName2 i)) { return false; }
                a.SpecificName = i;
                if (LookAheadIs2(Db2TokenId.OpenParen))
                {
                    Advance();
                    // An empty type list "f()" is allowed here as well.
                    if (DataTypeStartTokens[(int)LookAheadToken.Id] != 0)
                    {
                        if (!ParseDataType(out DataTypeNode j)) { return false; }
                        a.BodyOptions.Add(j);
                        while (CurrentTokenId() == Db2TokenId.Comma)
                        {
                            Advance();
                            if (!ParseDataType(out DataTypeNode l)) { return false; }
                            a.BodyOptions.Add(l);
                        }
                    }
                    if (!ConsumeToken(Db2TokenId.CloseParen)) { return false; }
                }
            }
            else if (StatementStartTokens[(int)LookAheadToken.Id] != 0 ||
                IsNonReservedWord() && IsSecondTokenId(Db2TokenId.Colon))
            {
                Statement k;
                if (!ParseStatement(out k))
                {
                    return false;
                }
                a.Body = k;
            }
            else
            {
                return false;
            }
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Unlike the other CREATE parsers it does not call Advance first, because the current token
    /// may be UNIQUE. It parses "[UNIQUE] INDEX name ON table (item, ...)" followed by any options.
    /// </summary>
    private bool ParseCreateIndex(out CreateIndexStatement a)
    {
        a = new CreateIndexStatement(LookAheadToken.TextRange);
        // The type starts as Standard and is only upgraded when UNIQUE is present.
        a.SetIndexType(IndexType.Standard);
        if (CurrentTokenId() == Db2TokenId.Unique)
        {
            Advance();
            a.SetIndexType(IndexType.Unique);
        }

        if (!ConsumeToken(Db2TokenId.Index)) { return false; }

        if (!ParseQualifiedName2(out QualifiedName2 indexName)) { return false; }
        a.IndexNameNode = indexName;

        if (!ConsumeToken(Db2TokenId.On)) { return false; }

        if (!ParseQualifiedName2(out QualifiedName2 tableName)) { return false; }
        a.TableNode = tableName;
        if (!ConsumeToken(Db2TokenId.OpenParen)) { return false; }

        // At least one index item is required inside the parentheses.
        if (!ParseIndexItem(out IndexItem indexer)) { return false; }
        a.IndexItems.Add(indexer);
        while (CurrentTokenId() == Db2TokenId.Comma)
        {
            Advance();
            if (!ParseIndexItem(out IndexItem c)) { return false; }
            a.IndexItems.Add(c);
        }

        if (!ConsumeToken(Db2TokenId.CloseParen)) { return false; }

        while (IndexOptionStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseIndexOption(out IndexOptions indexRelationOption)) { return false; }
            a.ExtraItems.Add(indexRelationOption);
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A nickname has two forms, and any other token after the name fails. A parenthesis starts
    /// local column definitions, separated by commas, with at least one. FOR starts a qualified
    /// name as the target.
    /// </summary>
    private bool ParseCreateNickname(out NicknameStatement a)
    {
        a = new NicknameStatement(LookAheadToken.TextRange);
        Advance();
        IdentifierExpression b;
        if (!ParseIdentifier(out b))
        {
            return false;
        }
        a.Name = b;
        switch (CurrentTokenId())
        {
            case Db2TokenId.OpenParen:
                Advance();
                a.SetNicknameType(NicknameType.DataDefinition);
                if (!ParseNicknameDefinition(out ColumnDefinitionNode8 d)) { return false; }
                a.Nicknames.Add(d);
                while (CurrentTokenId() == Db2TokenId.Comma)
                {
                    Advance();
                    ColumnDefinitionNode8 c;
                    if (!ParseNicknameDefinition(out c)) { return false; }
                    a.Nicknames.Add(c);
                }
                if (!ConsumeToken(Db2TokenId.CloseParen)) { return false; }
                break;
            case Db2TokenId.For:
                Advance();
                a.SetNicknameType(NicknameType.ForRemoteObject);
                if (!ParseQualifiedName(out QualifiedName2 e)) { return false; }
                a.Target = e;
                break;
            default:
                return false;
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Same structure as ParseCreateFunction but with no RETURNS. The parameter list, the
    /// characteristics and a single body statement are all optional, so "CREATE PROCEDURE p" on its
    /// own succeeds.
    /// </summary>
    private bool ParseCreateProcedure(out CreateProcedureStatement2 a)
    {
        a = new CreateProcedureStatement2(LookAheadToken.TextRange);
        Advance();
        QualifiedName2 b;
        if (!ParseQualifiedName(out b))
        {
            return false;
        }
        a.ProcedureName = b;
        if (CurrentTokenId() == Db2TokenId.OpenParen)
        {
            Advance();
            if (ParameterStartTokens[(int)LookAheadToken.Id] != 0)
            {
                if (!ParseParameterDeclaration(out ArgumentDefinition d)) { return false; }
                a.Parameters.Add(d);
                while (CurrentTokenId() == Db2TokenId.Comma)
                {
                    Advance();
                    ArgumentDefinition c;
                    if (!ParseParameterDeclaration(out c)) { return false; }
                    a.Parameters.Add(c);
                }
            }

            if (!ConsumeToken(Db2TokenId.CloseParen)) { return false; }
        }

        while (RoutineCharacteristicStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseRoutineCharacteristic(out RoutineCharacteristicClause f)) { return false; }
            a.Clauses.Add(f);
        }

        if (StatementStartTokens[(int)LookAheadToken.Id] != 0 ||
            IsNonReservedWord() && IsSecondTokenId(Db2TokenId.Colon))
        {
            if (!ParseStatement(out Statement e)) { return false; }
            a.Body = e;
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Only a role name is read. Anything after it is left for the caller.
    /// </summary>
    private bool ParseCreateRole(out CreateRoleStatement a)
    {
        a = new CreateRoleStatement(LookAheadToken.TextRange);
        Advance();
        IdentifierExpression b;
        if (!ParseName(out b))
        {
            return false;
        }
        a.Name = b;
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Every part after SCHEMA is optional: a name, AUTHORIZATION owner, a DATA CAPTURE clause, and
    /// then nested CREATE or GRANT statements that belong to the schema.
    /// </summary>
    private bool ParseCreateSchema(out CreateSchemaStatement a)
    {
        a = new CreateSchemaStatement(LookAheadToken.TextRange);
        Advance();
        // The name is only taken when the token can start a schema name, so "CREATE SCHEMA
        // AUTHORIZATION u" leaves SchemaNameNode unset.
        if (SchemaNameStartTokens[(int)LookAheadToken.Id] != 0)
        {
            IdentifierExpression b;
            if (!ParseName(out b))
            {
                return false;
            }
            a.SchemaNameNode = b;
        }
        if (CurrentTokenId() == Db2TokenId.Authorization)
        {
            Advance();
            IdentifierExpression c;
            if (!ParseName(out c))
            {
                return false;
            }
            a.OwnerNameNode = c;
        }
        if (CurrentTokenId() == Db2TokenId.Data)
        {
            if (!ParseDataCapture(out DataCaptureClause d)) { return false; }
            a.Body = d;
        }
        // The nested statements go through the general ParseStatement, and one failure fails the
        // whole schema.
        while (LookAheadIn(new[] { Db2TokenId.Create, Db2TokenId.Grant }))
        {
            if (!ParseStatement(out Statement e)) { return false; }
            a.Statements.Add(e);
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "name [AS type] option*". The options go to Options in the order they appear.
    /// </summary>
    private bool ParseCreateSequence(out CreateSequenceStatement a)
    {
        a = new CreateSequenceStatement(LookAheadToken.TextRange);
        Advance();
        IdentifierExpression b;
        if (!ParseName(out b))
        {
            return false;
        }
        a.Name = b;
        if (CurrentTokenId() == Db2TokenId.As)
        {
            Advance();
            if (!ParseDataType(out DataTypeNode c)) { return false; }
            a.DataType = c;
        }
        while (SequenceOptionStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseSequenceOption(out SequenceOptions3 d)) { return false; }
            a.Options.Add(d);
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses CREATE SERVER. The name goes to Head, then optional TYPE and VERSION, the required
    /// WRAPPER name in Tail, optional AUTHORIZATION with PASSWORD, and optional OPTIONS pairs. The
    /// node's members are named after other uses and are taken here as they stand.
    /// </summary>
    private bool ParseCreateServer(out CompoundStatement10 a)
    {
        a = new CompoundStatement10(LookAheadToken.TextRange);
        Advance();
        IdentifierExpression b;
        if (!ParseIdentifier(out b))
        {
            return false;
        }
        a.Head = b;
        if (CurrentTokenId() == Db2TokenId.Type)
        {
            Advance();
            if (!ParseName(out IdentifierExpression c)) { return false; }
            a.Condition = c;
            // A second name after a slash is joined to the first. ParseAt builds one identifier
            // from the start of the first name to the end of the second, so "a/b" is stored as a
            // single Condition.
            if (LookAheadIs2(Db2TokenId.Division))
            {
                Advance();
                if (!ParseName(out IdentifierExpression d)) { return false; }
                a.Condition = IdentifierExpression.ParseAt(this, a.Condition.StartOffset, d.EndOffset);
            }
        }
        if (CurrentTokenId() == Db2TokenId.Version)
        {
            Advance();
            switch (CurrentTokenId())
            {
                // A version can be a string, or a real literal with an optional ".integer" tail.
                // For example, the tokens "9.7", ".", "1" give a Middle identifier running from
                // the start of 9.7 to the end of 1.
                case Db2TokenId.StringLiteral:
                    if (!ParseHostVariable(out StringLiteralNode e)) { return false; }
                    a.Predicate = e;
                    break;
                case Db2TokenId.RealLiteral:
                    Advance();
                    // This builds on the real literal just consumed, using TokenText and the range
                    // of Token.
                    IdentifierExpression version = new IdentifierExpression(TokenText, Token.TextRange);
                    a.Middle = IdentifierExpression.ParseRange(this, version.TextRange);
                    if (CurrentTokenId() == Db2TokenId.Dot)
                    {
                        Advance();
                        if (!ParseTokenLiteral(out IntegerLiteralNode2 f)) { return false; }
                        a.Middle = IdentifierExpression.ParseAt(this, version.StartOffset, f.EndOffset);
                    }
                    break;
                default:
                    return false;
            }
        }
        // WRAPPER is required, and the server fails without it.
        if (!ConsumeToken(Db2TokenId.Wrapper)) { return false; }
        if (!ParseIdentifier(out IdentifierExpression g)) { return false; }
        a.Tail = g;
        if (CurrentTokenId() == Db2TokenId.Authorization)
        {
            Advance();
            if (!ParseIdentifier(out IdentifierExpression h)) { return false; }
            a.Fallback = h;
            // AUTHORIZATION must come with PASSWORD, and both values are read as identifiers.
            if (!ConsumeToken(Db2TokenId.Password)) { return false; }
            if (!ParseIdentifier(out IdentifierExpression i)) { return false; }
            a.Epilogue = i;
        }
        // OPTIONS needs at least one pair inside the parentheses.
        if (CurrentTokenId() == Db2TokenId.Options)
        {
            Advance();
            if (!ConsumeToken(Db2TokenId.OpenParen)) { return false; }
            if (!ParseColumnTypeDefinition(out PairNode4 j)) { return false; }
            a.Items.Add(j);
            while (CurrentTokenId() == Db2TokenId.Comma)
            {
                Advance();
                if (!ParseColumnTypeDefinition(out PairNode4 k)) { return false; }
                a.Items.Add(k);
            }
            if (!ConsumeToken(Db2TokenId.CloseParen)) { return false; }
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses CREATE TYPE: name, an optional UNDER parent kept in Tablespace, an optional AS (...)
    /// column list with at least one entry, type members, and then method specifications separated
    /// by commas.
    /// </summary>
    private bool ParseCreateType(out CreateTypeStatement a)
    {
        a = new CreateTypeStatement(LookAheadToken.TextRange);
        Advance();
        QualifiedName2 b;
        if (!ParseQualifiedName(out b))
        {
            return false;
        }
        a.Name = b;
        if (CurrentTokenId() == Db2TokenId.Under)
        {
            Advance();
            QualifiedName2 c;
            if (!ParseQualifiedName(out c))
            {
                return false;
            }
            a.Tablespace = c;
        }

        if (CurrentTokenId() == Db2TokenId.As)
        {
            Advance();
            if (!ConsumeToken(Db2TokenId.OpenParen))
            {
                return false;
            }

            FilteredSourceNode d;
            if (!ParseColumnConstraint(out d))
            {
                return false;
            }
            a.Columns.Add(d);
            while (CurrentTokenId() == Db2TokenId.Comma)
            {
                Advance();
                FilteredSourceNode e;
                if (!ParseColumnConstraint(out e))
                {
                    return false;
                }
                a.Columns.Add(e);
            }
            if (!ConsumeToken(Db2TokenId.CloseParen))
            {
                return false;
            }
        }

        // Type members have no separator. The loop runs while the lookahead is in
        // TypeMemberStartTokens.
        while (TypeMemberStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseTypeMember(out TypeMember f))
            {
                return false;
            }
            a.Indexes.Add(f);
        }

        // Method specifications start with METHOD or OVERRIDING and are separated by commas. Once
        // one is read, every comma must be followed by another.
        if (CurrentTokenId() is Db2TokenId.Method or Db2TokenId.Overriding)
        {
            if (!ParseMethodSpecification(out FlaggedQuery h)) { return false; }
            a.Constraints.Add(h);
            while (CurrentTokenId() == Db2TokenId.Comma)
            {
                Advance();
                if (!ParseMethodSpecification(out FlaggedQuery i)) { return false; }
                a.Constraints.Add(i);
            }
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "name type [DEFAULT expr | CONSTANT expr]". The data type is required. DEFAULT fills
    /// FirstArgument and CONSTANT fills SecondArgument, and only one of the two is read.
    /// </summary>
    private bool ParseCreateVariable(out AccessControlStatement a)
    {
        a = new AccessControlStatement(LookAheadToken.TextRange);
        Advance();
        QualifiedName2 b;
        if (!ParseQualifiedName(out b))
        {
            return false;
        }
        a.Grantee = b;
        DataTypeNode c;
        if (!ParseDataType(out c))
        {
            return false;
        }
        a.ObjectName = c;
        switch (CurrentTokenId())
        {
            case Db2TokenId.Default:
                Advance();
                if (!ParseOrExpression(out Expression d)) { return false; }
                a.FirstArgument = d;
                break;
            case Db2TokenId.Constant:
                Advance();
                if (!ParseOrExpression(out Expression e)) { return false; }
                a.SecondArgument = e;
                break;
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses "name [LIBRARY string] [OPTIONS (pair, ...)]". Both clauses are optional but must
    /// come in this order. If OPTIONS is present it needs at least one pair.
    /// </summary>
    private bool ParseCreateWrapper(out MergeStatement7 a)
    {
        a = new MergeStatement7(LookAheadToken.TextRange);
        Advance();
        IdentifierExpression b;
        if (!ParseIdentifier(out b))
        {
            return false;
        }
        a.Target = b;
        if (CurrentTokenId() == Db2TokenId.Library)
        {
            Advance();
            StringLiteralNode e;
            if (!ParseHostVariable(out e))
            {
                return false;
            }
            a.Source = e;
        }
        if (CurrentTokenId() == Db2TokenId.Options)
        {
            Advance();
            if (!ConsumeToken(Db2TokenId.OpenParen)) { return false; }

            PairNode4 c;
            if (!ParseColumnTypeDefinition(out c)) { return false; }
            a.Clauses.Add(c);
            while (CurrentTokenId() == Db2TokenId.Comma)
            {
                Advance();
                PairNode4 d;
                if (!ParseColumnTypeDefinition(out d)) { return false; }
                a.Clauses.Add(d);
            }

            if (!ConsumeToken(Db2TokenId.CloseParen)) { return false; }
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Steps over the leading keyword, which the schema parser checks as DATA, then requires
    /// CAPTURE followed by NONE or CHANGES. Anything else fails.
    /// </summary>
    private bool ParseDataCapture(out DataCaptureClause a)
    {
        a = new DataCaptureClause(LookAheadToken.TextRange);
        Advance();
        if (!ConsumeToken(Db2TokenId.Capture)) { return false; }
        switch (CurrentTokenId())
        {
            case Db2TokenId.None:
                Advance();
                a.SetCaptureType(DataCaptureType.None);
                break;
            case Db2TokenId.Changes:
                Advance();
                a.SetCaptureType(DataCaptureType.Changes);
                break;
            default:
                return false;
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }
}
