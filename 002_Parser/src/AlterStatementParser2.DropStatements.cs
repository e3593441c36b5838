/*
 * Parses the body of a DROP statement. ParseDropStatement consumes DROP and reads the next token.
 * For two-word forms such as COLUMN, DATABASE, EXTERNAL, EVENT, FULLTEXT, PARTITION, SERVER and
 * WORKLOAD it also reads the token after that, then hands off to one helper per object kind. Each
 * helper builds its node from the look-ahead token's text range before advancing, so the node
 * starts at the first keyword that helper consumes; it then requires its fixed keywords through
 * TryConsumeToken, reads an optional IF EXISTS and one name or a comma list of names, and sets
 * EndOffset from the last consumed token. Every helper returns false at the first unexpected
 * token, and the dispatcher passes that straight up. DROP INDEX goes further and reads, for each
 * index, an optional ON target and a parenthesised WITH list of option nodes.
 */
#pragma warning disable CS0219

using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

using TokenId = Parser.TSQL.Base.TokenId;
using Statement = Parser.TSQL.Base.Ast.Statement;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    /// <summary>
    /// Expects DROP as the look-ahead token. On success, statement holds the node built by the
    /// chosen helper. On failure it is still null, because every failing path returns before
    /// anything is assigned to it.
    /// </summary>
    private bool ParseDropStatement(out Statement statement)
    {
        statement = null;
        // Consumes DROP so the switch sees the object-kind keyword. In the single-word cases that
        // keyword is left for the helper to consume, so the helper's node range starts at it.
        Advance();
        switch (GetLookAheadTokenKind())
        {
            // AGGREGATE is the only kind in this first group that takes IF EXISTS and a multipart
            // name; the helper reads both.
            case TokenId.Aggregate:
                ChildStatement2 aggregate;
                if (!ParseDropAggregate(out aggregate))
                {
                    return false;
                }
                statement = aggregate;
                break;

            case TokenId.Application:
                WrappedStatement7 application;
                if (!ParseDropApplicationRole(out application))
                {
                    return false;
                }
                statement = application;
                break;

            case TokenId.Assembly:
                ConditionalBlockStatement2 assembly;
                if (!ParseDropAssembly(out assembly))
                {
                    return false;
                }
                statement = assembly;
                break;

            case TokenId.Asymmetric:
                OptionalStatement asymmetric;
                if (!ParseDropAsymmetricKey(out asymmetric))
                {
                    return false;
                }
                statement = asymmetric;
                break;

            case TokenId.Availability:
                NamedFlagStatement availability;
                if (!ParseDropAvailabilityGroup(out availability))
                {
                    return false;
                }
                statement = availability;
                break;

            case TokenId.Broker:
                WrappedStatement3 broker;
                if (!ParseDropBrokerPriority(out broker))
                {
                    return false;
                }
                statement = broker;
                break;

            case TokenId.Certificate:
                WrappedValueStatement certificate;
                if (!ParseDropCertificate(out certificate))
                {
                    return false;
                }
                statement = certificate;
                break;

            // COLUMN is consumed here, and ENCRYPTION or MASTER is left for the helper. The
            // resulting node's text range therefore starts at the second keyword, not at COLUMN.
            case TokenId.Column:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Encryption:
                        ClauseStatement columnEncryption;
                        if (!ParseDropColumnEncryptionKey(out columnEncryption))
                        {
                            return false;
                        }
                        statement = columnEncryption;
                        break;

                    case TokenId.Master:
                        ContentStatement columnMaster;
                        if (!ParseDropColumnMasterKey(out columnMaster))
                        {
                            return false;
                        }
                        statement = columnMaster;
                        break;

                    // Any other word after COLUMN fails at once, with COLUMN already consumed.
                    default:
                        return false;
                }
                break;

            case TokenId.Contract:
                WrappedStatement6 contract;
                if (!ParseDropContract(out contract))
                {
                    return false;
                }
                statement = contract;
                break;

            case TokenId.Credential:
                WrapperStatement2 credential;
                if (!ParseDropCredential(out credential))
                {
                    return false;
                }
                statement = credential;
                break;

            case TokenId.Cryptographic:
                WrapperStatement6 cryptographic;
                if (!ParseDropCryptographicProvider(out cryptographic))
                {
                    return false;
                }
                statement = cryptographic;
                break;

            // After DATABASE, the words AUDIT, ENCRYPTION and SCOPED pick specialised helpers, and
            // anything else is treated as a plain DROP DATABASE.
            case TokenId.Database:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Audit:
                        WrappedStatement4 databaseAudit;
                        if (!ParseDropDatabaseAudit(out databaseAudit))
                        {
                            return false;
                        }
                        statement = databaseAudit;
                        break;

                    case TokenId.Encryption:
                        ChildStatement databaseEncryption;
                        if (!ParseDropDatabaseEncryptionKey(out databaseEncryption))
                        {
                            return false;
                        }
                        statement = databaseEncryption;
                        break;

                    case TokenId.Scoped:
                        OptionStatement3 databaseScoped;
                        if (!ParseDropDatabaseScopedCredential(out databaseScoped))
                        {
                            return false;
                        }
                        statement = databaseScoped;
                        break;

                    default:
                        // A plain DROP DATABASE needs IF or a name next. For example, DROP
                        // DATABASE db1 takes this branch with db1 still ahead, while a
                        // non-identifier token such as a number fails here without being consumed.
                        if (GetLookAheadTokenKind() == TokenId.If || AheadIsIdentifier())
                        {
                            OptionStatement2 database;
                            if (!ParseDropDatabase(out database))
                            {
                                return false;
                            }
                            statement = database;
                        }
                        else
                        {
                            return false;
                        }
                        break;
                }
                break;

            case TokenId.Default:
                ItemListStatement2 defaultStatement;
                if (!ParseDropDefault(out defaultStatement))
                {
                    return false;
                }
                statement = defaultStatement;
                break;

            case TokenId.Endpoint:
                StatementHolderNode endpoint;
                if (!ParseDropEndpoint(out endpoint))
                {
                    return false;
                }
                statement = endpoint;
                break;

            // EXTERNAL is consumed here, and the next word chooses among DATA, FILE, LANGUAGE,
            // LIBRARY, RESOURCE and TABLE.
            case TokenId.External:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Data:
                        ReturnStatementNode dataSource;
                        if (!ParseDropExternalDataSource(out dataSource))
                        {
                            return false;
                        }
                        statement = dataSource;
                        break;

                    case TokenId.File:
                        SingleChildStatement3 fileFormat;
                        if (!ParseDropExternalFileFormat(out fileFormat))
                        {
                            return false;
                        }
                        statement = fileFormat;
                        break;

                    case TokenId.Language:
                        ExpressionStatement externalLanguage;
                        if (!ParseDropExternalLanguage(out externalLanguage))
                        {
                            return false;
                        }
                        statement = externalLanguage;
                        break;

                    case TokenId.Library:
                        CompoundStatement7 library;
                        if (!ParseDropExternalLibrary(out library))
                        {
                            return false;
                        }
                        statement = library;
                        break;

                    case TokenId.Resource:
                        WrapperStatement4 resourcePool;
                        if (!ParseDropExternalResourcePool(out resourcePool))
                        {
                            return false;
                        }
                        statement = resourcePool;
                        break;

                    case TokenId.Table:
                        SingleChildStatement table;
                        if (!ParseDropExternalTable(out table))
                        {
                            return false;
                        }
                        statement = table;
                        break;

                    default:
                        return false;
                }
                break;

            // EVENT is consumed here; only NOTIFICATION and SESSION are accepted after it.
            case TokenId.Event:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Notification:
                        DropEventNotificationStatement eventNotification;
                        if (!ParseDropEventNotification(out eventNotification))
                        {
                            return false;
                        }
                        statement = eventNotification;
                        break;

                    case TokenId.Session:
                        WrappedStatement10 eventSession;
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

            // FULLTEXT is consumed here, and CATALOG, INDEX or STOPLIST chooses the helper.
            case TokenId.Fulltext:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Catalog:
                        ContractStatement fulltextCatalog;
                        if (!ParseDropFulltextCatalog(out fulltextCatalog))
                        {
                            return false;
                        }
                        statement = fulltextCatalog;
                        break;

                    case TokenId.Index:
                        TsqlWrapperStatement fulltextIndex;
                        if (!ParseDropFulltextIndex(out fulltextIndex))
                        {
                            return false;
                        }
                        statement = fulltextIndex;
                        break;

                    case TokenId.Stoplist:
                        WrapperStatement9 fulltextStopList;
                        if (!ParseDropFulltextStoplist(out fulltextStopList))
                        {
                            return false;
                        }
                        statement = fulltextStopList;
                        break;

                    default:
                        return false;
                }
                break;

            case TokenId.Function:
                BlockStatement4 function;
                if (!ParseDropFunction(out function))
                {
                    return false;
                }
                statement = function;
                break;

            // DROP INDEX is the only kind whose items can carry their own ON target and WITH
            // options.
            case TokenId.Index:
                DropIndexStatement index;
                if (!ParseDropIndex(out index))
                {
                    return false;
                }
                statement = index;
                break;

            case TokenId.Login:
                SingleNameStatement login;
                if (!ParseDropLogin(out login))
                {
                    return false;
                }
                statement = login;
                break;

            case TokenId.Master:
                EmptyStatement3 master;
                if (!ParseDropMasterKey(out master))
                {
                    return false;
                }
                statement = master;
                break;

            case TokenId.Message:
                WrappedStatement2 message;
                if (!ParseDropMessageType(out message))
                {
                    return false;
                }
                statement = message;
                break;

            // PARTITION is consumed here, so the FUNCTION token in this inner switch belongs to
            // DROP PARTITION FUNCTION, not to DROP FUNCTION.
            case TokenId.Partition:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Function:
                        OtherSingleChildStatement partitionFunction;
                        if (!ParseDropPartitionFunction(out partitionFunction))
                        {
                            return false;
                        }
                        statement = partitionFunction;
                        break;

                    case TokenId.Scheme:
                        SingleOperandStatement2 partitionScheme;
                        if (!ParseDropPartitionScheme(out partitionScheme))
                        {
                            return false;
                        }
                        statement = partitionScheme;
                        break;

                    default:
                        return false;
                }
                break;

            case TokenId.Procedure:
                ItemListStatement3 procedure;
                if (!ParseDropProcedure(out procedure))
                {
                    return false;
                }
                statement = procedure;
                break;

            case TokenId.Queue:
                SingleChildStatement2 queue;
                if (!ParseDropQueue(out queue))
                {
                    return false;
                }
                statement = queue;
                break;

            case TokenId.Remote:
                TargetStatement remote;
                if (!ParseDropRemoteServiceBinding(out remote))
                {
                    return false;
                }
                statement = remote;
                break;

            case TokenId.Resource:
                WrapperStatement7 resource;
                if (!ParseOwnerClause(out resource))
                {
                    return false;
                }
                statement = resource;
                break;

            case TokenId.Role:
                SkipStatementNode role;
                if (!ParseDropClause(out role))
                {
                    return false;
                }
                statement = role;
                break;

            case TokenId.Route:
                BodyStatement route;
                if (!ParseRenameClause(out route))
                {
                    return false;
                }
                statement = route;
                break;

            case TokenId.Rule:
                ListStatementNode rule;
                if (!ParseDropItems(out rule))
                {
                    return false;
                }
                statement = rule;
                break;

            case TokenId.Schema:
                SingleExpressionStatement2 schema;
                if (!ParseMoveClause(out schema))
                {
                    return false;
                }
                statement = schema;
                break;

            case TokenId.Search:
                SingleOperandStatement search;
                if (!ParseDropSearchPropertyList(out search))
                {
                    return false;
                }
                statement = search;
                break;

            case TokenId.Security:
                FlagStatement2 security;
                if (!ParseGrantClause(out security))
                {
                    return false;
                }
                statement = security;
                break;

            case TokenId.Sensitivity:
                StatementBlock sensitivity;
                if (!ParseDropSensitivityClassification(out sensitivity))
                {
                    return false;
                }
                statement = sensitivity;
                break;

            case TokenId.Sequence:
                TableListStatement sequence;
                if (!ParseRevokeClause(out sequence))
                {
                    return false;
                }
                statement = sequence;
                break;

            // SERVER is consumed here; under AUDIT the AUDIT word is consumed too, so the inner
            // test looks one word further.
            case TokenId.Server:
                Advance();
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Audit:
                        Advance();
                        // DROP SERVER AUDIT SPECIFICATION s reaches ParseTransferClause with
                        // SPECIFICATION still ahead, while DROP SERVER AUDIT a reaches
                        // ParseSchemaClause with a ahead. Anything else after AUDIT fails.
                        if (GetLookAheadTokenKind() == TokenId.Specification)
                        {
                            ExpressionStatementNode serverAudit;
                            if (!ParseTransferClause(out serverAudit))
                            {
                                return false;
                            }
                            statement = serverAudit;
                        }
                        else if (AheadIsIdentifier())
                        {
                            WrappedStatement9 audit;
                            if (!ParseSchemaClause(out audit))
                            {
                                return false;
                            }
                            statement = audit;
                        }
                        else
                        {
                            return false;
                        }
                        break;

                    case TokenId.Role:
                        SingleNameStatement2 serverRole;
                        if (!ParseReassignClause(out serverRole))
                        {
                            return false;
                        }
                        statement = serverRole;
                        break;

                    default:
                        return false;
                }
                break;

            case TokenId.Service:
                WrapperStatement8 service;
                if (!ParseChangeClause(out service))
                {
                    return false;
                }
                statement = service;
                break;

            // Kinds not matched above fall through two nested switches. COUNTER and SIGNATURE
            // share ParseDropSignature, the inner switch covers STATISTICS through XML, and any
            // token still unmatched ends in false.
            default:
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Counter:
                    case TokenId.Signature:
                        ClauseNode3 signature;
                        if (!ParseDropSignature(out signature))
                        {
                            return false;
                        }
                        statement = signature;
                        break;

                    default:
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.Statistics:
                                ItemListStatement statistics;
                                if (!ParseColumnList(out statistics))
                                {
                                    return false;
                                }
                                statement = statistics;
                                break;

                            case TokenId.Symmetric:
                                FlaggedStatement symmetric;
                                if (!ParseDropSymmetricKey(out symmetric))
                                {
                                    return false;
                                }
                                statement = symmetric;
                                break;

                            case TokenId.Synonym:
                                OptionStatement4 synonym;
                                if (!ParseSecurityClause(out synonym))
                                {
                                    return false;
                                }
                                statement = synonym;
                                break;

                            case TokenId.Table:
                                DropStatement table;
                                if (!ParseTableList(out table))
                                {
                                    return false;
                                }
                                statement = table;
                                break;

                            case TokenId.Trigger:
                                DropTriggerStatement trigger;
                                if (!ParseTriggerDrop(out trigger))
                                {
                                    return false;
                                }
                                statement = trigger;
                                break;

                            case TokenId.Type:
                                OptionalStatement2 type;
                                if (!ParseExecuteClause(out type))
                                {
                                    return false;
                                }
                                statement = type;
                                break;

                            case TokenId.User:
                                FlaggedStatement3 user;
                                if (!ParseLoginClause(out user))
                                {
                                    return false;
                                }
                                statement = user;
                                break;

                            case TokenId.View:
                                OptionStatement view;
                                if (!ParseProcedureList(out view))
                                {
                                    return false;
                                }
                                statement = view;
                                break;

                            // WORKLOAD is consumed here, and GROUP or CLASSIFIER picks the helper.
                            case TokenId.Workload:
                                Advance();
                                switch (GetLookAheadTokenKind())
                                {
                                    case TokenId.Group:
                                        WrappedStatement5 workloadGroup;
                                        if (!ParseRoleClause(out workloadGroup))
                                        {
                                            return false;
                                        }
                                        statement = workloadGroup;
                                        break;

                                    case TokenId.Classifier:
                                        StatementWrapper2 workloadClassifier;
                                        if (!ParseUserClause(out workloadClassifier))
                                        {
                                            return false;
                                        }
                                        statement = workloadClassifier;
                                        break;

                                    default:
                                        return false;
                                }
                                break;

                            case TokenId.Xml:
                                WrappedStatement xmlSchema;
                                if (!ParseDropXmlSchemaCollection(out xmlSchema))
                                {
                                    return false;
                                }
                                statement = xmlSchema;
                                break;

                            default:
                                return false;
                        }
                        break;
                }
                break;
        }
        // Reached only after a helper succeeded, so statement is non-null. The end is set to the
        // last token consumed anywhere on the chosen path, so the node spans through the final
        // name or closing parenthesis.
        statement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects AGGREGATE ahead. If IF follows, EXISTS must come next, or the method fails with IF
    /// already consumed. IF EXISTS is recorded with SetActive(true); without it the flag stays as
    /// constructed. Exactly one multipart name is read, such as dbo.agg, and a comma after it is
    /// left for the caller.
    /// </summary>
    private bool ParseDropAggregate(out ChildStatement2 aggregateStatement)
    {
        aggregateStatement = new ChildStatement2(this.LookAheadToken.TextRange);

        // AGGREGATE
        Advance();
        // IF
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            // EXISTS
            if (!TryConsumeToken(TokenId.Exists))
            {
                return false;
            }
            aggregateStatement.SetActive(true);
        }

        FullyQualifiedNameNode name;
        if (!ParseMultiPartIdentifier(out name))
        {
            return false;
        }
        aggregateStatement.Child = name;
        aggregateStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects APPLICATION ahead and then requires ROLE. The role name is a single-part identifier,
    /// not a multipart one, and is stored in Expression.
    /// </summary>
    private bool ParseDropApplicationRole(out WrappedStatement7 applicationStatement)
    {
        applicationStatement = new WrappedStatement7(this.LookAheadToken.TextRange);

        // APPLICATION
        Advance();
        // ROLE
        if (!TryConsumeToken(TokenId.Role))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        applicationStatement.Expression = name;
        applicationStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects BROKER ahead and requires PRIORITY before one single-part name, which is kept in
    /// Body.
    /// </summary>
    private bool ParseDropBrokerPriority(out WrappedStatement3 brokerStatement)
    {
        brokerStatement = new WrappedStatement3(this.LookAheadToken.TextRange);

        // BROKER
        Advance();
        // PRIORITY
        if (!TryConsumeToken(TokenId.Priority))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        brokerStatement.Body = name;
        brokerStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects CERTIFICATE ahead and reads exactly one single-part name into Value. The statement
    /// takes no IF EXISTS and no list.
    /// </summary>
    private bool ParseDropCertificate(out WrappedValueStatement certificateStatement)
    {
        certificateStatement = new WrappedValueStatement(this.LookAheadToken.TextRange);

        // CERTIFICATE
        Advance();
        SimpleName certificate;
        if (!ParseIdentifier(out certificate))
        {
            return false;
        }
        certificateStatement.Value = certificate;
        certificateStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a single option from a WITH list and returns false on any leading keyword other than
    /// MAXDOP, ONLINE or MOVE, without consuming it. Each option uses a different field: MAXDOP =
    /// expr fills Constraint through ParseOrExpression, so a full expression such as 2 * 2 is
    /// accepted. ONLINE = ON or OFF fills Index. MOVE TO fills Name and Target.
    /// </summary>
    private bool ParseDropClusteredConstraintOption(out DropClusteredConstraintNode option)
    {
        option = new DropClusteredConstraintNode(this.LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Maxdop:
                Advance();
                // The option type is set before '=' is checked, so a node abandoned on a missing
                // '=' already carries its type.
                option.SetOption(DropClusteredConstraintOptionType.MaxDop);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                SqlExpression maxDop;
                if (!ParseOrExpression(out maxDop))
                {
                    return false;
                }
                option.Constraint = maxDop;
                break;

            case TokenId.Online:
                Advance();
                option.SetOption(DropClusteredConstraintOptionType.Online);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                OnOffOptionNode onlineState;
                if (!ParseOnOffOption(out onlineState))
                {
                    return false;
                }
                option.Index = onlineState;
                break;

            case TokenId.Move:
                Advance();
                // TO
                if (!TryConsumeToken(TokenId.To))
                {
                    return false;
                }
                // Once TO is confirmed, the target must be either a filegroup-style identifier,
                // optionally followed by one parenthesised identifier, or DEFAULT. Anything else
                // fails.
                option.SetOption(DropClusteredConstraintOptionType.MoveTo);
                if (AheadIsIdentifier())
                {
                    SimpleName moveToFilegroup;
                    if (!ParseIdentifier(out moveToFilegroup))
                    {
                        return false;
                    }
                    option.Name = moveToFilegroup;
                    // For example, MOVE TO ps(col) stores ps in Name and col in Target. Only one
                    // identifier fits inside the parentheses, and a comma there makes the
                    // CloseParen check fail.
                    if (GetLookAheadTokenKind() == TokenId.OpenParen)
                    {
                        Advance();
                        SimpleName moveToPartitionScheme;
                        if (!ParseIdentifier(out moveToPartitionScheme))
                        {
                            return false;
                        }
                        option.Target = moveToPartitionScheme;
                        if (!TryConsumeToken(TokenId.CloseParen))
                        {
                            return false;
                        }
                    }
                }
                else if (GetLookAheadTokenKind() == TokenId.Default)
                {
                    if (!TryConsumeToken(TokenId.Default))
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
        option.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one option inside DROP INDEX ... WITH ( ... ) and is called from ParseDropIndexClause
    /// once per comma-separated item. MAXDOP takes only a numeric literal through ParseNameLiteral,
    /// stored in Limit. ONLINE = ON or OFF goes to Filter. MOVE TO goes to Alias and Targets.
    /// FILESTREAM followed by ON goes to Remainder. Any other leading keyword fails without being
    /// consumed.
    /// </summary>
    private bool ParseDropClusteredIndexOption(out DropClusteredIndexNode option)
    {
        option = new DropClusteredIndexNode(this.LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Maxdop:
                Advance();
                option.SetOptionType(DropClusteredIndexOptionType.MaxDop);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                NumericLiteral maxDop;
                if (!ParseNameLiteral(out maxDop))
                {
                    return false;
                }
                option.Limit = maxDop;
                break;

            case TokenId.Online:
                Advance();
                option.SetOptionType(DropClusteredIndexOptionType.Online);
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                OnOffOptionNode onlineState;
                if (!ParseOnOffOption(out onlineState))
                {
                    return false;
                }
                option.Filter = onlineState;
                break;

            case TokenId.Move:
                Advance();
                // TO
                if (!TryConsumeToken(TokenId.To))
                {
                    return false;
                }
                option.SetOptionType(DropClusteredIndexOptionType.MoveTo);
                // DEFAULT is tested before the identifier check. In both branches the move target
                // ends up in Alias, and for DEFAULT it comes from SimpleName.ReadIdentifier after
                // the keyword has been consumed.
                if (GetLookAheadTokenKind() == TokenId.Default)
                {
                    Advance();
                    option.Alias = SimpleName.ReadIdentifier(this);
                }
                else if (AheadIsIdentifier())
                {
                    SimpleName moveToFilegroup;
                    if (!ParseIdentifier(out moveToFilegroup))
                    {
                        return false;
                    }
                    option.Alias = moveToFilegroup;
                    // For example, MOVE TO ps(c1, c2) gives Alias ps and Targets [c1, c2]. The
                    // loop stops at the first token that is not a comma, and that token must be
                    // ')'.
                    if (GetLookAheadTokenKind() == TokenId.OpenParen)
                    {
                        Advance();
                        SimpleName moveToPartitionSchemeColumn;
                        if (!ParseIdentifier(out moveToPartitionSchemeColumn))
                        {
                            return false;
                        }
                        option.Targets.Add(moveToPartitionSchemeColumn);
                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();
                            SimpleName moveToPartitionScheme;
                            if (!ParseIdentifier(out moveToPartitionScheme))
                            {
                                return false;
                            }
                            option.Targets.Add(moveToPartitionScheme);
                        }
                        if (!TryConsumeToken(TokenId.CloseParen))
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

            // FILESTREAM must be followed by ON. The target is DEFAULT or a single identifier, and
            // in either case it lands in Remainder.
            case TokenId.Filestream:
                Advance();
                // ON
                if (!TryConsumeToken(TokenId.On))
                {
                    return false;
                }
                option.SetOptionType(DropClusteredIndexOptionType.FileStreamOn);
                if (GetLookAheadTokenKind() == TokenId.Default)
                {
                    Advance();
                    option.Remainder = SimpleName.ReadIdentifier(this);
                }
                else if (AheadIsIdentifier())
                {
                    SimpleName fileStreamFilegroup;
                    if (!ParseIdentifier(out fileStreamFilegroup))
                    {
                        return false;
                    }
                    option.Remainder = fileStreamFilegroup;
                }
                else
                {
                    return false;
                }
                break;

            default:
                return false;
        }
        option.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with ENCRYPTION ahead, after the dispatcher has already consumed COLUMN. KEY is
    /// required, and one single-part name is stored in Literal.
    /// </summary>
    private bool ParseDropColumnEncryptionKey(out ClauseStatement columnEncryptionKeyStatement)
    {
        columnEncryptionKeyStatement = new ClauseStatement(this.LookAheadToken.TextRange);

        // ENCRYPTION
        Advance();
        // KEY
        if (!TryConsumeToken(TokenId.Key))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        columnEncryptionKeyStatement.Literal = name;
        columnEncryptionKeyStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with MASTER ahead, after COLUMN has been consumed. KEY is required, and one
    /// single-part name is stored in Content.
    /// </summary>
    private bool ParseDropColumnMasterKey(out ContentStatement columnMasterKeyStatement)
    {
        columnMasterKeyStatement = new ContentStatement(this.LookAheadToken.TextRange);

        // MASTER
        Advance();
        // KEY
        if (!TryConsumeToken(TokenId.Key))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        columnMasterKeyStatement.Content = name;
        columnMasterKeyStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects CONTRACT ahead and reads one single-part name into Body.
    /// </summary>
    private bool ParseDropContract(out WrappedStatement6 contractStatement)
    {
        contractStatement = new WrappedStatement6(this.LookAheadToken.TextRange);

        // CONTRACT
        Advance();
        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        contractStatement.Body = name;
        contractStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects CREDENTIAL ahead and reads one single-part name into Inner. The database-scoped form
    /// is handled separately, by ParseDropDatabaseScopedCredential.
    /// </summary>
    private bool ParseDropCredential(out WrapperStatement2 credentialStatement)
    {
        credentialStatement = new WrapperStatement2(this.LookAheadToken.TextRange);

        // CREDENTIAL
        Advance();
        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        credentialStatement.Inner = name;
        credentialStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects CRYPTOGRAPHIC ahead and requires PROVIDER before one single-part name, which is
    /// stored in Inner.
    /// </summary>
    private bool ParseDropCryptographicProvider(out WrapperStatement6 cryptographicStatement)
    {
        cryptographicStatement = new WrapperStatement6(this.LookAheadToken.TextRange);

        // CRYPTOGRAPHIC
        Advance();
        // PROVIDER
        if (!TryConsumeToken(TokenId.Provider))
        {
            return false;
        }
        SimpleName provider;
        if (!ParseIdentifier(out provider))
        {
            return false;
        }
        cryptographicStatement.Inner = provider;
        cryptographicStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Unlike the other helpers, this one consumes no keyword of its own, because the dispatcher
    /// has already consumed DATABASE. The node therefore starts at IF or at the first name. IF
    /// EXISTS is recorded with SetExclusive(true).
    /// </summary>
    private bool ParseDropDatabase(out OptionStatement2 databaseStatement)
    {
        databaseStatement = new OptionStatement2(this.LookAheadToken.TextRange);

        // IF
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            // EXISTS
            if (!TryConsumeToken(TokenId.Exists))
            {
                return false;
            }
            databaseStatement.SetExclusive(true);
        }

        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        // Names are collected in order. DROP DATABASE IF EXISTS a, b gives Options [a, b]. A
        // trailing comma with no name after it fails in ParseIdentifier.
        databaseStatement.Options.Add(name);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            SimpleName name2;
            if (!ParseIdentifier(out name2))
            {
                return false;
            }
            databaseStatement.Options.Add(name2);
        }
        databaseStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with AUDIT ahead after DATABASE has been consumed. SPECIFICATION is required, and one
    /// single-part name goes to Inner.
    /// </summary>
    private bool ParseDropDatabaseAudit(out WrappedStatement4 specificationStatement)
    {
        specificationStatement = new WrappedStatement4(this.LookAheadToken.TextRange);

        // AUDIT
        Advance();
        // SPECIFICATION
        if (!TryConsumeToken(TokenId.Specification))
        {
            return false;
        }

        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        specificationStatement.Inner = name;
        specificationStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with ENCRYPTION ahead. Only the keywords ENCRYPTION KEY are read, since this form
    /// names nothing; the node just records the range of those two tokens.
    /// </summary>
    private bool ParseDropDatabaseEncryptionKey(out ChildStatement encryptionKeyStatement)
    {
        encryptionKeyStatement = new ChildStatement(this.LookAheadToken.TextRange);

        // ENCRYPTION
        Advance();
        // KEY
        if (!TryConsumeToken(TokenId.Key))
        {
            return false;
        }
        encryptionKeyStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with SCOPED ahead. Here IF EXISTS comes after the words SCOPED CREDENTIAL rather than
    /// right after DROP, and it is recorded with SetIsEnabled(true). A single multipart name is
    /// stored in Target.
    /// </summary>
    private bool ParseDropDatabaseScopedCredential(out OptionStatement3 scopedCredentialStatement)
    {
        scopedCredentialStatement = new OptionStatement3(this.LookAheadToken.TextRange);

        // SCOPED
        Advance();
        // CREDENTIAL
        if (!TryConsumeToken(TokenId.Credential))
        {
            return false;
        }
        // IF
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            // EXISTS
            if (!TryConsumeToken(TokenId.Exists))
            {
                return false;
            }
            scopedCredentialStatement.SetIsEnabled(true);
        }

        FullyQualifiedNameNode name;
        if (!ParseMultiPartIdentifier(out name))
        {
            return false;
        }
        scopedCredentialStatement.Target = name;
        scopedCredentialStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects DEFAULT ahead. An optional IF EXISTS applies to the whole list and is recorded with
    /// SetFlag(true). Then one or more comma-separated multipart names are added to Items in order.
    /// </summary>
    private bool ParseDropDefault(out ItemListStatement2 defaultStatement)
    {
        defaultStatement = new ItemListStatement2(this.LookAheadToken.TextRange);

        // DEFAULT
        Advance();
        // IF
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            // EXISTS
            if (!TryConsumeToken(TokenId.Exists))
            {
                return false;
            }
            defaultStatement.SetFlag(true);
        }

        FullyQualifiedNameNode defaultId;
        if (!ParseMultiPartIdentifier(out defaultId))
        {
            return false;
        }
        defaultStatement.Items.Add(defaultId);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            FullyQualifiedNameNode defaultId2;
            if (!ParseMultiPartIdentifier(out defaultId2))
            {
                return false;
            }
            defaultStatement.Items.Add(defaultId2);
        }
        defaultStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects ENDPOINT ahead and reads one single-part name into Inner.
    /// </summary>
    private bool ParseDropEndpoint(out StatementHolderNode endpointStatement)
    {
        endpointStatement = new StatementHolderNode(this.LookAheadToken.TextRange);

        // ENDPOINT
        Advance();
        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        endpointStatement.Inner = name;
        endpointStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with NOTIFICATION ahead, after EVENT has been consumed. It reads a comma list of
    /// multipart notification names into Events, requires ON, and then requires a scope of
    /// DATABASE, QUEUE name or SERVER, recorded with SetNotificationType.
    /// </summary>
    private bool ParseDropEventNotification(out DropEventNotificationStatement notificationStatement)
    {
        TokenId tokenid;
        Parser.Base.Token token = this.LookAheadToken;
        notificationStatement = new DropEventNotificationStatement(token.TextRange);

        // NOTIFICATION
        Advance();
        FullyQualifiedNameNode name;
        if (!ParseMultiPartIdentifier(out name))
        {
            return false;
        }
        notificationStatement.Events.Add(name);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            FullyQualifiedNameNode name2;
            if (!ParseMultiPartIdentifier(out name2))
            {
                return false;
            }
            notificationStatement.Events.Add(name2);
        }

        // ON
        if (!TryConsumeToken(TokenId.On))
        {
            return false;
        }

        // The kind is kept in tokenid so the default branch can test for SERVER without reading
        // the look-ahead again.
        tokenid = GetLookAheadTokenKind();
        switch (tokenid)
        {
            case TokenId.Database:
                Advance();
                notificationStatement.SetNotificationType(DropEventNotificationType.Database);
                break;

            // QUEUE is the only scope that carries a name. For example, ON QUEUE q sets Name to q,
            // while ON DATABASE and ON SERVER leave Name unset.
            case TokenId.Queue:
                Advance();
                notificationStatement.SetNotificationType(DropEventNotificationType.Queue);
                SimpleName queueName;
                if (!ParseIdentifier(out queueName))
                {
                    return false;
                }
                notificationStatement.Name = queueName;
                break;

            default:
                if (tokenid == TokenId.Server)
                {
                    Advance();
                    notificationStatement.SetNotificationType(DropEventNotificationType.Server);
                }
                else
                {
                    return false;
                }
                break;
        }

        // token is reused to hold the last consumed token, whose end closes the statement.
        token = this.Token;
        notificationStatement.EndOffset = token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with DATA ahead after EXTERNAL has been consumed. SOURCE is required, and one
    /// single-part name goes to Body.
    /// </summary>
    private bool ParseDropExternalDataSource(out ReturnStatementNode dataSourceStatement)
    {
        dataSourceStatement = new ReturnStatementNode(this.LookAheadToken.TextRange);

        // DATA
        Advance();
        // SOURCE
        if (!TryConsumeToken(TokenId.Source))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        dataSourceStatement.Body = name;
        dataSourceStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with FILE ahead after EXTERNAL has been consumed. FORMAT is required, and one
    /// single-part name goes to Child.
    /// </summary>
    private bool ParseDropExternalFileFormat(out SingleChildStatement3 fileFormatStatement)
    {
        fileFormatStatement = new SingleChildStatement3(this.LookAheadToken.TextRange);

        // FILE
        Advance();
        // FORMAT
        if (!TryConsumeToken(TokenId.Format))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        fileFormatStatement.Child = name;
        fileFormatStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with LANGUAGE ahead after EXTERNAL has been consumed, and reads one single-part name
    /// into Expression.
    /// </summary>
    private bool ParseDropExternalLanguage(out ExpressionStatement languageStatement)
    {
        languageStatement = new ExpressionStatement(this.LookAheadToken.TextRange);

        // LANGUAGE
        Advance();
        SimpleName language;
        if (!ParseIdentifier(out language))
        {
            return false;
        }
        languageStatement.Expression = language;
        languageStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with LIBRARY ahead after EXTERNAL has been consumed. It reads the library name and
    /// then an optional AUTHORIZATION owner.
    /// </summary>
    private bool ParseDropExternalLibrary(out CompoundStatement7 libraryStatement)
    {
        libraryStatement = new CompoundStatement7(this.LookAheadToken.TextRange);

        // LIBRARY
        Advance();
        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        libraryStatement.First = name;
        // DROP EXTERNAL LIBRARY lib AUTHORIZATION own sets First to lib and Second to own. Without
        // AUTHORIZATION, Second stays unset and the statement ends after the name.
        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            SimpleName authorization;
            if (!ParseIdentifier(out authorization))
            {
                return false;
            }
            libraryStatement.Second = authorization;
        }
        libraryStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with RESOURCE ahead after EXTERNAL has been consumed. POOL is required, and one
    /// single-part name goes to Body.
    /// </summary>
    private bool ParseDropExternalResourcePool(out WrapperStatement4 resourcePoolStatement)
    {
        resourcePoolStatement = new WrapperStatement4(this.LookAheadToken.TextRange);

        // RESOURCE
        Advance();
        // POOL
        if (!TryConsumeToken(TokenId.Pool))
        {
            return false;
        }
        SimpleName poolName;
        if (!ParseIdentifier(out poolName))
        {
            return false;
        }
        resourcePoolStatement.Body = poolName;
        resourcePoolStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with TABLE ahead after EXTERNAL has been consumed. The table name may be multipart,
    /// such as db.dbo.t, and goes to Inner.
    /// </summary>
    private bool ParseDropExternalTable(out SingleChildStatement tableStatement)
    {
        tableStatement = new SingleChildStatement(this.LookAheadToken.TextRange);

        // TABLE
        Advance();
        FullyQualifiedNameNode schemaObject;
        if (!ParseMultiPartIdentifier(out schemaObject))
        {
            return false;
        }
        tableStatement.Inner = schemaObject;
        tableStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with CATALOG ahead after FULLTEXT has been consumed, and reads one single-part name
    /// into Inner.
    /// </summary>
    private bool ParseDropFulltextCatalog(out ContractStatement fulltextCatalogStatement)
    {
        fulltextCatalogStatement = new ContractStatement(this.LookAheadToken.TextRange);

        // CATALOG
        Advance();
        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        fulltextCatalogStatement.Inner = name;
        fulltextCatalogStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with INDEX ahead after FULLTEXT has been consumed. No index name is read: ON is
    /// required immediately, and the multipart table name after it goes to Body.
    /// </summary>
    private bool ParseDropFulltextIndex(out TsqlWrapperStatement fulltextIndexStatement)
    {
        fulltextIndexStatement = new TsqlWrapperStatement(this.LookAheadToken.TextRange);

        // INDEX
        Advance();

        // ON
        if (!TryConsumeToken(TokenId.On))
        {
            return false;
        }

        FullyQualifiedNameNode objectName;
        if (!ParseMultiPartIdentifier(out objectName))
        {
            return false;
        }
        fulltextIndexStatement.Body = objectName;
        fulltextIndexStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with STOPLIST ahead after FULLTEXT has been consumed, and reads one single-part name
    /// into Child.
    /// </summary>
    private bool ParseDropFulltextStoplist(out WrapperStatement9 fulltextStopListStatement)
    {
        fulltextStopListStatement = new WrapperStatement9(this.LookAheadToken.TextRange);

        // STOPLIST
        Advance();

        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        fulltextStopListStatement.Child = name;
        fulltextStopListStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects FUNCTION ahead. An optional IF EXISTS is recorded once with SetEnabled(true). Then
    /// one or more comma-separated multipart function names are added to Statements in order.
    /// </summary>
    private bool ParseDropFunction(out BlockStatement4 functionStatement)
    {
        functionStatement = new BlockStatement4(this.LookAheadToken.TextRange);

        // FUNCTION
        Advance();
        // IF
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            // EXISTS
            if (!TryConsumeToken(TokenId.Exists))
            {
                return false;
            }
            functionStatement.SetEnabled(true);
        }

        FullyQualifiedNameNode functionId;
        if (!ParseMultiPartIdentifier(out functionId))
        {
            return false;
        }
        functionStatement.Statements.Add(functionId);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            FullyQualifiedNameNode functionId2;
            if (!ParseMultiPartIdentifier(out functionId2))
            {
                return false;
            }
            functionStatement.Statements.Add(functionId2);
        }
        functionStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects INDEX ahead. An optional IF EXISTS, recorded with SetFlagged(true), applies once to
    /// the whole list. Each comma-separated item is one index clause, so at least one clause is
    /// required.
    /// </summary>
    private bool ParseDropIndex(out DropIndexStatement indexStatement)
    {
        indexStatement = new DropIndexStatement(this.LookAheadToken.TextRange);

        // INDEX
        Advance();
        // IF
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            // EXISTS
            if (!TryConsumeToken(TokenId.Exists))
            {
                return false;
            }
            indexStatement.SetFlagged(true);
        }

        RangeNode indexClause;
        if (!ParseDropIndexClause(out indexClause))
        {
            return false;
        }
        indexStatement.Items.Add(indexClause);
        // The commas seen here separate index clauses. Commas inside WITH ( ... ) never reach this
        // loop, because ParseDropIndexClause consumes them up to ')'. So ix1 ON t WITH (ONLINE =
        // ON, MAXDOP = 2), ix2 ON u yields two clauses, the first holding two options.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            RangeNode indexClause2;
            if (!ParseDropIndexClause(out indexClause2))
            {
                return false;
            }
            indexStatement.Items.Add(indexClause2);
        }
        indexStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads one index clause. It stores a multipart index name in Start and, when ON follows, a
    /// multipart table name in End. Without ON the clause ends after the name, as in t.ix1, and a
    /// WITH is not looked for.
    /// </summary>
    private bool ParseDropIndexClause(out RangeNode indexClause)
    {
        indexClause = new RangeNode(this.LookAheadToken.TextRange);

        FullyQualifiedNameNode indexName;
        if (!ParseMultiPartIdentifier(out indexName))
        {
            return false;
        }
        indexClause.Start = indexName;

        // ON
        if (GetLookAheadTokenKind() == TokenId.On)
        {
            Advance();
            FullyQualifiedNameNode onName;
            if (!ParseMultiPartIdentifier(out onName))
            {
                return false;
            }
            indexClause.End = onName;

            // WITH
            if (GetLookAheadTokenKind() == TokenId.With)
            {
                Advance();
                if (!TryConsumeToken(TokenId.OpenParen))
                {
                    return false;
                }
                DropClusteredIndexNode option;
                if (!ParseDropClusteredIndexOption(out option))
                {
                    return false;
                }
                indexClause.Items.Add(option);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    DropClusteredIndexNode option2;
                    if (!ParseDropClusteredIndexOption(out option2))
                    {
                        return false;
                    }
                    indexClause.Items.Add(option2);
                }
                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }
            }
        }
        indexClause.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects LOGIN ahead and reads one single-part name into Target.
    /// </summary>
    private bool ParseDropLogin(out SingleNameStatement loginStatement)
    {
        loginStatement = new SingleNameStatement(this.LookAheadToken.TextRange);

        // LOGIN
        Advance();
        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        loginStatement.Target = name;
        loginStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects MASTER ahead and requires KEY. No name follows, so the node only spans MASTER KEY.
    /// </summary>
    private bool ParseDropMasterKey(out EmptyStatement3 masterKeyStatement)
    {
        masterKeyStatement = new EmptyStatement3(this.LookAheadToken.TextRange);

        // MASTER
        Advance();
        // KEY
        if (!TryConsumeToken(TokenId.Key))
        {
            return false;
        }
        masterKeyStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects MESSAGE ahead and requires TYPE before one single-part name, which is stored in
    /// Inner.
    /// </summary>
    private bool ParseDropMessageType(out WrappedStatement2 messageStatement)
    {
        messageStatement = new WrappedStatement2(this.LookAheadToken.TextRange);

        // MESSAGE
        Advance();
        // TYPE
        if (!TryConsumeToken(TokenId.Type))
        {
            return false;
        }
        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        messageStatement.Inner = name;
        messageStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with FUNCTION ahead after PARTITION has been consumed. It reads a single-part name
    /// into Child, unlike DROP FUNCTION, which takes a multipart list.
    /// </summary>
    private bool ParseDropPartitionFunction(out OtherSingleChildStatement partitionFunctionStatement)
    {
        partitionFunctionStatement = new OtherSingleChildStatement(this.LookAheadToken.TextRange);

        // FUNCTION
        Advance();
        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        partitionFunctionStatement.Child = name;
        partitionFunctionStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called with SCHEME ahead after PARTITION has been consumed, and reads one single-part name
    /// into Operand.
    /// </summary>
    private bool ParseDropPartitionScheme(out SingleOperandStatement2 partitionSchemeStatement)
    {
        partitionSchemeStatement = new SingleOperandStatement2(this.LookAheadToken.TextRange);

        // SCHEME
        Advance();
        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        partitionSchemeStatement.Operand = name;
        partitionSchemeStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects PROCEDURE ahead. An optional IF EXISTS is recorded once with SetDistinct(true). Then
    /// one or more comma-separated multipart procedure names are added to Items; DROP PROCEDURE IF
    /// EXISTS dbo.p1, p2 gives two items.
    /// </summary>
    private bool ParseDropProcedure(out ItemListStatement3 procedureStatement)
    {
        procedureStatement = new ItemListStatement3(this.LookAheadToken.TextRange);

        // PROCEDURE
        Advance();
        // IF
        if (GetLookAheadTokenKind() == TokenId.If)
        {
            Advance();

            // EXISTS
            if (!TryConsumeToken(TokenId.Exists))
            {
                return false;
            }
            procedureStatement.SetDistinct(true);
        }

        FullyQualifiedNameNode procedureId;
        if (!ParseMultiPartIdentifier(out procedureId))
        {
            return false;
        }
        procedureStatement.Items.Add(procedureId);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            FullyQualifiedNameNode procedureId2;
            if (!ParseMultiPartIdentifier(out procedureId2))
            {
                return false;
            }
            procedureStatement.Items.Add(procedureId2);
        }
        procedureStatement.EndOffset = this.Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Expects QUEUE ahead and reads one single-part name into Inner.
    /// </summary>
    private bool ParseDropQueue(out SingleChildStatement2 queueStatement)
    {
        queueStatement = new SingleChildStatement2(this.LookAheadToken.TextRange);

        // QUEUE
        Advance();

        SimpleName name;
        if (!ParseIdentifier(out name))
        {
            return false;
        }
        queueStatement.Inner = name;
        queueStatement.EndOffset = this.Token.EndOffset;
        return true;
    }
}
