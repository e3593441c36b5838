using Parser.TSQL.Base;
internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    /// <summary>
    /// Consumes DROP, reads the next token to choose the object kind, and passes the rest of the
    /// statement to one sub-parser whose node becomes statement. It returns true only when that
    /// sub-parser succeeds. For two-word kinds (COLUMN, DATABASE, EXTERNAL, EVENT, FULLTEXT,
    /// PARTITION, SERVER, WORKLOAD) the first word is consumed here and the second word picks the
    /// sub-parser, so that sub-parser's node starts at the second keyword and not at DROP.
    /// </summary>
    private bool ParseDropObject(out Parser.TSQL.Base.Ast.Statement statement)
    {
        // Every path must assign an out parameter. Starting at null and assigning only after a
        // sub-parser succeeds means a false result never carries a partly built node back to the
        // caller.
        statement = null;
        // Moves past DROP. From here the lookahead is the object-kind keyword, and each
        // single-word sub-parser expects that keyword as its first token.
        Advance();
        // kind is read once and never refreshed. Only branches that call Advance read a new
        // lookahead, and they store it in subKind or workloadKind.
        Parser.TSQL.Base.TokenId kind = GetLookAheadTokenKind();
        Parser.TSQL.Base.TokenId subKind;
        bool isSignature;
        Parser.TSQL.Base.TokenId workloadKind;
        // Each sub-parser returns its own concrete node class, so it needs its own out variable.
        // The one that succeeds is then widened to Statement.
        ChildStatement2 aggregate;
        WrappedStatement7 applicationRole;
        ConditionalBlockStatement2 assembly;
        OptionalStatement asymmetricKey;
        NamedFlagStatement availabilityGroup;
        WrappedStatement3 brokerPriority;
        WrappedValueStatement certificate;
        WrappedStatement6 contract;
        WrapperStatement2 credential;
        WrapperStatement6 cryptographicProvider;
        ItemListStatement2 defaults;
        StatementHolderNode endpoint;
        BlockStatement4 functions;
        DropIndexStatement indexes;
        SingleNameStatement login;
        EmptyStatement3 masterKey;
        WrappedStatement2 messageType;
        ItemListStatement3 procedures;
        SingleChildStatement2 queue;
        TargetStatement remoteServiceBinding;
        WrapperStatement7 resourcePool;
        SkipStatementNode role;
        BodyStatement route;
        ListStatementNode rule;
        SingleExpressionStatement2 schema;
        SingleOperandStatement searchPropertyList;
        FlagStatement2 securityPolicy;
        StatementBlock sensitivityClassification;
        TableListStatement sequence;
        WrapperStatement8 service;
        switch (kind)
        {
            // For single-keyword kinds the sub-parser receives the kind keyword as lookahead,
            // takes the node's start range from that token and advances past it itself; nothing is
            // consumed here.
            case Parser.TSQL.Base.TokenId.Aggregate:
                if (!ParseDropAggregate(out aggregate))
                {
                    return false;
                }
                statement = aggregate;
                break;
            case Parser.TSQL.Base.TokenId.Application:
                if (!ParseDropApplicationRole(out applicationRole))
                {
                    return false;
                }
                statement = applicationRole;
                break;
            case Parser.TSQL.Base.TokenId.Assembly:
                if (!ParseDropAssembly(out assembly))
                {
                    return false;
                }
                statement = assembly;
                break;
            case Parser.TSQL.Base.TokenId.Asymmetric:
                if (!ParseDropAsymmetricKey(out asymmetricKey))
                {
                    return false;
                }
                statement = asymmetricKey;
                break;
            case Parser.TSQL.Base.TokenId.Availability:
                if (!ParseDropAvailabilityGroup(out availabilityGroup))
                {
                    return false;
                }
                statement = availabilityGroup;
                break;
            case Parser.TSQL.Base.TokenId.Broker:
                if (!ParseDropBrokerPriority(out brokerPriority))
                {
                    return false;
                }
                statement = brokerPriority;
                break;
            case Parser.TSQL.Base.TokenId.Certificate:
                if (!ParseDropCertificate(out certificate))
                {
                    return false;
                }
                statement = certificate;
                break;
            // COLUMN is consumed so that ENCRYPTION or MASTER picks the key kind. A MASTER seen
            // here means COLUMN MASTER KEY; MASTER as the first word reaches the separate MASTER
            // case instead.
            case Parser.TSQL.Base.TokenId.Column:
                Advance();
                subKind = GetLookAheadTokenKind();
                ClauseStatement columnEncryptionKey;
                ContentStatement columnMasterKey;
                switch (subKind)
                {
                    case Parser.TSQL.Base.TokenId.Encryption:
                        if (!ParseDropColumnEncryptionKey(out columnEncryptionKey))
                        {
                            return false;
                        }
                        statement = columnEncryptionKey;
                        break;
                    case Parser.TSQL.Base.TokenId.Master:
                        if (!ParseDropColumnMasterKey(out columnMasterKey))
                        {
                            return false;
                        }
                        statement = columnMasterKey;
                        break;
                    default:
                        // Any other word after COLUMN fails the statement, with COLUMN already
                        // consumed and statement still null.
                        return false;
                }
                break;
            case Parser.TSQL.Base.TokenId.Contract:
                if (!ParseDropContract(out contract))
                {
                    return false;
                }
                statement = contract;
                break;
            case Parser.TSQL.Base.TokenId.Credential:
                if (!ParseDropCredential(out credential))
                {
                    return false;
                }
                statement = credential;
                break;
            case Parser.TSQL.Base.TokenId.Cryptographic:
                if (!ParseDropCryptographicProvider(out cryptographicProvider))
                {
                    return false;
                }
                statement = cryptographicProvider;
                break;
            // DATABASE is consumed. AUDIT, ENCRYPTION and SCOPED pick the keyworded forms, and
            // anything else is treated as the plain database-name list.
            case Parser.TSQL.Base.TokenId.Database:
                Advance();
                subKind = GetLookAheadTokenKind();
                WrappedStatement4 databaseAudit;
                ChildStatement databaseEncryptionKey;
                OptionStatement3 databaseScopedCredential;
                OptionStatement2 databases;
                switch (subKind)
                {
                    case Parser.TSQL.Base.TokenId.Audit:
                        if (!ParseDropDatabaseAudit(out databaseAudit))
                        {
                            return false;
                        }
                        statement = databaseAudit;
                        break;
                    case Parser.TSQL.Base.TokenId.Encryption:
                        if (!ParseDropDatabaseEncryptionKey(out databaseEncryptionKey))
                        {
                            return false;
                        }
                        statement = databaseEncryptionKey;
                        break;
                    case Parser.TSQL.Base.TokenId.Scoped:
                        if (!ParseDropDatabaseScopedCredential(out databaseScopedCredential))
                        {
                            return false;
                        }
                        statement = databaseScopedCredential;
                        break;
                    default:
                        // The plain list needs IF or a name next. ParseDropDatabaseList does not
                        // advance on entry, so its node starts at IF or at the first name.
                        // Example: DROP DATABASE IF EXISTS a, b reaches this test with IF as
                        // lookahead.
                        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.If || AheadIsIdentifier())
                        {
                            if (!ParseDropDatabaseList(out databases))
                            {
                                return false;
                            }
                            statement = databases;
                        }
                        else
                        {
                            // A token that is neither IF nor a name, such as a stray keyword,
                            // fails here with DATABASE consumed.
                            return false;
                        }
                        break;
                }
                break;
            case Parser.TSQL.Base.TokenId.Default:
                if (!ParseDropDefault(out defaults))
                {
                    return false;
                }
                statement = defaults;
                break;
            case Parser.TSQL.Base.TokenId.Endpoint:
                if (!ParseDropEndpoint(out endpoint))
                {
                    return false;
                }
                statement = endpoint;
                break;
            // EXTERNAL is consumed so that DATA, FILE, LANGUAGE, LIBRARY, RESOURCE or TABLE
            // chooses the sub-parser. TABLE here is separate from a bare TABLE kind, and RESOURCE
            // here is separate from the top-level RESOURCE case, because EXTERNAL has already been
            // read.
            case Parser.TSQL.Base.TokenId.External:
                Advance();
                subKind = GetLookAheadTokenKind();
                ReturnStatementNode externalDataSource;
                SingleChildStatement3 externalFileFormat;
                ExpressionStatement externalLanguage;
                CompoundStatement7 externalLibrary;
                WrapperStatement4 externalResourcePool;
                SingleChildStatement externalTable;
                switch (subKind)
                {
                    case Parser.TSQL.Base.TokenId.Data:
                        if (!ParseDropExternalDataSource(out externalDataSource))
                        {
                            return false;
                        }
                        statement = externalDataSource;
                        break;
                    case Parser.TSQL.Base.TokenId.File:
                        if (!ParseDropExternalFileFormat(out externalFileFormat))
                        {
                            return false;
                        }
                        statement = externalFileFormat;
                        break;
                    case Parser.TSQL.Base.TokenId.Language:
                        if (!ParseDropExternalLanguage(out externalLanguage))
                        {
                            return false;
                        }
                        statement = externalLanguage;
                        break;
                    case Parser.TSQL.Base.TokenId.Library:
                        if (!ParseDropExternalLibrary(out externalLibrary))
                        {
                            return false;
                        }
                        statement = externalLibrary;
                        break;
                    case Parser.TSQL.Base.TokenId.Resource:
                        if (!ParseDropExternalResourcePool(out externalResourcePool))
                        {
                            return false;
                        }
                        statement = externalResourcePool;
                        break;
                    case Parser.TSQL.Base.TokenId.Table:
                        if (!ParseDropExternalTable(out externalTable))
                        {
                            return false;
                        }
                        statement = externalTable;
                        break;
                    default:
                        return false;
                }
                break;
            // NOTIFICATION and SESSION share the EVENT prefix, so EVENT is consumed and the second
            // word decides.
            case Parser.TSQL.Base.TokenId.Event:
                Advance();
                subKind = GetLookAheadTokenKind();
                DropEventNotificationStatement eventNotification;
                WrappedStatement10 eventSession;
                switch (subKind)
                {
                    case Parser.TSQL.Base.TokenId.Notification:
                        if (!ParseDropEventNotification(out eventNotification))
                        {
                            return false;
                        }
                        statement = eventNotification;
                        break;
                    case Parser.TSQL.Base.TokenId.Session:
                        if (!ParseDropEventSession(out eventSession))
                        {
                            return false;
                        }
                        statement = eventSession;
                        break;
                    default:
                        return false;
                }
                break;
            // INDEX after FULLTEXT goes to ParseDropFulltextIndex. INDEX as the first word goes to
            // ParseDropIndex, which takes a name list with ON and WITH options.
            case Parser.TSQL.Base.TokenId.Fulltext:
                Advance();
                subKind = GetLookAheadTokenKind();
                ContractStatement fulltextCatalog;
                TsqlWrapperStatement fulltextIndex;
                WrapperStatement9 fulltextStoplist;
                switch (subKind)
                {
                    case Parser.TSQL.Base.TokenId.Catalog:
                        if (!ParseDropFulltextCatalog(out fulltextCatalog))
                        {
                            return false;
                        }
                        statement = fulltextCatalog;
                        break;
                    case Parser.TSQL.Base.TokenId.Index:
                        if (!ParseDropFulltextIndex(out fulltextIndex))
                        {
                            return false;
                        }
                        statement = fulltextIndex;
                        break;
                    case Parser.TSQL.Base.TokenId.Stoplist:
                        if (!ParseDropFulltextStoplist(out fulltextStoplist))
                        {
                            return false;
                        }
                        statement = fulltextStoplist;
                        break;
                    default:
                        return false;
                }
                break;
            // DROP FUNCTION accepts IF EXISTS and a comma-separated list, handled entirely inside
            // ParseDropFunction.
            case Parser.TSQL.Base.TokenId.Function:
                if (!ParseDropFunction(out functions))
                {
                    return false;
                }
                statement = functions;
                break;
            // Plain INDEX is the only kind here whose items may carry ON table and WITH (...)
            // clauses.
            case Parser.TSQL.Base.TokenId.Index:
                if (!ParseDropIndex(out indexes))
                {
                    return false;
                }
                statement = indexes;
                break;
            case Parser.TSQL.Base.TokenId.Login:
                if (!ParseDropLogin(out login))
                {
                    return false;
                }
                statement = login;
                break;
            // Reached only when MASTER is the first word, which gives the nameless MASTER KEY
            // form. COLUMN MASTER KEY is taken in the COLUMN branch.
            case Parser.TSQL.Base.TokenId.Master:
                if (!ParseDropMasterKey(out masterKey))
                {
                    return false;
                }
                statement = masterKey;
                break;
            case Parser.TSQL.Base.TokenId.Message:
                if (!ParseDropMessageType(out messageType))
                {
                    return false;
                }
                statement = messageType;
                break;
            // PARTITION is consumed so FUNCTION or SCHEME can decide. FUNCTION here is separate
            // from the top-level FUNCTION case, because PARTITION has already been read.
            case Parser.TSQL.Base.TokenId.Partition:
                Advance();
                subKind = GetLookAheadTokenKind();
                OtherSingleChildStatement partitionFunction;
                SingleOperandStatement2 partitionScheme;
                switch (subKind)
                {
                    case Parser.TSQL.Base.TokenId.Function:
                        if (!ParsePartitionFunction(out partitionFunction))
                        {
                            return false;
                        }
                        statement = partitionFunction;
                        break;
                    case Parser.TSQL.Base.TokenId.Scheme:
                        if (!ParsePartitionScheme(out partitionScheme))
                        {
                            return false;
                        }
                        statement = partitionScheme;
                        break;
                    default:
                        return false;
                }
                break;
            // PROCEDURE uses the same IF EXISTS and name-list shape as FUNCTION and DEFAULT.
            case Parser.TSQL.Base.TokenId.Procedure:
                if (!ParseDropProcedure(out procedures))
                {
                    return false;
                }
                statement = procedures;
                break;
            case Parser.TSQL.Base.TokenId.Queue:
                if (!ParseDropQueue(out queue))
                {
                    return false;
                }
                statement = queue;
                break;
            case Parser.TSQL.Base.TokenId.Remote:
                if (!ParseDropRemoteServiceBinding(out remoteServiceBinding))
                {
                    return false;
                }
                statement = remoteServiceBinding;
                break;
            // RESOURCE as the first word is handed to ParseDropResourcePool. Its WrapperStatement7
            // result is used like any other sub-parser's, and a false result passes straight up.
            case Parser.TSQL.Base.TokenId.Resource:
                if (!ParseDropResourcePool(out resourcePool))
                {
                    return false;
                }
                statement = resourcePool;
                break;
            // ROLE as the first word is handled here. ROLE after SERVER is handled in the SERVER
            // branch, so the two never compete.
            case Parser.TSQL.Base.TokenId.Role:
                if (!ParseDropRole(out role))
                {
                    return false;
                }
                statement = role;
                break;
            case Parser.TSQL.Base.TokenId.Route:
                if (!ParseDropRoute(out route))
                {
                    return false;
                }
                statement = route;
                break;
            case Parser.TSQL.Base.TokenId.Rule:
                if (!ParseDropRule(out rule))
                {
                    return false;
                }
                statement = rule;
                break;
            case Parser.TSQL.Base.TokenId.Schema:
                if (!ParseDropSchema(out schema))
                {
                    return false;
                }
                statement = schema;
                break;
            case Parser.TSQL.Base.TokenId.Search:
                if (!ParseDropSearchPropertyList(out searchPropertyList))
                {
                    return false;
                }
                statement = searchPropertyList;
                break;
            case Parser.TSQL.Base.TokenId.Security:
                if (!ParseDropSecurityPolicy(out securityPolicy))
                {
                    return false;
                }
                statement = securityPolicy;
                break;
            case Parser.TSQL.Base.TokenId.Sensitivity:
                if (!ParseDropSensitivityClassification(out sensitivityClassification))
                {
                    return false;
                }
                statement = sensitivityClassification;
                break;
            case Parser.TSQL.Base.TokenId.Sequence:
                if (!ParseDropSequence(out sequence))
                {
                    return false;
                }
                statement = sequence;
                break;
            // SERVER is consumed so that AUDIT or ROLE can decide. AUDIT needs one more token of
            // lookahead, so it is consumed in turn before the test for SPECIFICATION.
            case Parser.TSQL.Base.TokenId.Server:
                Advance();
                subKind = GetLookAheadTokenKind();
                SingleNameStatement2 serverRole;
                ExpressionStatementNode serverAuditSpecification;
                WrappedStatement9 serverAudit;
                switch (subKind)
                {
                    case Parser.TSQL.Base.TokenId.Audit:
                        // With AUDIT consumed, SPECIFICATION selects the audit-specification form
                        // and an identifier selects the audit itself. Any other token fails with
                        // both SERVER and AUDIT consumed.
                        Advance();
                        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Specification)
                        {
                            if (!ParseDropServerAuditSpecification(out serverAuditSpecification))
                            {
                                return false;
                            }
                            statement = serverAuditSpecification;
                        }
                        else if (AheadIsIdentifier())
                        {
                            if (!ParseDropServerAudit(out serverAudit))
                            {
                                return false;
                            }
                            statement = serverAudit;
                        }
                        else
                        {
                            return false;
                        }
                        break;
                    // ROLE is not consumed here; the delegated method sees ROLE as its lookahead.
                    case Parser.TSQL.Base.TokenId.Role:
                        if (!ParseDropServerRole(out serverRole))
                        {
                            return false;
                        }
                        statement = serverRole;
                        break;
                    default:
                        return false;
                }
                break;
            case Parser.TSQL.Base.TokenId.Service:
                if (!ParseDropService(out service))
                {
                    return false;
                }
                statement = service;
                break;
            // Kinds not matched above arrive here with no token consumed since DROP, so the
            // lookahead is still the kind keyword. COUNTER and SIGNATURE are tried first and both
            // go to ParseDropSignature; every other kind goes to the second switch.
            default:
                subKind = GetLookAheadTokenKind();
                if (subKind == Parser.TSQL.Base.TokenId.Counter || subKind == Parser.TSQL.Base.TokenId.Signature)
                {
                    isSignature = true;
                }
                else
                {
                    isSignature = false;
                }
                if (isSignature)
                {
                    ClauseNode3 signature;
                    if (!ParseDropSignature(out signature))
                    {
                        return false;
                    }
                    statement = signature;
                }
                else
                {
                    // This re-read returns the same token as kind, because nothing has been
                    // advanced on this path.
                    subKind = GetLookAheadTokenKind();
                    ItemListStatement statistics;
                    FlaggedStatement symmetricKey;
                    OptionStatement4 synonym;
                    DropStatement table;
                    DropTriggerStatement trigger;
                    OptionalStatement2 type;
                    FlaggedStatement3 user;
                    OptionStatement view;
                    WrappedStatement xmlSchemaCollection;
                    switch (subKind)
                    {
                        // The remaining kinds each begin with a single word, and each delegated
                        // method receives that word as lookahead.
                        case Parser.TSQL.Base.TokenId.Statistics:
                            if (!ParseDropStatistics(out statistics))
                            {
                                return false;
                            }
                            statement = statistics;
                            break;
                        case Parser.TSQL.Base.TokenId.Symmetric:
                            if (!ParseDropSymmetricKey(out symmetricKey))
                            {
                                return false;
                            }
                            statement = symmetricKey;
                            break;
                        case Parser.TSQL.Base.TokenId.Synonym:
                            if (!ParseDropSynonym(out synonym))
                            {
                                return false;
                            }
                            statement = synonym;
                            break;
                        // TABLE here is always the first word after DROP, because EXTERNAL TABLE
                        // is caught in the EXTERNAL branch before this switch.
                        case Parser.TSQL.Base.TokenId.Table:
                            if (!ParseDropTable(out table))
                            {
                                return false;
                            }
                            statement = table;
                            break;
                        case Parser.TSQL.Base.TokenId.Trigger:
                            if (!ParseDropTriggerStatement(out trigger))
                            {
                                return false;
                            }
                            statement = trigger;
                            break;
                        case Parser.TSQL.Base.TokenId.Type:
                            if (!ParseDropType(out type))
                            {
                                return false;
                            }
                            statement = type;
                            break;
                        case Parser.TSQL.Base.TokenId.User:
                            if (!ParseDropUser(out user))
                            {
                                return false;
                            }
                            statement = user;
                            break;
                        case Parser.TSQL.Base.TokenId.View:
                            if (!ParseDropView(out view))
                            {
                                return false;
                            }
                            statement = view;
                            break;
                        // WORKLOAD is consumed and CLASSIFIER or GROUP decides. Anything else
                        // fails with WORKLOAD consumed.
                        case Parser.TSQL.Base.TokenId.Workload:
                            Advance();
                            workloadKind = GetLookAheadTokenKind();
                            switch (workloadKind)
                            {
                                case Parser.TSQL.Base.TokenId.Classifier:
                                    StatementWrapper2 workloadClassifier;
                                    if (!ParseDropWorkloadClassifier(out workloadClassifier))
                                    {
                                        return false;
                                    }
                                    statement = workloadClassifier;
                                    break;
                                case Parser.TSQL.Base.TokenId.Group:
                                    WrappedStatement5 workloadGroup;
                                    if (!ParseDropWorkloadGroup(out workloadGroup))
                                    {
                                        return false;
                                    }
                                    statement = workloadGroup;
                                    break;
                                default:
                                    return false;
                            }
                            break;
                        // XML starts the XML schema collection form. The rest of that phrase is
                        // read by ParseDropXmlSchemaCollection.
                        case Parser.TSQL.Base.TokenId.Xml:
                            if (!ParseDropXmlSchemaCollection(out xmlSchemaCollection))
                            {
                                return false;
                            }
                            statement = xmlSchemaCollection;
                            break;
                        // An unknown kind returns false without consuming it, so the lookahead
                        // stays on that keyword for whatever the caller does next.
                        default:
                            return false;
                    }
                }
                break;
        }
        // Reached only after a branch assigned a successful node, so statement is non-null here.
        // Resetting the end to the last consumed token gives every DROP node the same end rule,
        // whatever its sub-parser set.
        statement.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses AGGREGATE [IF EXISTS] name. The node's start range is AGGREGATE, which is then
    /// skipped. If IF is not followed by EXISTS, the method fails with IF already consumed, and
    /// none of these methods moves the position back on failure.
    /// </summary>
    private bool ParseDropAggregate(out ChildStatement2 node)
    {
        node = new ChildStatement2(LookAheadToken.TextRange);
        Advance();
        // IF EXISTS is optional. SetActive(true) marks its presence, and without it the flag keeps
        // the value the constructor gave.
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.If)
        {
            Advance();
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Exists))
            {
                return false;
            }
            node.SetActive(true);
        }
        FullyQualifiedNameNode name;
        // A multipart name is read, so a qualified form such as dbo.Agg is accepted. Exactly one
        // name is read, with no list.
        if (!ParseMultipartName(out name))
        {
            return false;
        }
        node.Child = name;
        // The end is the last consumed token, which here is the final part of the name.
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses APPLICATION ROLE name. ROLE is mandatory after APPLICATION, and the name comes from
    /// ParseIdentifier2 as a SimpleName rather than a multipart name.
    /// </summary>
    private bool ParseDropApplicationRole(out WrappedStatement7 node)
    {
        node = new WrappedStatement7(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Role))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Expression = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses BROKER PRIORITY name. PRIORITY must follow BROKER, and the single SimpleName is
    /// stored in Body.
    /// </summary>
    private bool ParseDropBrokerPriority(out WrappedStatement3 node)
    {
        node = new WrappedStatement3(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Priority))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Body = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// CERTIFICATE is followed directly by one SimpleName, with no IF EXISTS and no second keyword.
    /// </summary>
    private bool ParseDropCertificate(out WrappedValueStatement node)
    {
        node = new WrappedValueStatement(LookAheadToken.TextRange);
        Advance();
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Value = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one option: MAXDOP = expression, ONLINE = on/off or MOVE TO target. SetOption records
    /// the option kind, and the value goes into a field that depends on the kind: Constraint for
    /// MAXDOP, Index for ONLINE, Name and Target for MOVE TO. Any other leading token fails without
    /// consuming anything.
    /// </summary>
    private bool ParseDropClusteredConstraintOption(out DropClusteredConstraintNode option)
    {
        option = new DropClusteredConstraintNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case Parser.TSQL.Base.TokenId.Maxdop:
                Advance();
                // The kind is recorded before '=' is checked, so a false return still hands back a
                // node that names the option that failed.
                option.SetOption(Parser.TSQL.Base.DropClusteredConstraintOptionType.MaxDop);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                SqlExpression maxDop;
                // MAXDOP here accepts a full expression through ParseBooleanExpression. The
                // index-option variant reads only a numeric literal.
                if (!ParseBooleanExpression(out maxDop))
                {
                    return false;
                }
                option.Constraint = maxDop;
                break;
            case Parser.TSQL.Base.TokenId.Online:
                Advance();
                option.SetOption(Parser.TSQL.Base.DropClusteredConstraintOptionType.Online);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                OnOffOptionNode online;
                if (!ParseOnOffOption(out online))
                {
                    return false;
                }
                option.Index = online;
                break;
            // MOVE must be followed by TO before the kind is set. If TO is missing, the method
            // returns false with MOVE consumed and no kind set.
            case Parser.TSQL.Base.TokenId.Move:
                Advance();
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.To))
                {
                    return false;
                }
                option.SetOption(Parser.TSQL.Base.DropClusteredConstraintOptionType.MoveTo);
                // A named destination is tried first. A following '(' introduces exactly one
                // partition column. Example: MOVE TO ps1(col) sets Name to ps1 and Target to col.
                if (AheadIsIdentifier())
                {
                    SimpleName destination;
                    if (!ParseIdentifier2(out destination))
                    {
                        return false;
                    }
                    option.Name = destination;
                    if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
                    {
                        Advance();
                        SimpleName partitionColumn;
                        if (!ParseIdentifier2(out partitionColumn))
                        {
                            return false;
                        }
                        option.Target = partitionColumn;
                        // Only one column is read, so a comma inside these parentheses makes the
                        // closing-paren check fail.
                        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
                        {
                            return false;
                        }
                    }
                }
                else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Default)
                {
                    // DEFAULT is consumed but nothing is stored. Name and Target keep their
                    // constructor values, and the MoveTo kind alone marks the move.
                    if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Default))
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }
                break;
            default:
                return false;
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one entry of a DROP INDEX WITH (...) list. It follows the same shape as the
    /// constraint option but stores values differently: Limit for MAXDOP, Filter for ONLINE, Alias
    /// and Targets for MOVE TO, Remainder for FILESTREAM ON. ParseDropIndexItem calls it once per
    /// comma-separated entry.
    /// </summary>
    private bool ParseDropClusteredIndexOption(out DropClusteredIndexNode option)
    {
        option = new DropClusteredIndexNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case Parser.TSQL.Base.TokenId.Maxdop:
                Advance();
                option.SetOptionType(Parser.TSQL.Base.DropClusteredIndexOptionType.MaxDop);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                NumericLiteral maxDop;
                // ParseTokenValue fills a NumericLiteral, so MAXDOP = 4 is the accepted form. An
                // expression is not read as a whole here.
                if (!ParseTokenValue(out maxDop))
                {
                    return false;
                }
                option.Limit = maxDop;
                break;
            case Parser.TSQL.Base.TokenId.Online:
                Advance();
                option.SetOptionType(Parser.TSQL.Base.DropClusteredIndexOptionType.Online);
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                {
                    return false;
                }
                OnOffOptionNode online;
                if (!ParseOnOffOption(out online))
                {
                    return false;
                }
                option.Filter = online;
                break;
            case Parser.TSQL.Base.TokenId.Move:
                Advance();
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.To))
                {
                    return false;
                }
                option.SetOptionType(Parser.TSQL.Base.DropClusteredIndexOptionType.MoveTo);
                // DEFAULT is tested before AheadIsIdentifier, so the keyword always takes this
                // branch. Alias is then built by SimpleName.ReadIdentifier, which gives this
                // branch no failure return.
                if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Default)
                {
                    Advance();
                    option.Alias = SimpleName.ReadIdentifier(this);
                }
                else if (AheadIsIdentifier())
                {
                    SimpleName destination;
                    if (!ParseIdentifier2(out destination))
                    {
                        return false;
                    }
                    option.Alias = destination;
                    // An optional parenthesised column list may follow the destination. At least
                    // one column is required after '(' and a name after every comma. Example: MOVE
                    // TO ps1(a, b) sets Alias to ps1 and Targets to [a, b].
                    if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen)
                    {
                        Advance();
                        SimpleName column;
                        if (!ParseIdentifier2(out column))
                        {
                            return false;
                        }
                        option.Targets.Add(column);
                        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                        {
                            Advance();
                            SimpleName nextColumn;
                            if (!ParseIdentifier2(out nextColumn))
                            {
                                return false;
                            }
                            option.Targets.Add(nextColumn);
                        }
                        // A missing ')' fails the option with the columns read so far already
                        // added to Targets.
                        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
                        {
                            return false;
                        }
                    }
                }
                else
                {
                    return false;
                }
                break;
            case Parser.TSQL.Base.TokenId.Filestream:
                // FILESTREAM must be followed by ON. The kind is set only after ON is consumed,
                // and the target, DEFAULT or a name, goes into Remainder.
                Advance();
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.On))
                {
                    return false;
                }
                option.SetOptionType(Parser.TSQL.Base.DropClusteredIndexOptionType.FileStreamOn);
                if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Default)
                {
                    Advance();
                    option.Remainder = SimpleName.ReadIdentifier(this);
                }
                else if (AheadIsIdentifier())
                {
                    SimpleName fileStreamTarget;
                    if (!ParseIdentifier2(out fileStreamTarget))
                    {
                        return false;
                    }
                    option.Remainder = fileStreamTarget;
                }
                else
                {
                    return false;
                }
                break;
            default:
                return false;
        }
        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with COLUMN consumed, so the node starts at ENCRYPTION. KEY is required, then one
    /// SimpleName goes into Literal.
    /// </summary>
    private bool ParseDropColumnEncryptionKey(out ClauseStatement node)
    {
        node = new ClauseStatement(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Key))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Literal = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with COLUMN consumed, so the node starts at MASTER. KEY is required, then one
    /// SimpleName goes into Content.
    /// </summary>
    private bool ParseDropColumnMasterKey(out ContentStatement node)
    {
        node = new ContentStatement(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Key))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Content = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// CONTRACT is followed directly by a single SimpleName stored in Body, with no IF EXISTS and
    /// no list.
    /// </summary>
    private bool ParseDropContract(out WrappedStatement6 node)
    {
        node = new WrappedStatement6(LookAheadToken.TextRange);
        Advance();
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Body = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// CREDENTIAL takes one SimpleName into Inner. The database-scoped form is parsed separately
    /// through the DATABASE branch.
    /// </summary>
    private bool ParseDropCredential(out WrapperStatement2 node)
    {
        node = new WrapperStatement2(LookAheadToken.TextRange);
        Advance();
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Inner = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// CRYPTOGRAPHIC must be followed by PROVIDER, then one SimpleName goes into Inner.
    /// </summary>
    private bool ParseDropCryptographicProvider(out WrapperStatement6 node)
    {
        node = new WrapperStatement6(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Provider))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Inner = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Does not advance on entry, because the dispatcher already consumed DATABASE, so the first
    /// token here is IF or a name. Names are SimpleNames collected in Options while a comma
    /// follows. Example: DROP DATABASE a, b, c yields three entries.
    /// </summary>
    private bool ParseDropDatabaseList(out OptionStatement2 node)
    {
        node = new OptionStatement2(LookAheadToken.TextRange);
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.If)
        {
            Advance();
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Exists))
            {
                return false;
            }
            // SetExclusive(true) records that IF EXISTS was present. It applies to the whole list,
            // not to each name.
            node.SetExclusive(true);
        }
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Options.Add(name);
        // A name is required after every comma. If the token after a comma is not accepted by
        // ParseIdentifier2, the method fails with the earlier names already in Options.
        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            SimpleName nextName;
            if (!ParseIdentifier2(out nextName))
            {
                return false;
            }
            node.Options.Add(nextName);
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reached after DATABASE is consumed, so the node starts at AUDIT. SPECIFICATION is required
    /// before the single name.
    /// </summary>
    private bool ParseDropDatabaseAudit(out WrappedStatement4 node)
    {
        node = new WrappedStatement4(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Specification))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Inner = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// DATABASE ENCRYPTION KEY carries no name. After ENCRYPTION and KEY the node is complete and
    /// holds only its range.
    /// </summary>
    private bool ParseDropDatabaseEncryptionKey(out ChildStatement node)
    {
        node = new ChildStatement(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Key))
        {
            return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Here IF EXISTS comes after CREDENTIAL rather than after the first keyword, so DATABASE
    /// SCOPED CREDENTIAL IF EXISTS c is the accepted order. The name may be multipart and is stored
    /// in Target.
    /// </summary>
    private bool ParseDropDatabaseScopedCredential(out OptionStatement3 node)
    {
        node = new OptionStatement3(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Credential))
        {
            return false;
        }
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.If)
        {
            Advance();
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Exists))
            {
                return false;
            }
            node.SetIsEnabled(true);
        }
        FullyQualifiedNameNode name;
        if (!ParseMultipartName(out name))
        {
            return false;
        }
        node.Target = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses DEFAULT [IF EXISTS] name {, name}. Multipart names go into Items, and SetFlag records
    /// IF EXISTS. At least one name is required.
    /// </summary>
    private bool ParseDropDefault(out ItemListStatement2 node)
    {
        node = new ItemListStatement2(LookAheadToken.TextRange);
        Advance();
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.If)
        {
            Advance();
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Exists))
            {
                return false;
            }
            node.SetFlag(true);
        }
        FullyQualifiedNameNode name;
        if (!ParseMultipartName(out name))
        {
            return false;
        }
        node.Items.Add(name);
        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            FullyQualifiedNameNode nextName;
            if (!ParseMultipartName(out nextName))
            {
                return false;
            }
            node.Items.Add(nextName);
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// ENDPOINT is followed by a single SimpleName stored in Inner.
    /// </summary>
    private bool ParseDropEndpoint(out StatementHolderNode node)
    {
        node = new StatementHolderNode(LookAheadToken.TextRange);
        Advance();
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Inner = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses NOTIFICATION name {, name} ON DATABASE | QUEUE q | SERVER. The node starts at
    /// NOTIFICATION because EVENT was consumed by the dispatcher. Event names are multipart, and at
    /// least one is required before ON.
    /// </summary>
    private bool ParseDropEventNotification(out DropEventNotificationStatement node)
    {
        Parser.TSQL.Base.TokenId targetKind;
        // The lookahead token is held in a local so the start range is taken before Advance moves
        // on. The same local later holds the last consumed token for the end offset.
        Parser.Base.Token token = LookAheadToken;
        node = new DropEventNotificationStatement(token.TextRange);
        Advance();
        FullyQualifiedNameNode eventName;
        if (!ParseMultipartName(out eventName))
        {
            return false;
        }
        node.Events.Add(eventName);
        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            FullyQualifiedNameNode nextEventName;
            if (!ParseMultipartName(out nextEventName))
            {
                return false;
            }
            node.Events.Add(nextEventName);
        }
        // ON is mandatory after the name list. Without it the method fails with every name already
        // in Events.
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.On))
        {
            return false;
        }
        targetKind = GetLookAheadTokenKind();
        // Only QUEUE takes a name, stored in Name; for DATABASE and SERVER, Name keeps its
        // constructor value. Example: NOTIFICATION n1, n2 ON QUEUE q sets Events to [n1, n2], the
        // type to Queue and Name to q.
        switch (targetKind)
        {
            case Parser.TSQL.Base.TokenId.Database:
                Advance();
                node.SetNotificationType(Parser.TSQL.Base.DropEventNotificationType.Database);
                break;
            case Parser.TSQL.Base.TokenId.Queue:
                Advance();
                node.SetNotificationType(Parser.TSQL.Base.DropEventNotificationType.Queue);
                SimpleName queueName;
                if (!ParseIdentifier2(out queueName))
                {
                    return false;
                }
                node.Name = queueName;
                break;
            case Parser.TSQL.Base.TokenId.Server:
                Advance();
                node.SetNotificationType(Parser.TSQL.Base.DropEventNotificationType.Server);
                break;
            default:
                // Any target other than the three keywords fails with ON consumed and the type
                // still unset.
                return false;
        }
        token = Token;
        node.EndOffset = token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with EXTERNAL consumed, so the node starts at DATA. SOURCE is required, then one
    /// SimpleName goes into Body.
    /// </summary>
    private bool ParseDropExternalDataSource(out ReturnStatementNode node)
    {
        node = new ReturnStatementNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Source))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Body = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with EXTERNAL consumed, so the node starts at FILE. FORMAT is required, then one
    /// SimpleName goes into Child.
    /// </summary>
    private bool ParseDropExternalFileFormat(out SingleChildStatement3 node)
    {
        node = new SingleChildStatement3(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Format))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Child = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// LANGUAGE has no second keyword, unlike most EXTERNAL forms, so the SimpleName follows it
    /// directly.
    /// </summary>
    private bool ParseDropExternalLanguage(out ExpressionStatement node)
    {
        node = new ExpressionStatement(LookAheadToken.TextRange);
        Advance();
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Expression = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The library name goes into First. An optional AUTHORIZATION owner goes into Second, which
    /// keeps its constructor value when AUTHORIZATION is absent. Example: LIBRARY lib AUTHORIZATION
    /// dbo fills both.
    /// </summary>
    private bool ParseDropExternalLibrary(out CompoundStatement7 node)
    {
        node = new CompoundStatement7(LookAheadToken.TextRange);
        Advance();
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.First = name;
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Authorization)
        {
            Advance();
            SimpleName owner;
            if (!ParseIdentifier2(out owner))
            {
                return false;
            }
            node.Second = owner;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with EXTERNAL consumed, so the node starts at RESOURCE. POOL is required, then one
    /// SimpleName goes into Body.
    /// </summary>
    private bool ParseDropExternalResourcePool(out WrapperStatement4 node)
    {
        node = new WrapperStatement4(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Pool))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Body = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// TABLE is followed by one multipart name, so a qualified table such as db.s.t is accepted. No
    /// list is read.
    /// </summary>
    private bool ParseDropExternalTable(out SingleChildStatement node)
    {
        node = new SingleChildStatement(LookAheadToken.TextRange);
        Advance();
        FullyQualifiedNameNode name;
        if (!ParseMultipartName(out name))
        {
            return false;
        }
        node.Inner = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with FULLTEXT consumed. CATALOG is followed by one SimpleName stored in Inner.
    /// </summary>
    private bool ParseDropFulltextCatalog(out ContractStatement node)
    {
        node = new ContractStatement(LookAheadToken.TextRange);
        Advance();
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Inner = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// FULLTEXT INDEX names no index. ON is required, and the multipart table name is the only
    /// value, stored in Body.
    /// </summary>
    private bool ParseDropFulltextIndex(out TsqlWrapperStatement node)
    {
        node = new TsqlWrapperStatement(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.On))
        {
            return false;
        }
        FullyQualifiedNameNode tableName;
        if (!ParseMultipartName(out tableName))
        {
            return false;
        }
        node.Body = tableName;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with FULLTEXT consumed. STOPLIST is followed by one SimpleName stored in Child.
    /// </summary>
    private bool ParseDropFulltextStoplist(out WrapperStatement9 node)
    {
        node = new WrapperStatement9(LookAheadToken.TextRange);
        Advance();
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Child = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Same list shape as DEFAULT and PROCEDURE. An optional IF EXISTS is recorded by SetEnabled,
    /// then one or more comma-separated multipart names go into Statements.
    /// </summary>
    private bool ParseDropFunction(out BlockStatement4 node)
    {
        node = new BlockStatement4(LookAheadToken.TextRange);
        Advance();
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.If)
        {
            Advance();
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Exists))
            {
                return false;
            }
            node.SetEnabled(true);
        }
        FullyQualifiedNameNode name;
        if (!ParseMultipartName(out name))
        {
            return false;
        }
        node.Statements.Add(name);
        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            FullyQualifiedNameNode nextName;
            if (!ParseMultipartName(out nextName))
            {
                return false;
            }
            node.Statements.Add(nextName);
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses INDEX [IF EXISTS] item {, item}. SetFlagged records IF EXISTS for the whole
    /// statement, and each item may carry its own ON table and WITH options.
    /// </summary>
    private bool ParseDropIndex(out DropIndexStatement node)
    {
        node = new DropIndexStatement(LookAheadToken.TextRange);
        Advance();
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.If)
        {
            Advance();
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Exists))
            {
                return false;
            }
            node.SetFlagged(true);
        }
        RangeNode item;
        // ParseDropIndexItem consumes any commas inside its own WITH (...) list, so this loop sees
        // only commas that follow a complete item. Example: INDEX i1 ON t WITH (ONLINE = ON,
        // MAXDOP = 2), i2 ON u gives two items, the first with two options.
        if (!ParseDropIndexItem(out item))
        {
            return false;
        }
        node.Items.Add(item);
        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            RangeNode nextItem;
            if (!ParseDropIndexItem(out nextItem))
            {
                return false;
            }
            node.Items.Add(nextItem);
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Builds one index item. Start holds the multipart index name, End holds the table after ON,
    /// and Items holds the WITH options. WITH is checked only after ON; without ON the item ends
    /// after the name, so a bare qualified name such as t.ix is accepted.
    /// </summary>
    private bool ParseDropIndexItem(out RangeNode node)
    {
        node = new RangeNode(LookAheadToken.TextRange);
        FullyQualifiedNameNode indexName;
        if (!ParseMultipartName(out indexName))
        {
            return false;
        }
        node.Start = indexName;
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.On)
        {
            Advance();
            FullyQualifiedNameNode tableName;
            if (!ParseMultipartName(out tableName))
            {
                return false;
            }
            node.End = tableName;
            // The option list needs '(', at least one option and ')'. Any failure inside returns
            // false with the options read so far already in Items.
            if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
            {
                Advance();
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen))
                {
                    return false;
                }
                DropClusteredIndexNode option;
                if (!ParseDropClusteredIndexOption(out option))
                {
                    return false;
                }
                node.Items.Add(option);
                while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                {
                    Advance();
                    DropClusteredIndexNode nextOption;
                    if (!ParseDropClusteredIndexOption(out nextOption))
                    {
                        return false;
                    }
                    node.Items.Add(nextOption);
                }
                if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
                {
                    return false;
                }
            }
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// LOGIN is followed by a single SimpleName stored in Target.
    /// </summary>
    private bool ParseDropLogin(out SingleNameStatement node)
    {
        node = new SingleNameStatement(LookAheadToken.TextRange);
        Advance();
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Target = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// MASTER KEY has no name. The node holds only its range, from MASTER to KEY.
    /// </summary>
    private bool ParseDropMasterKey(out EmptyStatement3 node)
    {
        node = new EmptyStatement3(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Key))
        {
            return false;
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// MESSAGE must be followed by TYPE, then one SimpleName goes into Inner.
    /// </summary>
    private bool ParseDropMessageType(out WrappedStatement2 node)
    {
        node = new WrappedStatement2(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Type))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Inner = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with PARTITION consumed, so the node starts at FUNCTION. A single SimpleName follows
    /// and is stored in Child.
    /// </summary>
    private bool ParsePartitionFunction(out OtherSingleChildStatement node)
    {
        node = new OtherSingleChildStatement(LookAheadToken.TextRange);
        Advance();
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Child = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with PARTITION consumed, so the node starts at SCHEME. A single SimpleName follows
    /// and is stored in Operand.
    /// </summary>
    private bool ParsePartitionScheme(out SingleOperandStatement2 node)
    {
        node = new SingleOperandStatement2(LookAheadToken.TextRange);
        Advance();
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Operand = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses PROCEDURE [IF EXISTS] name {, name}. SetDistinct records IF EXISTS, and multipart
    /// names go into Items. A name is required after every comma.
    /// </summary>
    private bool ParseDropProcedure(out ItemListStatement3 node)
    {
        node = new ItemListStatement3(LookAheadToken.TextRange);
        Advance();
        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.If)
        {
            Advance();
            if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Exists))
            {
                return false;
            }
            node.SetDistinct(true);
        }
        FullyQualifiedNameNode name;
        if (!ParseMultipartName(out name))
        {
            return false;
        }
        node.Items.Add(name);
        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            FullyQualifiedNameNode nextName;
            if (!ParseMultipartName(out nextName))
            {
                return false;
            }
            node.Items.Add(nextName);
        }
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// QUEUE takes one SimpleName from ParseIdentifier2 rather than a multipart name, and stores it
    /// in Inner.
    /// </summary>
    private bool ParseDropQueue(out SingleChildStatement2 node)
    {
        node = new SingleChildStatement2(LookAheadToken.TextRange);
        Advance();
        SimpleName name;
        if (!ParseIdentifier2(out name))
        {
            return false;
        }
        node.Inner = name;
        node.EndOffset = Token.EndOffset;
        return true;
    }
}
