internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    /// <summary>
    /// Hands the lexer to TSqlSemanticLookahead. Every parse method below reads tokens through
    /// LookAheadToken, Token, Advance and the lookahead tests that this class inherits.
    /// </summary>
    internal AlterStatementParser3(Parser.Base.BaseLexer lexer) : base(lexer) { }
    internal static bool[] KeywordFlags =
    {
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, true, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false,
        false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false
    };
    /// <summary>
    /// Parses an identifier, then token id 39, then a boolean expression. The identifier goes into
    /// Left and the expression into Right. Any mismatch returns false at once.
    /// </summary>
    private bool ParseAssignmentClause(out PairNode8 result)
    {
        // The node's start is taken from the lookahead before anything is consumed. Its end is
        // taken from Token after the last consume. The span therefore covers exactly the tokens
        // this method read. Every parse method in this class follows the same pattern.
        result = new PairNode8(LookAheadToken.TextRange);
        SimpleName name;
        // On failure the method returns false with result only partly filled. Tokens already
        // consumed are not given back here, so the caller sees the stream positioned after the
        // failing point.
        if (!ParseIdentifier2(out name)) { return false; }
        result.Left = name;
        // TryConsumeToken both tests and consumes. When the lookahead is not token id 39, it
        // returns false and this method stops before parsing the value.
        if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
        SqlExpression value;
        if (!ParseBooleanExpression(out value)) { return false; }
        result.Right = value;
        // Token is now the last token of the boolean expression, so the pair spans from the
        // identifier through the end of the value.
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Accepts exactly one of fifteen algorithm keywords and consumes it. The node records only the
    /// span of that one keyword, not which algorithm it was. A consumer must read the source text
    /// in the range to tell, for example, AES_256 from RC4.
    /// </summary>
    private bool ParseEncryptionAlgorithm(out PunctuationNode result)
    {
        result = new PunctuationNode(LookAheadToken.TextRange);
        // Each accepted case just advances past its keyword. No other token is read, so the result
        // is always a single-token node.
        switch (GetLookAheadTokenKind())
        {
            case Parser.TSQL.Base.TokenId.Rsa_4096: Advance(); break;
            case Parser.TSQL.Base.TokenId.Rsa_3072: Advance(); break;
            case Parser.TSQL.Base.TokenId.Rsa_2048: Advance(); break;
            case Parser.TSQL.Base.TokenId.Rsa_1024: Advance(); break;
            case Parser.TSQL.Base.TokenId.Rsa_512: Advance(); break;
            case Parser.TSQL.Base.TokenId.Des: Advance(); break;
            case Parser.TSQL.Base.TokenId.Triple_Des: Advance(); break;
            case Parser.TSQL.Base.TokenId.Triple_Des_3Key: Advance(); break;
            case Parser.TSQL.Base.TokenId.Rc2: Advance(); break;
            case Parser.TSQL.Base.TokenId.Rc4: Advance(); break;
            case Parser.TSQL.Base.TokenId.Rc4_128: Advance(); break;
            case Parser.TSQL.Base.TokenId.Desx: Advance(); break;
            case Parser.TSQL.Base.TokenId.Aes_128: Advance(); break;
            case Parser.TSQL.Base.TokenId.Aes_192: Advance(); break;
            case Parser.TSQL.Base.TokenId.Aes_256: Advance(); break;
            // Any other token returns false without consuming anything, so the caller can still
            // try another reading at the same position.
            default: return false;
        }
        // For input AES_256, the start and end both come from that one token: start from the
        // lookahead before Advance, end from Token after it.
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Top-level dispatcher for ALTER statements. It consumes the leading token and then picks a
    /// sub-parser from the next keyword. Some object kinds take two or three keywords; for these,
    /// the intermediate keyword is consumed here before the final switch.
    /// </summary>
    private bool ParseAlterStatement(out Parser.TSQL.Base.Ast.Statement result)
    {
        // Set to null first so that every early false return leaves a defined value in the out
        // parameter.
        result = null;
        // Consumes the leading token unconditionally. The caller must already have checked that
        // the current lookahead starts an ALTER statement.
        Advance();
        Parser.TSQL.Base.TokenId tokenKind = GetLookAheadTokenKind();
        Parser.TSQL.Base.TokenId nextKind;
        // PROC and PROCEDURE are both accepted as the same statement and are routed to
        // ParseAlterProcedure before the main switch.
        bool isProcedure = ((tokenKind == Parser.TSQL.Base.TokenId.Proc) || (tokenKind == Parser.TSQL.Base.TokenId.Procedure));
        Parser.TSQL.Base.TokenId scopedKind;
        // The sub-parser is called with the lookahead still on PROC or PROCEDURE, so it consumes
        // that keyword itself.
        if (isProcedure) { CompoundStatement8 procedure; if (!ParseAlterProcedure(out procedure)) { return false; } result = procedure; }
        else
        {
            tokenKind = GetLookAheadTokenKind();
            switch (tokenKind)
            {
                // In most single-keyword cases the keyword is not consumed here. The sub-parser
                // creates its node at that keyword and advances past it itself.
                case Parser.TSQL.Base.TokenId.Function: { CreateFunctionStatement2 function; if (!ParseAlterFunction(out function)) { return false; } result = function; break; }
                case Parser.TSQL.Base.TokenId.Trigger: { TriggerStatement2 trigger; if (!ParseAlterTrigger(out trigger)) { return false; } result = trigger; break; }
                case Parser.TSQL.Base.TokenId.View: { FlaggedStatement5 view; if (!ParseAlterView(out view)) { return false; } result = view; break; }
                // Unlike its neighbours, this case consumes the TABLE keyword before calling
                // ParseAlterTable. That method therefore starts one token later, at whatever
                // follows TABLE.
                case Parser.TSQL.Base.TokenId.Table: Advance(); { AlterTableStatement3 table; if (!ParseAlterTable(out table)) { return false; } result = table; break; }
                case Parser.TSQL.Base.TokenId.Schema: { SchemaTransferStatement schema; if (!ParseAlterSchema(out schema)) { return false; } result = schema; break; }
                case Parser.TSQL.Base.TokenId.Application: { TsqlBatchStatement applicationRole; if (!ParseAlterApplicationRole(out applicationRole)) { return false; } result = applicationRole; break; }
                case Parser.TSQL.Base.TokenId.Assembly: { MergeStatement2 assembly; if (!ParseAlterAssembly(out assembly)) { return false; } result = assembly; break; }
                case Parser.TSQL.Base.TokenId.Asymmetric: { AlterAsymmetricKeyStatement asymmetricKey; if (!ParseAlterAsymmetricKey(out asymmetricKey)) { return false; } result = asymmetricKey; break; }
                case Parser.TSQL.Base.TokenId.Authorization: { TripleOperandStatement authorization; if (!ParseAlterAuthorization(out authorization)) { return false; } result = authorization; break; }
                case Parser.TSQL.Base.TokenId.Availability: { AlterAvailabilityGroupStatement availabilityGroup; if (!ParseAlterAvailabilityGroup(out availabilityGroup)) { return false; } result = availabilityGroup; break; }
                case Parser.TSQL.Base.TokenId.Broker: { BrokerStatement broker; if (!ParseAlterBroker(out broker)) { return false; } result = broker; break; }
                case Parser.TSQL.Base.TokenId.Certificate: { AlterCertificateStatement certificate; if (!ParseAlterCertificate(out certificate)) { return false; } result = certificate; break; }
                case Parser.TSQL.Base.TokenId.Column: { AlterColumnEncryptionKeyStatement columnKey; if (!ParseAlterColumnEncryptionKey(out columnKey)) { return false; } result = columnKey; break; }
                case Parser.TSQL.Base.TokenId.Credential: { IfStatement3 credential; if (!ParseAlterCredential(out credential)) { return false; } result = credential; break; }
                case Parser.TSQL.Base.TokenId.Cryptographic: { AlterCryptographicProviderStatement provider; if (!ParseAlterCryptographicProvider(out provider)) { return false; } result = provider; break; }
                // DATABASE is consumed here so that the nested switch can look at the word after
                // it. For example, ALTER DATABASE AUDIT and ALTER DATABASE mydb reach different
                // sub-parsers.
                case Parser.TSQL.Base.TokenId.Database:
                {
                    Advance();
                    nextKind = GetLookAheadTokenKind();
                    switch (nextKind)
                    {
                        // These sub-parsers start with the lookahead on their own keyword, which
                        // is AUDIT, COMPATIBILITY or ENCRYPTION.
                        case Parser.TSQL.Base.TokenId.Audit: { Parser.TSQL.Base.MultiPartStatement2 audit; if (!ParseAlterDatabaseAudit(out audit)) { return false; } result = audit; break; }
                        case Parser.TSQL.Base.TokenId.Compatibility: { SingleOperandStatement3 compatibility; if (!ParseDatabaseCompatibility(out compatibility)) { return false; } result = compatibility; break; }
                        case Parser.TSQL.Base.TokenId.Encryption: { PairStatement2 encryption; if (!ParseAlterDatabaseEncryption(out encryption)) { return false; } result = encryption; break; }
                        // SCOPED needs one more keyword to decide, so it is consumed and the
                        // following word chooses between CONFIGURATION and CREDENTIAL.
                        case Parser.TSQL.Base.TokenId.Scoped:
                        {
                            Advance();
                            scopedKind = GetLookAheadTokenKind();
                            switch (scopedKind)
                            {
                                case Parser.TSQL.Base.TokenId.Configuration: { AlterScopedConfigurationStatement scopedConfiguration; if (!ParseAlterDatabaseScopedConfiguration(out scopedConfiguration)) { return false; } result = scopedConfiguration; break; }
                                // The scoped credential form delegates to ParseAlterDatabaseScopedCredential, and
                                // its result is stored as the statement.
                                case Parser.TSQL.Base.TokenId.Credential: { ArgumentStatement scopedCredential; if (!ParseAlterDatabaseScopedCredential(out scopedCredential)) { return false; } result = scopedCredential; break; }
                                // Any other word after SCOPED rejects the whole statement, with
                                // ALTER, DATABASE and SCOPED already consumed.
                                default: return false;
                            }
                            break;
                        }
                        // A second DATABASE keyword after the first routes to
                        // ParseAlterDatabaseKeyword.
                        case Parser.TSQL.Base.TokenId.Database: { WrappedStatement8 database; if (!ParseAlterDatabaseKeyword(out database)) { return false; } result = database; break; }
                        default:
                        {
                            // Reached only when none of the keyword cases above matched, so those
                            // keywords take precedence over a database name. CURRENT or an
                            // identifier starts the general ALTER DATABASE form.
                            if (((GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Current) || AheadIsIdentifier()))
                            {
                                AlterDatabaseStatement alterDatabase;
                                // ParseAlterDatabase is entered with the lookahead on the database
                                // name or on CURRENT, because DATABASE was already consumed above.
                                if (!ParseAlterDatabase(out alterDatabase)) { return false; }
                                result = alterDatabase;
                            }
                            else { return false; }
                            break;
                        }
                    }
                    break;
                }
                // The ENDPOINT form delegates to ParseAlterEndpoint.
                case Parser.TSQL.Base.TokenId.Endpoint: { BulkLoadNode endpoint; if (!ParseAlterEndpoint(out endpoint)) { return false; } result = endpoint; break; }
                case Parser.TSQL.Base.TokenId.Event: { AlterEventSessionStatement eventSession; if (!ParseAlterEventSession(out eventSession)) { return false; } result = eventSession; break; }
                // EXTERNAL is consumed so the next word can pick DATA, LANGUAGE, LIBRARY or
                // RESOURCE. Any other word returns false.
                case Parser.TSQL.Base.TokenId.External:
                {
                    Advance();
                    nextKind = GetLookAheadTokenKind();
                    switch (nextKind)
                    {
                        case Parser.TSQL.Base.TokenId.Data: { ValuesStatement dataSource; if (!ParseExternalDataSourceStatement(out dataSource)) { return false; } result = dataSource; break; }
                        case Parser.TSQL.Base.TokenId.Language: { AlterExternalLanguageStatement language; if (!ParseAlterExternalLanguage(out language)) { return false; } result = language; break; }
                        case Parser.TSQL.Base.TokenId.Library: { CaseNode library; if (!ParseAlterExternalLibrary(out library)) { return false; } result = library; break; }
                        // EXTERNAL RESOURCE delegates to ParseAlterExternalResourcePool, with the
                        // lookahead still on RESOURCE.
                        case Parser.TSQL.Base.TokenId.Resource: { DropTableStatement resourcePool; if (!ParseAlterExternalResourcePool(out resourcePool)) { return false; } result = resourcePool; break; }
                        default: return false;
                    }
                    break;
                }
                // FULLTEXT is consumed here, and the next keyword selects the catalog, index or
                // stoplist sub-parser.
                case Parser.TSQL.Base.TokenId.Fulltext:
                {
                    Advance();
                    nextKind = GetLookAheadTokenKind();
                    switch (nextKind)
                    {
                        case Parser.TSQL.Base.TokenId.Catalog: { Parser.Db2.Ast.AlterFulltextCatalogStatement catalog; if (!ParseAlterFulltextCatalogClause(out catalog)) { return false; } result = catalog; break; }
                        case Parser.TSQL.Base.TokenId.Index: { BlockStatement2 fulltextIndex; if (!ParseAlterFulltextIndex(out fulltextIndex)) { return false; } result = fulltextIndex; break; }
                        case Parser.TSQL.Base.TokenId.Stoplist: { AlterFulltextStoplistStatement stoplist; if (!ParseAlterFulltextStoplist(out stoplist)) { return false; } result = stoplist; break; }
                        default: return false;
                    }
                    break;
                }
                case Parser.TSQL.Base.TokenId.Index: { AlterIndexStatement index; if (!ParseAlterIndex(out index)) { return false; } result = index; break; }
                case Parser.TSQL.Base.TokenId.Login: { AlterLoginStatement login; if (!ParseAlterLogin(out login)) { return false; } result = login; break; }
                case Parser.TSQL.Base.TokenId.Master: { AlterMasterKeyStatement masterKey; if (!ParseAlterMasterKey(out masterKey)) { return false; } result = masterKey; break; }
                case Parser.TSQL.Base.TokenId.Message: { AlterMessageTypeValidationStatement messageType; if (!ParseAlterMessageType(out messageType)) { return false; } result = messageType; break; }
                // PARTITION is consumed so that FUNCTION can be told apart from SCHEME. The same
                // FUNCTION token at the top level instead routes to ParseAlterFunction.
                case Parser.TSQL.Base.TokenId.Partition:
                {
                    Advance();
                    nextKind = GetLookAheadTokenKind();
                    switch (nextKind)
                    {
                        case Parser.TSQL.Base.TokenId.Function: { AlterPartitionFunctionNode partitionFunction; if (!ParseAlterPartitionFunction(out partitionFunction)) { return false; } result = partitionFunction; break; }
                        case Parser.TSQL.Base.TokenId.Scheme: { SetStatement3 partitionScheme; if (!ParseAlterPartitionScheme(out partitionScheme)) { return false; } result = partitionScheme; break; }
                        default: return false;
                    }
                    break;
                }
                case Parser.TSQL.Base.TokenId.Queue: { AlterQueueStatement queue; if (!ParseAlterQueue(out queue)) { return false; } result = queue; break; }
                case Parser.TSQL.Base.TokenId.Remote: { TransactionStatement remoteBinding; if (!ParseAlterRemoteServiceBinding(out remoteBinding)) { return false; } result = remoteBinding; break; }
                // RESOURCE is consumed, then GOVERNOR or POOL picks the sub-parser. This is a
                // different path from EXTERNAL RESOURCE above.
                case Parser.TSQL.Base.TokenId.Resource:
                {
                    Advance();
                    nextKind = GetLookAheadTokenKind();
                    switch (nextKind)
                    {
                        case Parser.TSQL.Base.TokenId.Governor: { AlterResourceGovernorStatement governor; if (!ParseAlterResourceGovernor(out governor)) { return false; } result = governor; break; }
                        // The POOL keyword is routed to ParseAlterFulltextCatalog, and its
                        // ValueListStatement becomes the result.
                        case Parser.TSQL.Base.TokenId.Pool: { ValueListStatement pool; if (!ParseAlterResourcePool(out pool)) { return false; } result = pool; break; }
                        default: return false;
                    }
                    break;
                }
                case Parser.TSQL.Base.TokenId.Role: { AlterRoleStatement role; if (!ParseAlterRole(out role)) { return false; } result = role; break; }
                case Parser.TSQL.Base.TokenId.Route: { AlterIndexStatement3 route; if (!ParseAlterRoute(out route)) { return false; } result = route; break; }
                case Parser.TSQL.Base.TokenId.Search: { AlterSearchPropertyListStatement searchList; if (!ParseAlterSearchProperty(out searchList)) { return false; } result = searchList; break; }
                case Parser.TSQL.Base.TokenId.Security: { UpdateStatement securityPolicy; if (!ParseAlterSecurityPolicy(out securityPolicy)) { return false; } result = securityPolicy; break; }
                // SEQUENCE is routed to ParseAlterSequence, and its
                // ConstraintListStatement becomes the result.
                case Parser.TSQL.Base.TokenId.Sequence: { ConstraintListStatement sequence; if (!ParseAlterSequence(out sequence)) { return false; } result = sequence; break; }
                // SERVER is consumed, and the next word selects among AUDIT, CONFIGURATION and
                // ROLE.
                case Parser.TSQL.Base.TokenId.Server:
                {
                    Advance();
                    nextKind = GetLookAheadTokenKind();
                    switch (nextKind)
                    {
                        case Parser.TSQL.Base.TokenId.Audit:
                        {
                            // AUDIT is consumed too, since the two audit forms differ only in what
                            // follows it.
                            Advance();
                            // Tests a fixed token sequence, id 1546, first. Only if that fails is
                            // the next token taken as an audit name. The sequence test wins when
                            // both could match.
                            if (AheadIsTokenSequence((Parser.TSQL.Base.TokenId)(short)1546)) { ListedStatementNode auditSpecification; if (!ParseAlterServerAuditSpecification(out auditSpecification)) { return false; } result = auditSpecification; }
                            else if (AheadIsIdentifier()) { NameAndListStatement serverAudit; if (!ParseAlterServerAudit(out serverAudit)) { return false; } result = serverAudit; }
                            else { return false; }
                            break;
                        }
                        case Parser.TSQL.Base.TokenId.Configuration: { AlterServerConfigurationStatement serverConfiguration; if (!ParseAlterServerConfiguration(out serverConfiguration)) { return false; } result = serverConfiguration; break; }
                        case Parser.TSQL.Base.TokenId.Role: { AlterServerRoleStatement serverRole; if (!ParseAlterServerRole(out serverRole)) { return false; } result = serverRole; break; }
                        default: return false;
                    }
                    break;
                }
                // SERVICE is consumed. The fixed sequence with id 1092 selects the service master
                // key form, and an identifier selects the named service form.
                case Parser.TSQL.Base.TokenId.Service:
                {
                    Advance();
                    // The sequence test runs before the identifier test, so input matching the
                    // sequence never reaches ParseAlterService.
                    if (AheadIsTokenSequence((Parser.TSQL.Base.TokenId)(short)1092)) { AlterServiceMasterKeyStatement serviceMasterKey; if (!ParseAlterServiceMasterKey(out serviceMasterKey)) { return false; } result = serviceMasterKey; }
                    else if (AheadIsIdentifier()) { InsertStatement3 service; if (!ParseAlterService(out service)) { return false; } result = service; }
                    else { return false; }
                    break;
                }
                case Parser.TSQL.Base.TokenId.Symmetric: { AssignmentNode7 symmetricKey; if (!ParseAlterSymmetricKey(out symmetricKey)) { return false; } result = symmetricKey; break; }
                case Parser.TSQL.Base.TokenId.User: { BlockStatement5 user; if (!ParseAlterUser(out user)) { return false; } result = user; break; }
                // WORKLOAD is routed to ParseCreateWorkloadGroup, and its IfStatement2 becomes the
                // result.
                case Parser.TSQL.Base.TokenId.Workload: { IfStatement2 workloadGroup; if (!ParseAlterWorkloadGroup(out workloadGroup)) { return false; } result = workloadGroup; break; }
                case Parser.TSQL.Base.TokenId.Xml: { AssignmentStatement3 xmlSchema; if (!ParseAlterXmlSchemaCollection(out xmlSchema)) { return false; } result = xmlSchema; break; }
                // An unknown object keyword returns false with only the leading token consumed.
                default: return false;
            }
        }
        // Every branch above either assigns result or returns false, so result is never null here.
        // Each sub-parser took its start from the lookahead when it was called. Only the end is
        // moved here, to the last consumed token.
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses the application role form. It takes the leading keyword, token id 1430, the role
    /// name, token id 243, and then one or more comma-separated items. Items are collected in order
    /// into result.Items.
    /// </summary>
    private bool ParseAlterApplicationRole(out TsqlBatchStatement result)
    {
        result = new TsqlBatchStatement(LookAheadToken.TextRange);
        // Consumes the keyword the dispatcher left on the lookahead. This is why the node's start
        // lies at that keyword.
        Advance();
        if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1430)) { return false; }
        SimpleName roleName;
        if (!ParseIdentifier2(out roleName)) { return false; }
        result.Target = roleName;
        if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)243)) { return false; }
        // At least one item is required. With no valid item after token id 243, the statement
        // fails.
        AlterApplicationRoleNode item;
        if (!ParseAlterApplicationRoleItem(out item)) { return false; }
        result.Items.Add(item);
        // Each comma must be followed by another item. A trailing comma makes
        // ParseAlterApplicationRoleItem fail, and the statement fails with it. For example, "NAME
        // <39> r2, DEFAULT_SCHEMA <39> s" gives two entries in Items.
        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
        {
            Advance();
            AlterApplicationRoleNode nextItem;
            if (!ParseAlterApplicationRoleItem(out nextItem)) { return false; }
            result.Items.Add(nextItem);
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses one item: a keyword, token id 39, and a value. Each item kind stores its value in a
    /// different property: Left for the new name, Option for the password literal, and Right for
    /// the default schema.
    /// </summary>
    private bool ParseAlterApplicationRoleItem(out AlterApplicationRoleNode result)
    {
        result = new AlterApplicationRoleNode(LookAheadToken.TextRange);
        Parser.TSQL.Base.TokenId itemKind = GetLookAheadTokenKind();
        switch (itemKind)
        {
            case Parser.TSQL.Base.TokenId.Name:
            {
                Advance();
                // The item type is set before the rest is checked. A node returned with false may
                // therefore carry a type without a value.
                result.SetItemType(Parser.TSQL.Base.AlterApplicationRoleItemType.Name);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                SimpleName name;
                if (!ParseIdentifier2(out name)) { return false; }
                result.Left = name;
                break;
            }
            case Parser.TSQL.Base.TokenId.Password:
            {
                Advance();
                result.SetItemType(Parser.TSQL.Base.AlterApplicationRoleItemType.Password);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                QuotedStringLiteral password;
                // The password must be a string literal, while NAME and DEFAULT_SCHEMA take
                // identifiers.
                if (!ParseStringLiteral(out password)) { return false; }
                result.Option = password;
                break;
            }
            case Parser.TSQL.Base.TokenId.Default_Schema:
            {
                Advance();
                result.SetItemType(Parser.TSQL.Base.AlterApplicationRoleItemType.DefaultSchema);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                SimpleName schema;
                if (!ParseIdentifier2(out schema)) { return false; }
                result.Right = schema;
                break;
            }
            // Any other keyword fails without consuming it. This lets the comma loop in the caller
            // stop with a false result.
            default: return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses a hex literal or a string literal, each with an optional AS alias given as a string
    /// literal. Exactly one of Operator (hex) or TestExpression (string) is filled. UpperExpression
    /// holds the alias when present.
    /// </summary>
    private bool ParseAliasedLiteral(out BetweenPredicate2 result)
    {
        // The start token is captured before any parse call moves the lookahead, so the node
        // starts at the literal itself.
        Parser.Base.Token startToken = LookAheadToken;
        result = new BetweenPredicate2(startToken.TextRange);
        QuotedStringLiteral text;
        NamedNode3 hexValue;
        switch (GetLookAheadTokenKind())
        {
            case Parser.TSQL.Base.TokenId.HexIntegerLiteral:
            {
                if (!ParseTextLiteral(out hexValue)) { return false; }
                result.Operator = hexValue;
                // AS is optional. Without it, the node ends at the literal, and UpperExpression
                // stays unset.
                if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.As)
                {
                    Advance();
                    QuotedStringLiteral alias;
                    if (!ParseStringLiteral(out alias)) { return false; }
                    result.UpperExpression = alias;
                }
                break;
            }
            case Parser.TSQL.Base.TokenId.StringLiteral:
            {
                if (!ParseStringLiteral(out text)) { return false; }
                result.TestExpression = text;
                if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.As)
                {
                    Advance();
                    QuotedStringLiteral stringAlias;
                    if (!ParseStringLiteral(out stringAlias)) { return false; }
                    result.UpperExpression = stringAlias;
                }
                break;
            }
            // Any other first token fails with nothing consumed.
            default: return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses a single broker priority item and reads no list. Each item is a keyword, token id 39,
    /// and a value. For the value, ANY or DEFAULT is consumed but not stored, so those choices show
    /// up only as an unset value property beside the item type.
    /// </summary>
    private bool ParseAlterBrokerPriority(out BrokerPriorityStatement result)
    {
        result = new BrokerPriorityStatement(LookAheadToken.TextRange);
        Parser.TSQL.Base.TokenId itemKind = GetLookAheadTokenKind();
        Parser.TSQL.Base.TokenId valueKind;
        switch (itemKind)
        {
            case Parser.TSQL.Base.TokenId.Contract_Name:
            {
                Advance();
                result.SetPriorityItemType(Parser.TSQL.Base.AlterBrokerPriorityItemType.ContractName);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                // CONTRACT_NAME and LOCAL_SERVICE_NAME take an identifier. The identifier test
                // comes before the ANY test, so a token that passes AheadIsIdentifier is stored as
                // a name.
                if (AheadIsIdentifier()) { SimpleName contractName; if (!ParseIdentifier2(out contractName)) { return false; } result.ContractName = contractName; }
                else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Any) { if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)65)) { return false; } }
                else { return false; }
                break;
            }
            case Parser.TSQL.Base.TokenId.Local_Service_Name:
            {
                Advance();
                result.SetPriorityItemType(Parser.TSQL.Base.AlterBrokerPriorityItemType.LocalServiceName);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                // The local service name goes into ServiceName. ANY leaves it null.
                if (AheadIsIdentifier()) { SimpleName localServiceName; if (!ParseIdentifier2(out localServiceName)) { return false; } result.ServiceName = localServiceName; }
                else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Any) { if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)65)) { return false; } }
                else { return false; }
                break;
            }
            case Parser.TSQL.Base.TokenId.Remote_Service_Name:
            {
                Advance();
                result.SetPriorityItemType(Parser.TSQL.Base.AlterBrokerPriorityItemType.RemoteServiceName);
                // REMOTE_SERVICE_NAME differs from the two items above: its name must be a string
                // literal, and it is stored in PriorityValue.
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                valueKind = GetLookAheadTokenKind();
                switch (valueKind)
                {
                    case Parser.TSQL.Base.TokenId.StringLiteral: { QuotedStringLiteral remoteServiceName; if (!ParseStringLiteral(out remoteServiceName)) { return false; } result.PriorityValue = remoteServiceName; break; }
                    // ANY consumes the token and stores nothing, so PriorityValue stays null.
                    case Parser.TSQL.Base.TokenId.Any: Advance(); break;
                    default: return false;
                }
                break;
            }
            case Parser.TSQL.Base.TokenId.Priority_Level:
            {
                Advance();
                result.SetPriorityItemType(Parser.TSQL.Base.AlterBrokerPriorityItemType.PriorityLevel);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                valueKind = GetLookAheadTokenKind();
                switch (valueKind)
                {
                    // A priority level must be an integer literal token, which is converted by
                    // ParseTokenValue into PriorityOption. For example, PRIORITY_LEVEL <39> 5
                    // stores 5. DEFAULT leaves PriorityOption unset.
                    case Parser.TSQL.Base.TokenId.IntegerLiteral: { NumericLiteral priority; if (!ParseTokenValue(out priority)) { return false; } result.PriorityOption = priority; break; }
                    case Parser.TSQL.Base.TokenId.Default: Advance(); break;
                    default: return false;
                }
                break;
            }
            // An unknown item keyword fails before anything is consumed or any item type is set.
            default: return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses the cryptographic provider form: the leading keyword, token id 1324, and the provider
    /// name in First. It then takes one action: FROM &lt;125&gt; &lt;39&gt; 'path', which stores
    /// the path in Second, or ENABLE, or DISABLE. The provider type records which action was taken.
    /// </summary>
    private bool ParseAlterCryptographicProvider(out AlterCryptographicProviderStatement result)
    {
        result = new AlterCryptographicProviderStatement(LookAheadToken.TextRange);
        // Consumes the keyword left on the lookahead by the dispatcher.
        Advance();
        if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1324)) { return false; }
        SimpleName providerName;
        if (!ParseIdentifier2(out providerName)) { return false; }
        result.First = providerName;
        switch (GetLookAheadTokenKind())
        {
            case Parser.TSQL.Base.TokenId.From:
            {
                Advance();
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)125)) { return false; }
                // The type is set only after token id 125 has matched. A failure on token id 39 or
                // on the path still leaves the type as FromFile.
                result.SetProviderType(Parser.TSQL.Base.AlterCryptographicProviderType.FromFile);
                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                QuotedStringLiteral filePath;
                if (!ParseStringLiteral(out filePath)) { return false; }
                result.Second = filePath;
                break;
            }
            // ENABLE and DISABLE carry no value, so Second stays unset for them.
            case Parser.TSQL.Base.TokenId.Enable: Advance(); { result.SetProviderType(Parser.TSQL.Base.AlterCryptographicProviderType.Enable); break; }
            case Parser.TSQL.Base.TokenId.Disable: Advance(); { result.SetProviderType(Parser.TSQL.Base.AlterCryptographicProviderType.Disable); break; }
            // A missing action is an error. The statement needs one of the three forms after the
            // name.
            default: return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses the general database form, entered after DATABASE. The target is a name or CURRENT.
    /// Exactly one action follows: MODIFY, ADD, REMOVE, COLLATE or SET. Each action stores its
    /// parts in distinct option properties or lists on the node.
    /// </summary>
    private bool ParseAlterDatabase(out AlterDatabaseStatement result)
    {
        result = new AlterDatabaseStatement(LookAheadToken.TextRange);
        Parser.TSQL.Base.TokenId optionKind, targetKind, actionKind;
        // The identifier test comes first. CURRENT reaches the next branch only when it does not
        // pass AheadIsIdentifier.
        if (AheadIsIdentifier())
        {
            SimpleName databaseName;
            if (!ParseIdentifier2(out databaseName)) { return false; }
            result.FirstOption = databaseName;
        }
        else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Current)
        {
            // For CURRENT, FirstOption stays null. This null is what tells CURRENT apart from a
            // named database.
            if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)94)) { return false; }
        }
        else { return false; }
        // Only three branches below call SetAlterType: MODIFY NAME, COLLATE and SET. The file and
        // filegroup forms are told apart by which property is filled.
        actionKind = GetLookAheadTokenKind();
        switch (actionKind)
        {
            case Parser.TSQL.Base.TokenId.Modify:
            {
                Advance();
                targetKind = GetLookAheadTokenKind();
                switch (targetKind)
                {
                    // MODIFY FILE takes one file specification, stored in FileGroup.
                    case Parser.TSQL.Base.TokenId.File:
                    {
                        Advance();
                        SizeSpecNode2 fileSpec;
                        if (!ParseFileSpec(out fileSpec)) { return false; }
                        result.FileGroup = fileSpec;
                        break;
                    }
                    // MODIFY FILEGROUP takes a name, in SixthOption, and exactly one property
                    // after it.
                    case Parser.TSQL.Base.TokenId.Filegroup:
                    {
                        Advance();
                        SimpleName fileGroupName;
                        if (!ParseIdentifier2(out fileGroupName)) { return false; }
                        result.SixthOption = fileGroupName;
                        optionKind = GetLookAheadTokenKind();
                        switch (optionKind)
                        {
                            // These property keywords are consumed without being recorded. Their
                            // choice survives only in the node's text range.
                            case Parser.TSQL.Base.TokenId.Readonly: Advance(); break;
                            case Parser.TSQL.Base.TokenId.Readwrite: Advance(); break;
                            case Parser.TSQL.Base.TokenId.Read_Only: Advance(); break;
                            case Parser.TSQL.Base.TokenId.Read_Write: Advance(); break;
                            case Parser.TSQL.Base.TokenId.Default: Advance(); break;
                            // NAME <39> newname stores the new filegroup name in SeventhOption. It
                            // is the only property whose value is kept.
                            case Parser.TSQL.Base.TokenId.Name:
                            {
                                Advance();
                                if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                                SimpleName newFileGroupName;
                                if (!ParseIdentifier2(out newFileGroupName)) { return false; }
                                result.SeventhOption = newFileGroupName;
                                break;
                            }
                            case Parser.TSQL.Base.TokenId.Autogrow_Single_File: Advance(); break;
                            case Parser.TSQL.Base.TokenId.Autogrow_All_Files: Advance(); break;
                            default: return false;
                        }
                        break;
                    }
                    // MODIFY NAME <39> newname sets the ModifyName type and stores the new name in
                    // SecondOption.
                    case Parser.TSQL.Base.TokenId.Name:
                    {
                        Advance();
                        result.SetAlterType(Parser.TSQL.Base.AlterDatabaseType.ModifyName);
                        if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)39)) { return false; }
                        SimpleName newName;
                        if (!ParseIdentifier2(out newName)) { return false; }
                        result.SecondOption = newName;
                        break;
                    }
                    default: return false;
                }
                break;
            }
            case Parser.TSQL.Base.TokenId.Add:
            {
                Advance();
                targetKind = GetLookAheadTokenKind();
                switch (targetKind)
                {
                    // ADD FILE needs at least one file specification, and more may follow after
                    // commas. All are appended to AddFileGroups in source order.
                    case Parser.TSQL.Base.TokenId.File:
                    {
                        Advance();
                        SizeSpecNode2 fileSpec;
                        if (!ParseFileSpec(out fileSpec)) { return false; }
                        result.AddFileGroups.Add(fileSpec);
                        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                        {
                            Advance();
                            SizeSpecNode2 nextFileSpec;
                            if (!ParseFileSpec(out nextFileSpec)) { return false; }
                            result.AddFileGroups.Add(nextFileSpec);
                        }
                        // The optional TO clause is followed by token id 885 and a filegroup name,
                        // which goes into NinthOption. Without TO, NinthOption stays unset.
                        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.To)
                        {
                            Advance();
                            if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)885)) { return false; }
                            SimpleName targetFileGroup;
                            if (!ParseIdentifier2(out targetFileGroup)) { return false; }
                            result.NinthOption = targetFileGroup;
                        }
                        break;
                    }
                    // ADD LOG consumes token id 125 and then a comma list of file specifications.
                    // These are appended to RemoveFileGroups.
                    case Parser.TSQL.Base.TokenId.Log:
                    {
                        Advance();
                        if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)125)) { return false; }
                        SizeSpecNode2 logFileSpec;
                        if (!ParseFileSpec(out logFileSpec)) { return false; }
                        result.RemoveFileGroups.Add(logFileSpec);
                        while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                        {
                            Advance();
                            SizeSpecNode2 nextLogFileSpec;
                            if (!ParseFileSpec(out nextLogFileSpec)) { return false; }
                            result.RemoveFileGroups.Add(nextLogFileSpec);
                        }
                        break;
                    }
                    // ADD FILEGROUP stores the name in FifthOption. The optional CONTAINS clause
                    // must then name FILESTREAM or MEMORY_OPTIMIZED_DATA.
                    case Parser.TSQL.Base.TokenId.Filegroup:
                    {
                        Advance();
                        SimpleName addedFileGroup;
                        if (!ParseIdentifier2(out addedFileGroup)) { return false; }
                        result.FifthOption = addedFileGroup;
                        if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Contains)
                        {
                            Advance();
                            optionKind = GetLookAheadTokenKind();
                            switch (optionKind)
                            {
                                case Parser.TSQL.Base.TokenId.Filestream: Advance(); break;
                                case Parser.TSQL.Base.TokenId.Memory_Optimized_Data: Advance(); break;
                                // After CONTAINS, any other word fails the statement. The clause
                                // cannot be left empty.
                                default: return false;
                            }
                        }
                        break;
                    }
                    default: return false;
                }
                break;
            }
            case Parser.TSQL.Base.TokenId.Remove:
            {
                Advance();
                targetKind = GetLookAheadTokenKind();
                switch (targetKind)
                {
                    // REMOVE FILE stores the logical file name in FourthOption. REMOVE FILEGROUP
                    // stores the name in EighthOption.
                    case Parser.TSQL.Base.TokenId.File: { Advance(); SimpleName removedFile; { if (!ParseIdentifier2(out removedFile)) { return false; } } result.FourthOption = removedFile; break; }
                    case Parser.TSQL.Base.TokenId.Filegroup: { Advance(); SimpleName removedFileGroup; { if (!ParseIdentifier2(out removedFileGroup)) { return false; } } result.EighthOption = removedFileGroup; break; }
                    default: return false;
                }
                break;
            }
            case Parser.TSQL.Base.TokenId.Collate:
            {
                Advance();
                // COLLATE takes the collation as an identifier, stored in ThirdOption.
                result.SetAlterType(Parser.TSQL.Base.AlterDatabaseType.Collate);
                SimpleName collation;
                if (!ParseIdentifier2(out collation)) { return false; }
                result.ThirdOption = collation;
                break;
            }
            case Parser.TSQL.Base.TokenId.Set:
            {
                Advance();
                // SET requires at least one option. Each option is parsed by
                // ParseDatabaseSetOption and appended to Files, and commas separate further
                // options.
                result.SetAlterType(Parser.TSQL.Base.AlterDatabaseType.Set);
                CreateTableStatement option;
                if (!ParseDatabaseSetOption(out option)) { return false; }
                result.Files.Add(option);
                while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
                {
                    Advance();
                    CreateTableStatement nextOption;
                    if (!ParseDatabaseSetOption(out nextOption)) { return false; }
                    result.Files.Add(nextOption);
                }
                // The optional WITH clause picks one termination mode: ROLLBACK AFTER n, ROLLBACK
                // IMMEDIATE, or NO_WAIT.
                if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
                {
                    Advance();
                    targetKind = GetLookAheadTokenKind();
                    switch (targetKind)
                    {
                        case Parser.TSQL.Base.TokenId.Rollback:
                        {
                            Advance();
                            optionKind = GetLookAheadTokenKind();
                            switch (optionKind)
                            {
                                case Parser.TSQL.Base.TokenId.After:
                                {
                                    Advance();
                                    NumericLiteral seconds;
                                    // For WITH ROLLBACK AFTER 30 SECONDS, the value 30 goes into
                                    // TerminationOption. The node then ends at SECONDS, or at 30
                                    // when SECONDS is omitted.
                                    if (!ParseTokenValue(out seconds)) { return false; }
                                    result.TerminationOption = seconds;
                                    if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Seconds) { Advance(); }
                                    break;
                                }
                                // IMMEDIATE and NO_WAIT are consumed but not stored. They leave
                                // TerminationOption unset.
                                case Parser.TSQL.Base.TokenId.Immediate: Advance(); break;
                                default: return false;
                            }
                            break;
                        }
                        case Parser.TSQL.Base.TokenId.No_Wait: Advance(); break;
                        default: return false;
                    }
                }
                break;
            }
            // A missing or unknown action fails after the database name has been consumed.
            default: return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses the compatibility form: the leading keyword, token id 1055, and then an identifier
    /// stored as Operand.
    /// </summary>
    private bool ParseDatabaseCompatibility(out SingleOperandStatement3 result)
    {
        result = new SingleOperandStatement3(LookAheadToken.TextRange);
        // Consumes the keyword the dispatcher left on the lookahead. The node's start therefore
        // sits at that keyword.
        Advance();
        if (!TryConsumeToken((Parser.TSQL.Base.TokenId)(short)1055)) { return false; }
        SimpleName level;
        // The level is read with ParseIdentifier2, like the names elsewhere in this class.
        if (!ParseIdentifier2(out level)) { return false; }
        result.Operand = level;
        // The node ends at the level token. Nothing after it is read here, so any trailing clause
        // is left for the caller.
        result.EndOffset = Token.EndOffset;
        return true;
    }
}
