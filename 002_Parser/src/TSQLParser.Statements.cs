/*
 * Parses fragments of SQL Server statements (DROP-style targets with an optional IF EXISTS,
 * trigger enable and disable targets, key and certificate encryption clauses, event session
 * ADD/DROP clauses and session options) into syntax nodes with source ranges. Every method follows
 * the same contract: it creates its node from the current lookahead token's range so the node
 * starts where the clause starts, moves the shared token cursor forward with Advance and
 * TryConsumeToken, and delegates names and expressions to helpers such as ParseIdentifier2 and
 * ParseMultipartName. On the first mismatch it returns false and leaves the cursor wherever it
 * stopped, since nothing here rewinds. On success it copies the end offset of the last consumed
 * token into the node. Several checks index byte tables such as MultipartNameStartTokens by token
 * id, where a nonzero entry means the token may begin that construct.
 */
using System;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    /// <summary>
    /// Skips the leading token without checking its kind, so it expects to be called only when the
    /// cursor sits on the clause keyword. It then requires POOL and a single identifier, which
    /// becomes Body. Example: with the cursor on a keyword followed by "POOL p", Body is p and the
    /// node ends at p.
    /// </summary>
    private bool ParseDropResourcePool(out WrapperStatement7 statement)
    {
        // The node is built before any check because the out parameter must be assigned on every
        // path, including the early false returns.
        statement = new WrapperStatement7(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Pool))
            return false;

        if (!ParseIdentifier2(out SimpleName name))
            return false;

        statement.Body = name;
        // Token is the last consumed token here, so EndOffset covers the whole clause. On a failed
        // path this line is never reached and EndOffset keeps whatever the constructor set.
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes one leading keyword, an optional IF EXISTS recorded through SetIsOrdered, then
    /// exactly one simple identifier (not a dotted name), which goes to Expression.
    /// </summary>
    private bool ParseDropRole(out SkipStatementNode statement)
    {
        statement = new SkipStatementNode(LookAheadToken.TextRange);

        Advance();

        // [ IF EXISTS ]
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            // IF must be followed by EXISTS; "IF x" fails here rather than treating IF as a name.
            if (!TryConsumeToken(TokenId.Exists))
                return false;

            statement.SetIsOrdered(true);
        }

        if (!ParseIdentifier2(out SimpleName name))
            return false;

        statement.Expression = name;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips one leading keyword and takes a single identifier as Body. No IF EXISTS form is
    /// accepted.
    /// </summary>
    private bool ParseDropRoute(out BodyStatement statement)
    {
        statement = new BodyStatement(LookAheadToken.TextRange);

        Advance();

        if (!ParseIdentifier2(out SimpleName name))
            return false;

        statement.Body = name;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes a leading keyword, optional IF EXISTS (SetEnabled), then a comma-separated list of
    /// one or more multipart names in Items. Example: "IF EXISTS a, s.b" yields the enabled flag
    /// and two items, a and s.b.
    /// </summary>
    private bool ParseDropRule(out ListStatementNode statement)
    {
        statement = new ListStatementNode(LookAheadToken.TextRange);

        Advance();

        // [ IF EXISTS ]
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Exists))
                return false;

            statement.SetEnabled(true);
        }

        if (!ParseMultipartName(out FullyQualifiedNameNode firstName))
            return false;

        statement.Items.Add(firstName);

        // The list ends at the first token that is not a comma. A trailing comma makes the
        // following ParseMultipartName call fail the whole clause.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseMultipartName(out FullyQualifiedNameNode nextName))
                return false;

            statement.Items.Add(nextName);
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword and stores one identifier in Expression. The shape matches
    /// ParseDropServerAuditSpecification but the node type differs.
    /// </summary>
    private bool ParseDropSchema(out SingleExpressionStatement2 statement)
    {
        statement = new SingleExpressionStatement2(LookAheadToken.TextRange);

        Advance();

        if (!ParseIdentifier2(out SimpleName name))
            return false;

        statement.Expression = name;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Requires POLICY directly after the skipped leading keyword and before the optional IF
    /// EXISTS, so the order is keyword, POLICY, IF EXISTS, name. The flag goes through SetFlag and
    /// the single multipart name goes to Target.
    /// </summary>
    private bool ParseDropSecurityPolicy(out FlagStatement2 statement)
    {
        statement = new FlagStatement2(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Policy))
            return false;

        // [ IF EXISTS ]
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Exists))
                return false;

            statement.SetFlag(true);
        }

        if (!ParseMultipartName(out FullyQualifiedNameNode target))
            return false;

        statement.Target = target;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Same list shape as ParseDropRule, but the IF EXISTS flag is recorded through SetAll on
    /// a TableListStatement.
    /// </summary>
    private bool ParseDropSequence(out TableListStatement statement)
    {
        statement = new TableListStatement(LookAheadToken.TextRange);

        Advance();

        // [ IF EXISTS ]
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Exists))
                return false;

            statement.SetAll(true);
        }

        if (!ParseMultipartName(out FullyQualifiedNameNode firstName))
            return false;

        statement.Items.Add(firstName);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseMultipartName(out FullyQualifiedNameNode nextName))
                return false;

            statement.Items.Add(nextName);
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Unlike its neighbours this method does not Advance first: the identifier is the current
    /// lookahead token itself, so the node range and the name start at the same token.
    /// </summary>
    private bool ParseDropServerAudit(out WrappedStatement9 statement)
    {
        statement = new WrappedStatement9(LookAheadToken.TextRange);

        if (!ParseIdentifier2(out SimpleName name))
            return false;

        statement.Inner = name;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips one leading keyword and stores one identifier as Expression.
    /// </summary>
    private bool ParseDropServerAuditSpecification(out ExpressionStatementNode statement)
    {
        statement = new ExpressionStatementNode(LookAheadToken.TextRange);

        Advance();

        if (!ParseIdentifier2(out SimpleName name))
            return false;

        statement.Expression = name;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips one leading keyword and stores one identifier as Name.
    /// </summary>
    private bool ParseDropServerRole(out SingleNameStatement2 statement)
    {
        statement = new SingleNameStatement2(LookAheadToken.TextRange);

        Advance();

        if (!ParseIdentifier2(out SimpleName name))
            return false;

        statement.Name = name;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips one leading keyword and stores one identifier as Inner.
    /// </summary>
    private bool ParseDropService(out WrapperStatement8 statement)
    {
        statement = new WrapperStatement8(LookAheadToken.TextRange);

        Advance();

        if (!ParseIdentifier2(out SimpleName name))
            return false;

        statement.Inner = name;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Does not skip a leading token; the lookahead itself must be CERTIFICATE or ASYMMETRIC, and
    /// anything else returns false. The certificate name is stored in Key, while the asymmetric key
    /// name is stored in Password.
    /// </summary>
    private bool ParseCryptoSource(out KeyProviderNode statement)
    {
        statement = new KeyProviderNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            // CERTIFICATE certificate_name
            case TokenId.Certificate:
                Advance();
                // The crypto type is set before the name is parsed, so a CERTIFICATE with a
                // missing name still leaves the type recorded on the failed node.
                statement.SetCryptoType(CryptoType.Certificate);

                if (!ParseIdentifier2(out SimpleName certificateName))
                    return false;

                statement.Key = certificateName;
                break;

            // ASYMMETRIC KEY key_name
            case TokenId.Asymmetric:
                Advance();

                if (!TryConsumeToken(TokenId.Key))
                    return false;

                // For ASYMMETRIC the type is set only after KEY is consumed, so "ASYMMETRIC"
                // without KEY leaves the type unset.
                statement.SetCryptoType(CryptoType.AsymmetricKey);

                if (!ParseIdentifier2(out SimpleName keyName))
                    return false;

                statement.Password = keyName;
                break;

            default:
                return false;
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips one leading keyword and collects one or more comma-separated multipart names into
    /// Items, with no IF EXISTS form.
    /// </summary>
    private bool ParseDropStatistics(out ItemListStatement statement)
    {
        statement = new ItemListStatement(LookAheadToken.TextRange);

        Advance();

        if (!ParseMultipartName(out FullyQualifiedNameNode firstName))
            return false;

        statement.Items.Add(firstName);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseMultipartName(out FullyQualifiedNameNode nextName))
                return false;

            statement.Items.Add(nextName);
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Optional IF EXISTS is recorded through SetIsEnabled, followed by exactly one multipart name
    /// in Target. A comma after it is not consumed here.
    /// </summary>
    private bool ParseDropSynonym(out OptionStatement4 statement)
    {
        statement = new OptionStatement4(LookAheadToken.TextRange);

        Advance();

        // [ IF EXISTS ]
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Exists))
                return false;

            statement.SetIsEnabled(true);
        }

        if (!ParseMultipartName(out FullyQualifiedNameNode target))
            return false;

        statement.Target = target;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Builds a DropStatement: a leading keyword, optional IF EXISTS (SetIfExists), then one or
    /// more comma-separated multipart names in DropTargets.
    /// </summary>
    private bool ParseDropTable(out DropStatement statement)
    {
        statement = new DropStatement(LookAheadToken.TextRange);

        Advance();

        // [ IF EXISTS ]
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Exists))
                return false;

            statement.SetIfExists(true);
        }

        if (!ParseMultipartName(out FullyQualifiedNameNode firstName))
            return false;

        statement.DropTargets.Add(firstName);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseMultipartName(out FullyQualifiedNameNode nextName))
                return false;

            statement.DropTargets.Add(nextName);
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses the trigger name list with an optional IF EXISTS flag (SetAllScope), then an optional
    /// ON DATABASE or ON ALL SERVER scope. Example: "IF EXISTS t1, t2 ON ALL SERVER" gives two
    /// names and scope OnAllServer.
    /// </summary>
    private bool ParseDropTriggerStatement(out DropTriggerStatement statement)
    {
        statement = new DropTriggerStatement(LookAheadToken.TextRange);

        Advance();

        // [ IF EXISTS ]
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Exists))
                return false;

            statement.SetAllScope(true);
        }

        if (!ParseMultipartName(out FullyQualifiedNameNode firstName))
            return false;

        statement.Names.Add(firstName);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseMultipartName(out FullyQualifiedNameNode nextName))
                return false;

            statement.Names.Add(nextName);
        }

        // The scope is reset to None before looking for ON, so a statement with no ON clause ends
        // with None rather than a constructor default.
        statement.SetScope(DropTriggerScope.None);

        // [ ON { DATABASE | ALL SERVER } ]
        if (GetLookAheadTokenKind() == TokenId.On)
        {
            Advance();

            // After ON only ALL SERVER or DATABASE is accepted. ON followed by any other token,
            // including ALL without SERVER, fails the clause.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.All:
                    Advance();

                    if (!TryConsumeToken(TokenId.Server))
                        return false;

                    statement.SetScope(DropTriggerScope.OnAllServer);
                    break;

                case TokenId.Database:
                    Advance();
                    statement.SetScope(DropTriggerScope.OnDatabase);
                    break;

                default:
                    return false;
            }
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// One leading keyword, optional IF EXISTS (SetEnabled), then a single multipart name stored as
    /// Body.
    /// </summary>
    private bool ParseDropType(out OptionalStatement2 statement)
    {
        statement = new OptionalStatement2(LookAheadToken.TextRange);

        Advance();

        // [ IF EXISTS ]
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Exists))
                return false;

            statement.SetEnabled(true);
        }

        if (!ParseMultipartName(out FullyQualifiedNameNode name))
            return false;

        statement.Body = name;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Same shape as ParseDropUser's siblings but the target is a simple identifier, so a
    /// dotted name stops after its first part and the dot is left for the caller.
    /// </summary>
    private bool ParseDropUser(out FlaggedStatement3 statement)
    {
        statement = new FlaggedStatement3(LookAheadToken.TextRange);

        Advance();

        // [ IF EXISTS ]
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Exists))
                return false;

            statement.SetFlag(true);
        }

        if (!ParseIdentifier2(out SimpleName name))
            return false;

        statement.Body = name;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Optional IF EXISTS is recorded through SetIsEnabled, and the comma-separated multipart names
    /// are gathered into Options.
    /// </summary>
    private bool ParseDropView(out OptionStatement statement)
    {
        statement = new OptionStatement(LookAheadToken.TextRange);

        Advance();

        // [ IF EXISTS ]
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Exists))
                return false;

            statement.SetIsEnabled(true);
        }

        if (!ParseMultipartName(out FullyQualifiedNameNode firstName))
            return false;

        statement.Options.Add(firstName);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseMultipartName(out FullyQualifiedNameNode nextName))
                return false;

            statement.Options.Add(nextName);
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips one leading keyword and stores one identifier as InnerStatement.
    /// </summary>
    private bool ParseDropWorkloadClassifier(out StatementWrapper2 statement)
    {
        statement = new StatementWrapper2(LookAheadToken.TextRange);

        Advance();

        if (!ParseIdentifier2(out SimpleName name))
            return false;

        statement.InnerStatement = name;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips one leading keyword and stores one identifier as Body.
    /// </summary>
    private bool ParseDropWorkloadGroup(out WrappedStatement5 statement)
    {
        statement = new WrappedStatement5(LookAheadToken.TextRange);

        Advance();

        if (!ParseIdentifier2(out SimpleName name))
            return false;

        statement.Body = name;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one identifier and, if a dot follows, a second one, then replaces Operand with a
    /// single SimpleName that spans both parts. There is no leading Advance, so the first part is
    /// the current lookahead token.
    /// </summary>
    private bool ParseQualifiedName(out OperandWrapperNode statement)
    {
        statement = new OperandWrapperNode(LookAheadToken.TextRange);

        SimpleName secondPart = null;
        // The start offset is captured before parsing so the merged name can span from the first
        // part's start to the second part's end.
        int startOffset = LookAheadToken.StartOffset;

        if (!ParseIdentifier2(out SimpleName firstPart))
            return false;

        statement.Operand = firstPart;

        // [ . name ]
        if (GetLookAheadTokenKind() == TokenId.Dot)
        {
            Advance();

            if (!ParseIdentifier2(out secondPart))
                return false;

            // The merged text is the first operand formatted into a string, then the string
            // returned by StringResolver for that constant, then the second part. Only two parts
            // are handled, so a second dot is left unconsumed.
            string combinedName = $"{statement.Operand}{StringResolver.GetString(-322504098)}{secondPart}";
            statement.Operand = new SimpleName(combinedName, new TextRange(startOffset, secondPart.EndOffset));
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips a leading keyword, requires TRIGGER, then either ALL (SetEnabled) or a comma-separated
    /// list of trigger names, then ON and a target that is an object name, DATABASE or ALL SERVER.
    /// Example: "TRIGGER t1, t2 ON DATABASE" gives two entries in Statements and target type
    /// Database.
    /// </summary>
    private bool ParseEnableTriggerStatement(out TriggerStatement4 statement)
    {
        statement = new TriggerStatement4(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Trigger))
            return false;

        // { ALL | trigger_name [ ,...n ] }
        if (GetLookAheadTokenKind() == TokenId.All)
        {
            Advance();
            statement.SetEnabled(true);
        }
        else if (MultipartNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseMultipartName(out FullyQualifiedNameNode firstName))
                return false;

            statement.Statements.Add(firstName);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseMultipartName(out FullyQualifiedNameNode nextName))
                    return false;

                statement.Statements.Add(nextName);
            }
        }
        else
        {
            return false;
        }

        if (!TryConsumeToken(TokenId.On))
            return false;

        // { object_name | DATABASE | ALL SERVER }
        if (MultipartNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseMultipartName(out FullyQualifiedNameNode objectName))
                return false;

            statement.Head = objectName;
            statement.SetTriggerOn(TriggerOnType.Object);
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.All:
                    Advance();

                    if (!TryConsumeToken(TokenId.Server))
                        return false;

                    statement.SetTriggerOn(TriggerOnType.AllServer);
                    break;

                case TokenId.Database:
                    Advance();
                    statement.SetTriggerOn(TriggerOnType.Database);
                    break;

                default:
                    return false;
            }
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Dispatches on the current lookahead without skipping it first. Each mechanism stores its
    /// operand in a different member: the certificate name in Value, the password literal in
    /// Option, the symmetric key name in Password and the asymmetric key name in KeyName.
    /// </summary>
    private bool ParseEncryptingMechanism(out EncryptionMechanismNode statement)
    {
        statement = new EncryptionMechanismNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            // CERTIFICATE certificate_name
            case TokenId.Certificate:
                Advance();
                statement.SetMechanismType(EncryptingMechanismType.Certificate);

                if (!ParseIdentifier2(out SimpleName certificateName))
                    return false;

                statement.Value = certificateName;
                break;

            // PASSWORD = 'password'
            case TokenId.Password:
                Advance();
                statement.SetMechanismType(EncryptingMechanismType.Password);

                // The password form needs "=" and then a quoted string literal. An identifier in
                // that position fails ParseStringLiteral.
                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                if (!ParseStringLiteral(out QuotedStringLiteral password))
                    return false;

                statement.Option = password;
                break;

            // SYMMETRIC KEY key_name
            case TokenId.Symmetric:
                Advance();

                if (!TryConsumeToken(TokenId.Key))
                    return false;

                // For both key forms the mechanism type is recorded only after KEY is consumed,
                // unlike CERTIFICATE and PASSWORD, which record it right after their first
                // keyword.
                statement.SetMechanismType(EncryptingMechanismType.SymmetricKey);

                if (!ParseIdentifier2(out SimpleName symmetricKeyName))
                    return false;

                statement.Password = symmetricKeyName;
                break;

            // ASYMMETRIC KEY key_name
            case TokenId.Asymmetric:
                Advance();

                if (!TryConsumeToken(TokenId.Key))
                    return false;

                statement.SetMechanismType(EncryptingMechanismType.AsymmetricKey);

                if (!ParseIdentifier2(out SimpleName asymmetricKeyName))
                    return false;

                statement.KeyName = asymmetricKeyName;
                break;

            default:
                return false;
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips a leading keyword, reads the encryptor kind (CERTIFICATE, or ASYMMETRIC KEY), then
    /// requires "= name" and stores the name in Value. Example: "ASYMMETRIC KEY = k" sets the
    /// AsummetricKey option type and Value k.
    /// </summary>
    private bool ParseEncryptorOption(out EncryptorOptionNode statement)
    {
        statement = new EncryptorOptionNode(LookAheadToken.TextRange);

        Advance();

        // { CERTIFICATE | ASYMMETRIC KEY }
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Certificate:
                Advance();
                statement.SetOptionType(EncryptorOptionType.Certificate);
                break;

            case TokenId.Asymmetric:
                Advance();

                if (!TryConsumeToken(TokenId.Key))
                    return false;

                statement.SetOptionType(EncryptorOptionType.AsummetricKey);
                break;

            default:
                return false;
        }

        // = encryptor_name
        if (!TryConsumeToken(TokenId.Equality))
            return false;

        if (!ParseIdentifier2(out SimpleName encryptorName))
            return false;

        statement.Value = encryptorName;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Dispatches on ADD or DROP. Each callee skips one more token itself before reading the name,
    /// so after ADD or DROP two tokens are consumed before the event name. The added clause goes to
    /// Schedule and the dropped definition to Body.
    /// </summary>
    private bool ParseAlterEventSubcommand(out AlterEventNode statement)
    {
        statement = new AlterEventNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Add:
                Advance();

                if (!ParseEventAddClause(out UpdateStatementNode addClause))
                    return false;

                statement.Schedule = addClause;
                statement.SetEventAddDropType(AlterEventAddDropType.Add);
                break;

            case TokenId.Drop:
                Advance();

                if (!ParseEventDropDefinition(out EventScheduleNode dropDefinition))
                    return false;

                statement.Body = dropDefinition;
                statement.SetEventAddDropType(AlterEventAddDropType.Drop);
                break;

            default:
                return false;
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Same ADD/DROP dispatch as ParseAlterEventSubcommand but builds a different node. ADD goes
    /// through ParseEventAddSpec into AddClause and DROP through ParseEventDropClause into
    /// DropClause, with the callees again skipping one extra token.
    /// </summary>
    private bool ParseAlterEventStatement(out AlterEventAddDropV2Node statement)
    {
        statement = new AlterEventAddDropV2Node(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Add:
                Advance();

                if (!ParseEventAddSpec(out EventAddClauseNode addSpec))
                    return false;

                statement.AddClause = addSpec;
                statement.SetEventAddDropType(AlterEventAddDropType.Add);
                break;

            case TokenId.Drop:
                Advance();

                if (!ParseEventDropClause(out WrapperNode8 dropClause))
                    return false;

                statement.DropClause = dropClause;
                statement.SetEventAddDropType(AlterEventAddDropType.Drop);
                break;

            default:
                return false;
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// After skipping a token and reading the event name into Source, an optional parenthesised
    /// block must contain exactly one of SET assignments or an ACTION list, then an optional WHERE,
    /// then a closing parenthesis. Example: "e (ACTION (a, b) WHERE x)" puts a and b in Assignments
    /// and x in Predicate.
    /// </summary>
    private bool ParseEventAddClause(out UpdateStatementNode statement)
    {
        statement = new UpdateStatementNode(LookAheadToken.TextRange);

        Advance();

        if (!ParseMultipartName(out FullyQualifiedNameNode eventName))
            return false;

        statement.Source = eventName;

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            // An open parenthesis followed by neither SET nor ACTION fails, so "()" and a
            // WHERE-only body are rejected here.
            switch (GetLookAheadTokenKind())
            {
                // SET { name = value } [ ,...n ]
                case TokenId.Set:
                    Advance();

                    if (!ParseAssignmentClause(out PairNode8 firstColumn))
                        return false;

                    // SET pairs are collected in Columns, while ACTION names below go to
                    // Assignments.
                    statement.Columns.Add(firstColumn);

                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseAssignmentClause(out PairNode8 nextColumn))
                            return false;

                        statement.Columns.Add(nextColumn);
                    }
                    break;

                // ACTION ( action_name [ ,...n ] )
                case TokenId.Action:
                    Advance();

                    if (!TryConsumeToken(TokenId.OpenParen))
                        return false;

                    if (!ParseMultipartName(out FullyQualifiedNameNode firstAction))
                        return false;

                    statement.Assignments.Add(firstAction);

                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseMultipartName(out FullyQualifiedNameNode nextAction))
                            return false;

                        statement.Assignments.Add(nextAction);
                    }

                    // This closes the ACTION list's own parentheses. The outer parenthesis is
                    // closed after the optional WHERE.
                    if (!TryConsumeToken(TokenId.CloseParen))
                        return false;
                    break;

                default:
                    return false;
            }

            // [ WHERE predicate_expression ]
            if (GetLookAheadTokenKind() == TokenId.Where)
            {
                Advance();

                if (!ParseBooleanExpression(out SqlExpression predicate))
                    return false;

                statement.Predicate = predicate;
            }

            // Both SET and ACTION paths reach this close, so an unclosed outer block fails even
            // when the predicate parsed.
            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips a token, reads the target name into Header, then optionally a parenthesised block
    /// whose SET list is itself optional, so "t ()" is accepted with no items.
    /// </summary>
    private bool ParseEventAddSpec(out EventAddClauseNode statement)
    {
        statement = new EventAddClauseNode(LookAheadToken.TextRange);

        Advance();

        if (!ParseMultipartName(out FullyQualifiedNameNode targetName))
            return false;

        statement.Header = targetName;

        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            // [ SET { name = value } [ ,...n ] ]
            if (GetLookAheadTokenKind() == TokenId.Set)
            {
                Advance();

                if (!ParseAssignmentClause(out PairNode8 firstItem))
                    return false;

                statement.Items.Add(firstItem);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();

                    if (!ParseAssignmentClause(out PairNode8 nextItem))
                        return false;

                    statement.Items.Add(nextItem);
                }
            }

            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips one token and reads a multipart event name into FullName. Nothing follows the name.
    /// </summary>
    private bool ParseEventDropDefinition(out EventScheduleNode statement)
    {
        statement = new EventScheduleNode(LookAheadToken.TextRange);

        Advance();

        if (!ParseMultipartName(out FullyQualifiedNameNode eventName))
            return false;

        statement.FullName = eventName;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips one token and reads a multipart target name into Inner.
    /// </summary>
    private bool ParseEventDropClause(out WrapperNode8 statement)
    {
        statement = new WrapperNode8(LookAheadToken.TextRange);

        Advance();

        if (!ParseMultipartName(out FullyQualifiedNameNode targetName))
            return false;

        statement.Inner = targetName;
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses one event session option chosen by the lookahead keyword; each form needs "=" before
    /// its value. Only some values are kept: MAX_MEMORY goes to End, MAX_EVENT_SIZE to Start,
    /// MAX_DISPATCH_LATENCY's expression to Step, and both TRACK_CAUSALITY and STARTUP_STATE to
    /// Limit. The retention and partition mode keywords are consumed without being stored.
    /// </summary>
    private bool ParseSessionOption(out BoundsNode statement)
    {
        statement = new BoundsNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            // MAX_MEMORY = size [ KB | MB ]
            case TokenId.Max_Memory:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                if (!ParseTextToken(out RealLiteral2 maxMemory))
                    return false;

                statement.End = maxMemory;

                // The size unit is optional and is consumed without being stored. Example:
                // "MAX_MEMORY = 4 MB" keeps 4 in End and skips MB when its table entry is nonzero.
                if (SizeUnitTokens[(int)LookAheadToken.Id] != 0)
                    Advance();
                break;

            // EVENT_RETENTION_MODE = { ALLOW_SINGLE_EVENT_LOSS | ALLOW_MULTIPLE_EVENT_LOSS | NO_EVENT_LOSS }
            case TokenId.Event_Retention_Mode:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Allow_Single_Event_Loss:
                    case TokenId.Allow_Multiple_Event_Loss:
                    case TokenId.No_Event_Loss:
                        Advance();
                        break;

                    default:
                        return false;
                }
                break;

            // MAX_DISPATCH_LATENCY = { seconds SECONDS | INFINITE }
            case TokenId.Max_Dispatch_Latency:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                // The expression branch is tried first. A latency value is any token that passes
                // these start checks and must then be followed by SECONDS, so "5 SECONDS" is kept
                // in Step while "5" alone fails.
                if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
                    || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
                {
                    if (!ParseBooleanExpression(out SqlExpression latency))
                        return false;

                    statement.Step = latency;

                    if (!TryConsumeToken(TokenId.Seconds))
                        return false;
                }
                else if (GetLookAheadTokenKind() == TokenId.Infinite)
                {
                    // Reaching this branch means the lookahead is already INFINITE, so this
                    // consume always succeeds. INFINITE leaves Step unset.
                    if (!TryConsumeToken(TokenId.Infinite))
                        return false;
                }
                else
                {
                    return false;
                }
                break;

            // MAX_EVENT_SIZE = size [ KB | MB ]
            case TokenId.Max_Event_Size:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                if (!ParseTextToken(out RealLiteral2 maxEventSize))
                    return false;

                statement.Start = maxEventSize;

                if (SizeUnitTokens[(int)LookAheadToken.Id] != 0)
                    Advance();
                break;

            // MEMORY_PARTITION_MODE = { NONE | PER_NODE | PER_CPU }
            case TokenId.Memory_Partition_Mode:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.None:
                    case TokenId.Per_Node:
                    case TokenId.Per_Cpu:
                        Advance();
                        break;

                    default:
                        return false;
                }
                break;

            // TRACK_CAUSALITY = { ON | OFF }
            case TokenId.Track_Causality:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                // TRACK_CAUSALITY and STARTUP_STATE share Limit, and one call parses only one
                // option, so a node never holds both.
                if (!ParseOnOffOption(out OnOffOptionNode trackCausality))
                    return false;

                statement.Limit = trackCausality;
                break;

            // STARTUP_STATE = { ON | OFF }
            case TokenId.Startup_State:
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                    return false;

                if (!ParseOnOffOption(out OnOffOptionNode startupState))
                    return false;

                statement.Limit = startupState;
                break;

            default:
                return false;
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads a multipart name into Options. An argument list follows only if the next token can
    /// begin an argument according to the table or one of the lookahead checks. No parentheses are
    /// involved, and a name with no arguments is accepted.
    /// </summary>
    private bool ParseImplicitExecuteStatement(out ExecuteAsStatement statement)
    {
        statement = new ExecuteAsStatement(LookAheadToken.TextRange);

        if (!ParseMultipartName(out FullyQualifiedNameNode name))
            return false;

        statement.Options = name;

        if (ArgumentStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall()
            || AheadIsExpressionStart() || AheadIsLocalVariableAssign() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
        {
            // Each argument goes through ParseProjectionItem, so arguments may carry DISTINCT, an
            // "@variable =" prefix or an OUT/OUTPUT marker.
            if (!ParseProjectionItem(out FlaggedPairNode4 firstArgument))
                return false;

            statement.Arguments.Add(firstArgument);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseProjectionItem(out FlaggedPairNode4 nextArgument))
                    return false;

                statement.Arguments.Add(nextArgument);
            }
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    private bool ParseProjectionItem(out FlaggedPairNode4 statement)
    {
        statement = new FlaggedPairNode4(LookAheadToken.TextRange);

        // [ ALL | DISTINCT ]
        TokenId kind = GetLookAheadTokenKind();
        if (kind == TokenId.All)
        {
            // ALL is consumed but leaves no flag, so an item with ALL and one with neither
            // modifier produce the same node.
            Advance();
        }
        else if (kind == TokenId.Distinct)
        {
            Advance();
            statement.SetSecondFlag(true);
        }

        // [ @variable = ]
        if (AheadIsLocalVariableAssign())
        {
            // The variable name is taken as raw token text rather than through ParseIdentifier2,
            // and "=" must follow it.
            if (!ParseRawTokenText(out SimpleName variableName))
                return false;

            statement.Right = variableName;

            if (!TryConsumeToken(TokenId.Equality))
                return false;
        }

        if (!ParseDefaultOrExpression(out SqlExpression value))
            return false;

        statement.Left = value;

        // [ OUT | OUTPUT ]
        kind = GetLookAheadTokenKind();
        if (kind == TokenId.Out || kind == TokenId.Output)
        {
            // Even when the keyword is OUT or OUTPUT, the item fails unless that token's entry in
            // OutputDirectionTokens is nonzero.
            if (OutputDirectionTokens[(int)LookAheadToken.Id] != 0)
                Advance();
            else
                return false;

            statement.SetFirstFlag(true);
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Shares the node type and the OUT/OUTPUT handling with ParseProjectionItem, but accepts only
    /// a scalar expression in Left, with no ALL/DISTINCT, variable prefix or DEFAULT form.
    /// </summary>
    private bool ParseOutputItem(out FlaggedPairNode4 statement)
    {
        statement = new FlaggedPairNode4(LookAheadToken.TextRange);

        if (!ParseBooleanExpression(out SqlExpression value))
            return false;

        statement.Left = value;

        // [ OUT | OUTPUT ]
        TokenId kind = GetLookAheadTokenKind();
        if (kind == TokenId.Out || kind == TokenId.Output)
        {
            if (OutputDirectionTokens[(int)LookAheadToken.Id] != 0)
                Advance();
            else
                return false;

            // The first flag is the only record of the direction marker, and OUT and OUTPUT set it
            // the same way.
            statement.SetFirstFlag(true);
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }
}
