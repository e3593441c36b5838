/*
 * Parses SQL Server DROP statements into syntax tree nodes by recursive descent over one shared
 * token stream. ParseDropStatement consumes the leading keyword and switches on the object kind.
 * For two-word kinds such as EXTERNAL TABLE or PARTITION SCHEME it first consumes the first word,
 * then hands off to one Parse method per kind. Each of those methods builds its node from the
 * current lookahead's text range and consumes its keywords. It then fills in names, IF EXISTS
 * flags and option lists, and sets EndOffset from the last consumed token. All methods move the
 * same position through Advance, TryConsumeToken and GetLookAheadTokenKind, and stop at the first
 * unexpected token by returning false; nothing in them rewinds the position.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using System;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Returns true with a finished node in value, or false as soon as a token does not fit. On
    /// false, value is still null, because every case assigns it only after its sub-parser has
    /// succeeded. Tokens consumed before the mismatch stay consumed.
    /// </summary>
    private bool ParseDropStatement( out Statement value )
    {
        // Null is kept on every failure path; only a successful case replaces it.
        value = null;
        // Consumes the statement's leading keyword, so the lookahead is now the object kind.
        Advance();

        // For one-word kinds the lookahead is left on the kind keyword. The sub-parser takes its
        // start range from that keyword and consumes it, so DROP AGGREGATE dbo.a yields a node
        // spanning AGGREGATE through a, not DROP.
        TokenId tokenId = GetLookAheadTokenKind();
        switch( tokenId )
        {
            case TokenId.Aggregate:
                if( ParseDropAggregate( out var dropAggregateStatement ) ) value = dropAggregateStatement;
                else return false;
                break;

            case TokenId.Application:
                if( ParseDropApplicationRole( out var dropApplicationStatement ) ) value = dropApplicationStatement;
                else return false;
                break;

            case TokenId.Assembly:
                if( ParseDropAssembly( out var dropAssemblyStatement ) ) value = dropAssemblyStatement;
                else return false;
                break;

            case TokenId.Asymmetric:
                if( ParseDropAsymmetricKey( out var dropAsymmetricKeyStatement ) ) value = dropAsymmetricKeyStatement;
                else return false;
                break;

            case TokenId.Availability:
                if( ParseDropAvailabilityGroup( out var dropAvailabilitySpecStatement ) ) value = dropAvailabilitySpecStatement;
                else return false;
                break;

            case TokenId.Broker:
                if( ParseDropBrokerPriority( out var dropBrokerPriorityStatement ) ) value = dropBrokerPriorityStatement;
                else return false;
                break;
            case TokenId.Certificate:
                if( ParseDropCertificate( out var dropCertificateStatement ) ) value = dropCertificateStatement;
                else return false;
                break;

            // Two-word kinds consume their first word here and switch on the second. The
            // sub-parser then starts its node at the second word, so DROP COLUMN MASTER KEY k
            // gives a node starting at MASTER. An unknown second word returns false with COLUMN
            // already consumed.
            case TokenId.Column:
                Advance();

                TokenId subTokenId = GetLookAheadTokenKind();
                switch( subTokenId )
                {
                    case TokenId.Encryption:
                        if( ParseDropColumnEncryptionKey( out var dropCEKStatement ) ) value = dropCEKStatement;
                        else return false;
                        break;

                    case TokenId.Master:
                        if( ParseDropColumnMasterKey( out var dropCMKStatement ) ) value = dropCMKStatement;
                        else return false;
                        break;

                    default:
                        return false;
                }
                break;

            case TokenId.Contract:
                if( ParseDropContract( out var dropContractStatement ) ) value = dropContractStatement;
                else return false;
                break;

            case TokenId.Credential:
                if( ParseDropCredential( out var dropCredentialStatement ) ) value = dropCredentialStatement;
                else return false;
                break;

            case TokenId.Cryptographic:
                if( ParseDropCryptographicProvider( out var dropCryptographicProviderStatement ) ) value = dropCryptographicProviderStatement;
                else return false;
                break;

            // DATABASE has three sub-kinds, chosen by the next keyword; any other token is tried
            // as the plain database form.
            case TokenId.Database:
                Advance();

                subTokenId = GetLookAheadTokenKind();
                switch( subTokenId )
                {
                    case TokenId.Audit:
                        if( ParseDropDatabaseAudit( out var dropDatabaseAuditSpecStatemnet ) ) value = dropDatabaseAuditSpecStatemnet;
                        else return false;
                        break;

                    case TokenId.Encryption:
                        if( ParseDropDatabaseEncryptionKey( out var dropDatabaseEncryptionKeyStatement ) ) value = dropDatabaseEncryptionKeyStatement;
                        else return false;
                        break;

                    case TokenId.Scoped:
                        if( ParseDropDatabaseScopedCredential( out var dropDatabaseScopedCredentialStatement ) ) value = dropDatabaseScopedCredentialStatement;
                        else return false;
                        break;

                    default:
                        // The plain form is accepted only when the next token is IF or an
                        // identifier. ParseDropDatabase does not advance first, since DATABASE is
                        // already consumed, so its node starts at IF or at the first name.
                        if( subTokenId == TokenId.If || AheadIsIdentifier() )
                        {
                            if( ParseDropDatabase( out var dropDatabseStatement ) ) value = dropDatabseStatement;
                            else return false;
                        }
                        else
                            return false;
                        break;
                }

                break;

            case TokenId.Default:
                if( ParseDropDefault( out var dropDefaultStatement ) ) value = dropDefaultStatement;
                else return false;
                break;

            case TokenId.Endpoint:
                if( ParseDropEndpoint( out var dropEndpointStatement ) ) value = dropEndpointStatement;
                else return false;
                break;

            // EXTERNAL allows six second words. Each sub-parser consumes that word and may require
            // a further keyword, such as SOURCE after DATA or FORMAT after FILE.
            case TokenId.External:
                Advance();

                subTokenId = GetLookAheadTokenKind();
                switch( subTokenId )
                {
                    case TokenId.Data:
                        if( ParseDropExternalDataSource( out var dropExternalDataSourceStatement ) ) value = dropExternalDataSourceStatement;
                        else return false;
                        break;
                    case TokenId.File:
                        if( ParseDropExternalFileFormat( out var dropExternalFileFormatStatement ) ) value = dropExternalFileFormatStatement;
                        else return false;
                        break;

                    case TokenId.Language:
                        if( ParseDropExternalLanguage( out var dropExternalLanguageStatement ) ) value = dropExternalLanguageStatement;
                        else return false;
                        break;

                    case TokenId.Library:
                        if( ParseDropExternalLibrary( out var dropExternalLibraryStatement ) ) value = dropExternalLibraryStatement;
                        else return false;
                        break;

                    case TokenId.Resource:
                        if( ParseDropExternalResourcePool( out var dropExternalResourcePoolStatement ) ) value = dropExternalResourcePoolStatement;
                        else return false;
                        break;

                    case TokenId.Table:
                        if( ParseDropExternalTable( out var dropExternalTableStatement ) ) value = dropExternalTableStatement;
                        else return false;
                        break;

                    default:
                        return false;
                }
                break;
            // NOTIFICATION and SESSION are the only words allowed after EVENT; any other word
            // returns false.
            case TokenId.Event:
                Advance();

                subTokenId = GetLookAheadTokenKind();
                switch( subTokenId )
                {
                    case TokenId.Notification:
                        if( ParseDropEventNotification( out var dropEventNotificationStatement ) ) value = dropEventNotificationStatement;
                        else return false;
                        break;

                    case TokenId.Session:
                        if( ParseDropEventSession( out var dropEventSessionStatement ) ) value = dropEventSessionStatement;
                        else return false;
                        break;

                    default:
                        return false;
                }
                break;

            // After FULLTEXT only CATALOG, INDEX and STOPLIST are accepted.
            case TokenId.Fulltext:
                Advance();

                subTokenId = GetLookAheadTokenKind();
                switch( subTokenId )
                {
                    case TokenId.Catalog:
                        if( ParseDropFullTextCatalog( out var dropFulltextCatalogStatement ) ) value = dropFulltextCatalogStatement;
                        else return false;
                        break;

                    case TokenId.Index:
                        if( ParseDropFullTextIndex( out var dropFulltextIndexStatement ) ) value = dropFulltextIndexStatement;
                        else return false;
                        break;

                    case TokenId.Stoplist:
                        if( ParseDropFullTextStopList( out var dropFulltextStoplist ) ) value = dropFulltextStoplist;
                        else return false;
                        break;

                    default:
                        return false;
                }
                break;

            case TokenId.Function:
                if( ParseDropFunction( out var dropFunctionStatement ) ) value = dropFunctionStatement;
                else return false;
                break;
            case TokenId.Index:
                if( ParseDropIndex( out var dropIndexStatement ) ) value = dropIndexStatement;
                else return false;
                break;

            case TokenId.Login:
                if( ParseDropLogin( out var dropLoginStatement ) ) value = dropLoginStatement;
                else return false;
                break;

            // MASTER here leads to the MASTER KEY form. The same token after COLUMN was handled
            // above, so the two are told apart only by whether COLUMN came first.
            case TokenId.Master:
                if( ParseDropMasterKey( out var dropMasterKey ) ) value = dropMasterKey;
                else return false;
                break;
            case TokenId.Message:
                if( ParseDropMessageType( out var dropMessageTypeStatement ) ) value = dropMessageTypeStatement;
                else return false;
                break;

            // PARTITION must be followed by FUNCTION or SCHEME; the sub-parser then consumes that
            // word and reads a single name.
            case TokenId.Partition:
                Advance();

                subTokenId = GetLookAheadTokenKind();
                switch( subTokenId )
                {
                    case TokenId.Function:
                        if( ParseDropPartitionFunction( out var dropPartitionFunctionStatement ) ) value = dropPartitionFunctionStatement;
                        else return false;
                        break;
                    case TokenId.Scheme:
                        if( ParseDropPartitionScheme( out var dropPartitionSchemeStatement ) ) value = dropPartitionSchemeStatement;
                        else return false;
                        break;
                    default:
                        return false;
                }
                break;

            case TokenId.Procedure:
                if( ParseDropProcedure( out var dropProcedureStatement ) ) value = dropProcedureStatement;
                else return false;
                break;

            case TokenId.Queue:
                if( ParseDropQueue( out var dropQueueStatement ) ) value = dropQueueStatement;
                else return false;
                break;
            case TokenId.Remote:
                if( ParseDropRemoteServiceBinding( out var dropRemoteServiceBindingStatement ) ) value = dropRemoteServiceBindingStatement;
                else return false;
                break;

            // The following kinds are handed to shared helpers. As everywhere here, a false from a
            // helper ends the statement with value still null.
            case TokenId.Resource:
                if( ParseDropResourcePool( out var dropResourcePoolStatement ) ) value = dropResourcePoolStatement;
                else return false;
                break;
            case TokenId.Role:
                if( ParseDropRole( out var dropRoleStatement ) ) value = dropRoleStatement;
                else return false;
                break;
            case TokenId.Route:
                if( ParseDropRoute( out var dropRouteStatement ) ) value = dropRouteStatement;
                else return false;
                break;
            case TokenId.Rule:
                if( ParseDropRule( out var dropRuleStatement ) ) value = dropRuleStatement;
                else return false;
                break;
            case TokenId.Schema:
                if( ParseDropSchema( out var dropSchemaStatement ) ) value = dropSchemaStatement;
                else return false;
                break;


            case TokenId.Search:
                if( ParseDropSearchPropertyList( out var dropSearchPropertyListStatement ) ) value = dropSearchPropertyListStatement;
                else return false;
                break;

            case TokenId.Security:
                if( ParseDropSecurityPolicy( out var dropSecurityPolicy ) ) value = dropSecurityPolicy;
                else return false;
                break;

            case TokenId.Sensitivity:
                if( ParseDropSensitivityClassification( out var dropSensitivityClassificationStatement ) ) value = dropSensitivityClassificationStatement;
                else return false;
                break;

            case TokenId.Sequence:
                if( ParseDropSequence( out var dropSequenceStatement ) ) value = dropSequenceStatement;
                else return false;
                break;

            // SERVER is consumed here; only AUDIT and ROLE may follow it.
            case TokenId.Server:
                Advance();

                subTokenId = GetLookAheadTokenKind();
                switch( subTokenId )
                {
                    case TokenId.Audit:
                        // AUDIT is consumed before the choice is made. SPECIFICATION leads to one
                        // helper and an identifier to the other, so both helpers start at the
                        // token after AUDIT.
                        Advance();
                        if( GetLookAheadTokenKind() == TokenId.Specification )
                        {
                            if( ParseDropServerAuditSpecification( out var dropServerAuditSpecStatement ) ) value = dropServerAuditSpecStatement;
                            else return false;
                        }
                        else if( AheadIsIdentifier() )
                        {
                            if( ParseDropServerAudit( out var dropServerAuditStatement ) ) value = dropServerAuditStatement;
                            else return false;
                        }
                        else return false;
                        break;

                    case TokenId.Role:
                        if( ParseDropServerRole( out var dropServerRoleStatement ) ) value = dropServerRoleStatement;
                        else return false;
                        break;


                    default:
                        return false;
                }
                break;

            case TokenId.Service:
                if( ParseDropService( out var dropServiceStatement ) ) value = dropServiceStatement;
                else return false;
                break;

            // Handles kinds not matched above. COUNTER or SIGNATURE lead to ParseDropSignature,
            // and the rest go to the inner switch. The lookahead is read again, but no token has
            // been consumed since the outer switch, so it is the same kind.
            default:
                tokenId = GetLookAheadTokenKind();
                if( tokenId == TokenId.Counter || tokenId == TokenId.Signature )
                {
                    if( ParseDropSignature( out var dropSignatureStatement ) ) value = dropSignatureStatement;
                    else return false;
                }
                else
                {
                    tokenId = GetLookAheadTokenKind();
                    switch( tokenId )
                    {
                        case TokenId.Statistics:
                            if( ParseDropStatistics( out ItemListStatement dropStatisticsStatement ) ) value = dropStatisticsStatement;
                            else
                                return false;
                            break;

                        case TokenId.Symmetric:
                            if( ParseDropSymmetricKey( out var dropSymmetricKeyStatement ) ) value = dropSymmetricKeyStatement;
                            else
                                return false;
                            break;

                        case TokenId.Synonym:
                            if( ParseDropSynonym( out var dropSynonymStatement ) ) value = dropSynonymStatement;
                            else
                                return false;
                            break;

                        case TokenId.Table:
                            if( ParseDropTable( out var dropTableStatement ) ) value = dropTableStatement;
                            else
                                return false;
                            break;

                        case TokenId.Trigger:
                            if( ParseDropTriggerStatement( out var dropTriggerStatement ) ) value = dropTriggerStatement;
                            else
                                return false;
                            break;

                        case TokenId.Type:
                            if( ParseDropType( out var dropTypeStatement ) ) value = dropTypeStatement;
                            else
                                return false;
                            break;

                        case TokenId.User:
                            if( ParseDropUser( out var dropUserStatement ) ) value = dropUserStatement;
                            else
                                return false;
                            break;

                        case TokenId.View:
                            if( ParseDropView( out var dropViewStatement ) ) value = dropViewStatement;
                            else
                                return false;
                            break;

                        // WORKLOAD is consumed here, and GROUP or CLASSIFIER picks the helper.
                        case TokenId.Workload:
                            Advance();
                            subTokenId = GetLookAheadTokenKind();
                            switch( subTokenId )
                            {
                                case TokenId.Group:
                                    if( ParseDropWorkloadGroup( out var dropWorkloadGroupStatement ) ) value = dropWorkloadGroupStatement;
                                    else
                                        return false;
                                    break;

                                case TokenId.Classifier:
                                    if( ParseDropWorkloadClassifier( out var dropWorkloadClassifierStatement ) ) value = dropWorkloadClassifierStatement;
                                    else
                                        return false;
                                    break;
                                default:
                                    return false;
                            }
                            break;

                        case TokenId.Xml:
                            if( ParseDropXmlSchemaCollection( out var dropXmlSchemaCollectionStatement ) ) value = dropXmlSchemaCollectionStatement;
                            else
                                return false;
                            break;

                        // Any other kind ends with false, with only the leading keyword consumed.
                        default:
                            return false;
                    }
                }
                break;
        }

        // Every path that reaches this line has assigned value, since each case either assigns it
        // or returns false. EndOffset is taken from the last consumed token, so the node ends at
        // the final name or closing parenthesis its sub-parser read.
        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads AGGREGATE [IF EXISTS] name, with the range starting at AGGREGATE. IF must be followed
    /// by EXISTS or the whole parse fails. SetActive(true) is called only when IF EXISTS is
    /// present.
    /// </summary>
    private bool ParseDropAggregate( out ChildStatement2 value )
    {
        value = new ChildStatement2( LookAheadToken.TextRange );
        Advance();

        if( GetLookAheadTokenKind() == TokenId.If )
        {
            Advance();

            if( !TryConsumeToken( TokenId.Exists ) ) return false;

            value.SetActive( true );
        }

        // Only one name is read, so a comma after it is not consumed here and is left for the
        // caller.
        if( !ParseColumnReference( out FullyQualifiedNameNode schemaObjectName ) ) return false;

        value.Child = schemaObjectName;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads APPLICATION ROLE name. It consumes APPLICATION, requires ROLE and stores the single
    /// name in Expression; no IF EXISTS is accepted.
    /// </summary>
    private bool ParseDropApplicationRole( out WrappedStatement7 value )
    {
        value = new WrappedStatement7( LookAheadToken.TextRange );
        Advance();

        if( !TryConsumeToken( TokenId.Role ) ) return false;

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Expression = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads BROKER PRIORITY name. It consumes BROKER, requires PRIORITY and stores the name in
    /// Body.
    /// </summary>
    private bool ParseDropBrokerPriority( out WrappedStatement3 value )
    {
        value = new WrappedStatement3( LookAheadToken.TextRange );
        Advance();

        if( !TryConsumeToken( TokenId.Priority ) ) return false;

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Body = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads CERTIFICATE name into Value, with no IF EXISTS and no list.
    /// </summary>
    private bool ParseDropCertificate( out WrappedValueStatement value )
    {
        value = new WrappedValueStatement( LookAheadToken.TextRange );
        Advance();

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Value = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads one option inside a WITH list: MAXDOP = expression, ONLINE = on/off, or MOVE TO
    /// target. It does not advance before the switch, so the range starts at the option keyword
    /// itself. Any other keyword returns false without being consumed.
    /// </summary>
    private bool ParseDropClusteredConstraintOption( out DropClusteredConstraintNode value )
    {
        value = new DropClusteredConstraintNode( LookAheadToken.TextRange );

        switch( GetLookAheadTokenKind() )
        {
            case TokenId.Maxdop:
                Advance();

                // The option type is recorded before '=' is checked, so a node returned with false
                // may already carry its type.
                value.SetOption( DropClusteredConstraintOptionType.MaxDop );
                if( !TryConsumeToken( TokenId.Equality ) ) return false;

                // The MAXDOP value is parsed as a full expression and kept in Constraint, whereas
                // the index variant below reads a single token.
                if( !ParseOrExpression( out var value2 ) ) return false;

                value.Constraint = value2;
                break;

            case TokenId.Online:
                Advance();

                value.SetOption( DropClusteredConstraintOptionType.Online );
                if( !TryConsumeToken( TokenId.Equality ) ) return false;

                // The on/off value is kept in Index.
                if( !ParseOnOffOption( out var updatableOptionsStateOptionValue ) ) return false;

                value.Index = updatableOptionsStateOptionValue;
                break;

            case TokenId.Move:
                Advance();

                if( !TryConsumeToken( TokenId.To ) ) return false;

                value.SetOption( DropClusteredConstraintOptionType.MoveTo );
                // After MOVE TO, an identifier is tried before DEFAULT. A name may be followed by
                // one parenthesised name kept in Target: MOVE TO ps (col) sets Name to ps and
                // Target to col.
                if( AheadIsIdentifier() )
                {
                    if( !ParseObjectNameToken( out var value3 ) ) return false;

                    value.Name = value3;

                    if( GetLookAheadTokenKind() == TokenId.OpenParen )
                    {
                        Advance();

                        if( !ParseObjectNameToken( out var value4 ) ) return false;

                        value.Target = value4;

                        // A missing closing parenthesis fails the option even though Name and
                        // Target are already set.
                        if( !TryConsumeToken( TokenId.CloseParen ) ) return false;

                    }
                }
                else if( GetLookAheadTokenKind() == TokenId.Default )
                {
                    // DEFAULT is consumed but not stored, so Name and Target are not assigned for
                    // MOVE TO DEFAULT; only the option type marks this case.
                    if( !TryConsumeToken( TokenId.Default ) ) return false;
                }
                else
                    return false;
                break;

            default:
                return false;
        }

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Parses one entry of the WITH ( ... ) list for ParseDropIndexClause. It covers the same
    /// options as the constraint variant plus FILESTREAM ON. Like that variant, it starts at the
    /// option keyword without advancing, and an unknown keyword returns false unconsumed.
    /// </summary>
    private bool ParseDropClusteredIndexOption( out DropClusteredIndexNode value )
    {
        value = new DropClusteredIndexNode( LookAheadToken.TextRange );

        switch( GetLookAheadTokenKind() )
        {
            case TokenId.Maxdop:
                Advance();

                value.SetOptionType( DropClusteredIndexOptionType.MaxDop );

                if( !TryConsumeToken( TokenId.Equality ) ) return false;

                // MAXDOP takes a single token through ParseIdentifierToken into Limit, rather than
                // an expression.
                if( !ParseIdentifierToken( out NumericLiteral value2 ) ) return false;


                value.Limit = value2;
                break;

            case TokenId.Online:
                Advance();

                value.SetOptionType( DropClusteredIndexOptionType.Online );
                if( !TryConsumeToken( TokenId.Equality ) ) return false;

                if( !ParseOnOffOption( out var updatableOptionStateOptionValue ) ) return false;

                // The on/off value is kept in Filter.
                value.Filter = updatableOptionStateOptionValue;
                break;

            case TokenId.Move:
                Advance();

                if( !TryConsumeToken( TokenId.To ) ) return false;

                value.SetOptionType( DropClusteredIndexOptionType.MoveTo );
                // DEFAULT is tested before AheadIsIdentifier, so this keyword always takes this
                // branch. Once it is consumed, Alias is filled by SimpleName.ReadIdentifier
                // instead of a parsed name.
                if( GetLookAheadTokenKind() == TokenId.Default )
                {
                    Advance();

                    value.Alias = SimpleName.ReadIdentifier( this );
                }
                else if( AheadIsIdentifier() )
                {
                    if( !ParseObjectNameToken( out var value3 ) ) return false;

                    value.Alias = value3;
                    // An optional parenthesised list follows the name, and each entry is appended
                    // to Targets in order. MOVE TO ps (a, b) adds a, then b; a missing ')' fails
                    // the option.
                    if( GetLookAheadTokenKind() == TokenId.OpenParen )
                    {
                        Advance();
                        if( !ParseObjectNameToken( out var value4 ) ) return false;


                        value.Targets.Add( value4 );
                        while( GetLookAheadTokenKind() == TokenId.Comma )
                        {
                            Advance();

                            if( !ParseObjectNameToken( out var value5 ) ) return false;

                            value.Targets.Add( value5 );
                        }

                        if( !TryConsumeToken( TokenId.CloseParen ) ) return false;
                    }
                }
                else
                    return false;
                break;

            // FILESTREAM must be followed by ON. The target, DEFAULT or a name, goes to Remainder,
            // tested in the same order as for MOVE TO.
            case TokenId.Filestream:
                Advance();

                if( !TryConsumeToken( TokenId.On ) ) return false;

                value.SetOptionType( DropClusteredIndexOptionType.FileStreamOn );
                if( GetLookAheadTokenKind() == TokenId.Default )
                {
                    Advance();

                    value.Remainder = SimpleName.ReadIdentifier( this );
                }
                else if( AheadIsIdentifier() )
                {
                    if( !ParseObjectNameToken( out var value6 ) ) return false;

                    value.Remainder = value6;
                }
                else
                    return false;
                break;

            default:
                return false;
        }

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Starts at ENCRYPTION, since COLUMN was consumed by the dispatcher. It requires KEY and
    /// stores the name in Literal.
    /// </summary>
    private bool ParseDropColumnEncryptionKey( out ClauseStatement value )
    {
        value = new ClauseStatement( LookAheadToken.TextRange );
        Advance();

        if( !TryConsumeToken( TokenId.Key ) ) return false;

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Literal = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Starts at MASTER, after COLUMN. It requires KEY and stores the name in Content.
    /// </summary>
    private bool ParseDropColumnMasterKey( out ContentStatement value )
    {
        value = new ContentStatement( LookAheadToken.TextRange );
        Advance();

        if( !TryConsumeToken( TokenId.Key ) ) return false;

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Content = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads CONTRACT name into Body.
    /// </summary>
    private bool ParseDropContract( out WrappedStatement6 value )
    {
        value = new WrappedStatement6( LookAheadToken.TextRange );
        Advance();

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Body = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads CREDENTIAL name into Inner; the database-scoped form is handled by
    /// ParseDropDatabaseScopedCredential.
    /// </summary>
    private bool ParseDropCredential( out WrapperStatement2 value )
    {
        value = new WrapperStatement2( LookAheadToken.TextRange );
        Advance();

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Inner = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes CRYPTOGRAPHIC, requires PROVIDER and stores the name in Inner.
    /// </summary>
    private bool ParseDropCryptographicProvider( out WrapperStatement6 value )
    {
        value = new WrapperStatement6( LookAheadToken.TextRange );
        Advance();

        if( !TryConsumeToken( TokenId.Provider ) ) return false;

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Inner = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads [IF EXISTS] name [, name ...], with the range starting at IF or at the first name
    /// because DATABASE was already consumed. IF EXISTS calls SetExclusive(true). Every name, the
    /// first included, is appended to Options in source order, so DROP DATABASE a, b gives Options
    /// [a, b].
    /// </summary>
    private bool ParseDropDatabase( out OptionStatement2 value )
    {
        value = new OptionStatement2( LookAheadToken.TextRange );

        if( GetLookAheadTokenKind() == TokenId.If )
        {
            Advance();

            if( !TryConsumeToken( TokenId.Exists ) ) return false;

            value.SetExclusive( true );
        }

        if( !ParseObjectNameToken( out var firstDatabase ) ) return false;

        value.Options.Add( firstDatabase );
        // The loop stops at the first token that is not a comma. A trailing comma makes
        // ParseObjectNameToken fail, and the statement returns false.
        while( GetLookAheadTokenKind() == TokenId.Comma )
        {
            Advance();
            if( !ParseObjectNameToken( out var next ) ) return false;
            value.Options.Add( next );
        }

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Starts at AUDIT, after DATABASE. It requires SPECIFICATION and stores the name in Inner.
    /// </summary>
    private bool ParseDropDatabaseAudit( out WrappedStatement4 value )
    {
        value = new WrappedStatement4( LookAheadToken.TextRange );
        Advance();

        if( !TryConsumeToken( TokenId.Specification ) ) return false;

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Inner = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// ENCRYPTION KEY carries no name, so the node holds only its range from ENCRYPTION to KEY.
    /// </summary>
    private bool ParseDropDatabaseEncryptionKey( out ChildStatement value )
    {
        value = new ChildStatement( LookAheadToken.TextRange );
        Advance();

        if( !TryConsumeToken( TokenId.Key ) ) return false;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Starts at SCOPED and requires CREDENTIAL. The optional IF EXISTS therefore comes after
    /// CREDENTIAL. SetIsEnabled(true) records it, and the single name goes to Target.
    /// </summary>
    private bool ParseDropDatabaseScopedCredential( out OptionStatement3 value )
    {
        value = new OptionStatement3( LookAheadToken.TextRange );
        Advance();
        if( !TryConsumeToken( TokenId.Credential ) ) return false;

        if( GetLookAheadTokenKind() == TokenId.If )
        {
            Advance();

            if( !TryConsumeToken( TokenId.Exists ) ) return false;

            value.SetIsEnabled( true );
        }

        if( !ParseColumnReference( out FullyQualifiedNameNode name ) ) return false;

        value.Target = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads DEFAULT [IF EXISTS] name [, name ...]. IF EXISTS calls SetFlag(true), which applies
    /// once to the whole list, and every name is appended to Items.
    /// </summary>
    private bool ParseDropDefault( out ItemListStatement2 value )
    {
        value = new ItemListStatement2( LookAheadToken.TextRange );
        Advance();

        if( GetLookAheadTokenKind() == TokenId.If )
        {
            Advance();

            if( !TryConsumeToken( TokenId.Exists ) ) return false;

            value.SetFlag( true );
        }

        if( !ParseColumnReference( out FullyQualifiedNameNode objectName ) ) return false;

        value.Items.Add( objectName );
        while( GetLookAheadTokenKind() == TokenId.Comma )
        {
            Advance();

            if( !ParseColumnReference( out FullyQualifiedNameNode next ) ) return false;

            value.Items.Add( next );
        }

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads ENDPOINT name into Inner.
    /// </summary>
    private bool ParseDropEndpoint( out StatementHolderNode value )
    {
        value = new StatementHolderNode( LookAheadToken.TextRange );
        Advance();

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Inner = name;
        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads NOTIFICATION name [, name ...] ON scope, after EVENT was consumed; the names go to
    /// Events in order. The scope must be DATABASE, SERVER, or QUEUE followed by a name. For
    /// example, a, b ON QUEUE q gives Events [a, b], type Queue and Name q, while DATABASE and
    /// SERVER leave Name unassigned.
    /// </summary>
    private bool ParseDropEventNotification( out DropEventNotificationStatement value )
    {
        var token = LookAheadToken;
        value = new DropEventNotificationStatement( token.TextRange );
        Advance();

        if( !ParseColumnReference( out FullyQualifiedNameNode value2 ) ) return false;

        value.Events.Add( value2 );

        while( GetLookAheadTokenKind() == TokenId.Comma )
        {
            Advance();

            if( !ParseColumnReference( out FullyQualifiedNameNode next ) ) return false;

            value.Events.Add( next );
        }

        // ON is required; without it the statement fails after the names have been read.
        if( !TryConsumeToken( TokenId.On ) ) return false;


        TokenId tokenId = GetLookAheadTokenKind();
        switch( tokenId )
        {
            case TokenId.Database:
                Advance();

                value.SetNotificationType( DropEventNotificationType.Database );
                break;

            case TokenId.Queue:
                Advance();

                value.SetNotificationType( DropEventNotificationType.Queue );

                if( !ParseObjectNameToken( out var value3 ) ) return false;

                value.Name = value3;
                break;

            case TokenId.Server:
                Advance();

                value.SetNotificationType( DropEventNotificationType.Server );
                break;

            // Any other scope keyword returns false, leaving that token unconsumed.
            default:
                return false;
        }

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Starts at DATA, after EXTERNAL. It requires SOURCE and stores the name in Body.
    /// </summary>
    private bool ParseDropExternalDataSource( out ReturnStatementNode value )
    {
        value = new ReturnStatementNode( LookAheadToken.TextRange );
        Advance();

        if( !TryConsumeToken( TokenId.Source ) ) return false;

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Body = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Starts at FILE, after EXTERNAL. It requires FORMAT and stores the name in Child.
    /// </summary>
    private bool ParseDropExternalFileFormat( out SingleChildStatement3 value )
    {
        value = new SingleChildStatement3( LookAheadToken.TextRange );
        Advance();

        if( !TryConsumeToken( TokenId.Format ) ) return false;

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Child = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads LANGUAGE name into Expression, after EXTERNAL.
    /// </summary>
    private bool ParseDropExternalLanguage( out ExpressionStatement value )
    {
        value = new ExpressionStatement( LookAheadToken.TextRange );
        Advance();

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Expression = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads LIBRARY name [AUTHORIZATION owner]. The library name goes to First. The owner goes to
    /// Second only when AUTHORIZATION follows; otherwise Second is never assigned.
    /// </summary>
    private bool ParseDropExternalLibrary( out CompoundStatement7 value )
    {
        value = new CompoundStatement7( LookAheadToken.TextRange );
        Advance();
        if( !ParseObjectNameToken( out var value2 ) ) return false;

        value.First = value2;

        if( GetLookAheadTokenKind() == TokenId.Authorization )
        {
            Advance();
            if( !ParseObjectNameToken( out var value3 ) ) return false;

            value.Second = value3;
        }

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Starts at RESOURCE, after EXTERNAL. It requires POOL and stores the name in Body.
    /// </summary>
    private bool ParseDropExternalResourcePool( out WrapperStatement4 value )
    {
        value = new WrapperStatement4( LookAheadToken.TextRange );
        Advance();
        if( !TryConsumeToken( TokenId.Pool ) ) return false;

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Body = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads TABLE name after EXTERNAL, as a single name stored in Inner; no IF EXISTS or list is
    /// accepted.
    /// </summary>
    private bool ParseDropExternalTable( out SingleChildStatement value )
    {
        value = new SingleChildStatement( LookAheadToken.TextRange );
        Advance();

        if( !ParseColumnReference( out FullyQualifiedNameNode value2 ) ) return false;

        value.Inner = value2;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads CATALOG name into Inner, after FULLTEXT.
    /// </summary>
    private bool ParseDropFullTextCatalog( out ContractStatement value )
    {
        value = new ContractStatement( LookAheadToken.TextRange );
        Advance();

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Inner = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads INDEX ON table, after FULLTEXT. ON is required and the table name goes to Body; no
    /// index name is read.
    /// </summary>
    private bool ParseDropFullTextIndex( out TsqlWrapperStatement value )
    {
        value = new TsqlWrapperStatement( LookAheadToken.TextRange );
        Advance();
        if( !TryConsumeToken( TokenId.On ) ) return false;

        if( !ParseColumnReference( out FullyQualifiedNameNode onName ) ) return false;

        value.Body = onName;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads STOPLIST name into Child, after FULLTEXT.
    /// </summary>
    private bool ParseDropFullTextStopList( out WrapperStatement9 value )
    {
        value = new WrapperStatement9( LookAheadToken.TextRange );
        Advance();
        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Child = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads FUNCTION [IF EXISTS] name [, name ...]. IF EXISTS calls SetEnabled(true), and every
    /// name is appended to Statements in source order.
    /// </summary>
    private bool ParseDropFunction( out BlockStatement4 value )
    {
        value = new BlockStatement4( LookAheadToken.TextRange );
        Advance();

        if( GetLookAheadTokenKind() == TokenId.If )
        {
            Advance();

            if( !TryConsumeToken( TokenId.Exists ) ) return false;

            value.SetEnabled( true );
        }

        if( !ParseColumnReference( out FullyQualifiedNameNode firstSchemaObjectName ) ) return false;

        value.Statements.Add( firstSchemaObjectName );

        while( GetLookAheadTokenKind() == TokenId.Comma )
        {
            Advance();
            if( !ParseColumnReference( out FullyQualifiedNameNode nextSchemaObjectName ) ) return false;

            value.Statements.Add( nextSchemaObjectName );
        }

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads INDEX [IF EXISTS] clause [, clause ...]. SetFlagged(true) marks IF EXISTS, which
    /// appears once before the whole list. Each clause is a RangeNode from ParseDropIndexClause.
    /// </summary>
    private bool ParseDropIndex( out DropIndexStatement value )
    {
        value = new DropIndexStatement( LookAheadToken.TextRange );
        Advance();

        if( GetLookAheadTokenKind() == TokenId.If )
        {
            Advance();

            if( !TryConsumeToken( TokenId.Exists ) ) return false;

            value.SetFlagged( true );
        }

        if( !ParseDropIndexClause( out var dropIndexClauseBase ) ) return false;

        value.Items.Add( dropIndexClauseBase );
        // Commas inside a clause's WITH ( ... ) are consumed by that clause, so only commas at
        // this level separate clauses.
        while( GetLookAheadTokenKind() == TokenId.Comma )
        {
            Advance();

            if( !ParseDropIndexClause( out var next ) ) return false;

            value.Items.Add( next );
        }

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads name [ON object [WITH ( option, ... )]], without advancing first, so the range starts
    /// at the index name. Start holds the index name, End the object after ON, and Items the
    /// options. For example, ix ON t WITH (ONLINE = ON, MAXDOP = 4) gives Start ix, End t and two
    /// option nodes.
    /// </summary>
    private bool ParseDropIndexClause( out RangeNode value )
    {
        value = new RangeNode( LookAheadToken.TextRange );
        if( !ParseColumnReference( out FullyQualifiedNameNode indexName ) ) return false;

        value.Start = indexName;

        if( GetLookAheadTokenKind() == TokenId.On )
        {
            Advance();
            if( !ParseColumnReference( out FullyQualifiedNameNode objectName ) ) return false;

            value.End = objectName;

            // WITH is looked for only after ON. Without ON, a following WITH is not consumed here
            // and stays in the stream after the statement.
            if( GetLookAheadTokenKind() == TokenId.With )
            {
                Advance();
                if( !TryConsumeToken( TokenId.OpenParen ) ) return false;

                if( !ParseDropClusteredIndexOption( out var option ) ) return false;

                value.Items.Add( option );

                while( GetLookAheadTokenKind() == TokenId.Comma )
                {
                    Advance();
                    if( !ParseDropClusteredIndexOption( out var next ) ) return false;

                    value.Items.Add( next );
                }

                // The option list must close with ')'; a missing parenthesis fails the whole DROP
                // INDEX.
                if( !TryConsumeToken( TokenId.CloseParen ) ) return false;

            }
        }

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads LOGIN name into Target.
    /// </summary>
    private bool ParseDropLogin( out SingleNameStatement value )
    {
        value = new SingleNameStatement( LookAheadToken.TextRange );
        Advance();

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Target = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// MASTER KEY carries no name, so the node spans MASTER to KEY and holds nothing else.
    /// </summary>
    private bool ParseDropMasterKey( out EmptyStatement3 value )
    {
        value = new EmptyStatement3( LookAheadToken.TextRange );
        Advance();

        if( !TryConsumeToken( TokenId.Key ) ) return false;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Consumes MESSAGE, requires TYPE and stores the name in Inner.
    /// </summary>
    private bool ParseDropMessageType( out WrappedStatement2 value )
    {
        value = new WrappedStatement2( LookAheadToken.TextRange );
        Advance();

        if( !TryConsumeToken( TokenId.Type ) ) return false;

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Inner = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Starts at FUNCTION, after PARTITION, and stores the single name in Child.
    /// </summary>
    private bool ParseDropPartitionFunction( out OtherSingleChildStatement value )
    {
        value = new OtherSingleChildStatement( LookAheadToken.TextRange );
        Advance();

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Child = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Starts at SCHEME, after PARTITION, and stores the single name in Operand.
    /// </summary>
    private bool ParseDropPartitionScheme( out SingleOperandStatement2 value )
    {
        value = new SingleOperandStatement2( LookAheadToken.TextRange );
        Advance();
        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Operand = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads PROCEDURE [IF EXISTS] name [, name ...]. IF EXISTS calls SetDistinct(true), and every
    /// name is appended to Items in source order.
    /// </summary>
    private bool ParseDropProcedure( out ItemListStatement3 value )
    {
        value = new ItemListStatement3( LookAheadToken.TextRange );
        Advance();

        if( GetLookAheadTokenKind() == TokenId.If )
        {
            Advance();

            if( !TryConsumeToken( TokenId.Exists ) ) return false;

            value.SetDistinct( true );
        }
        if( !ParseColumnReference( out FullyQualifiedNameNode schemaObjectName ) ) return false;

        value.Items.Add( schemaObjectName );
        while( GetLookAheadTokenKind() == TokenId.Comma )
        {
            Advance();

            if( !ParseColumnReference( out FullyQualifiedNameNode next ) ) return false;

            value.Items.Add( next );
        }

        value.EndOffset = Token.EndOffset;
        return true;
    }
    /// <summary>
    /// Reads QUEUE name into Inner as a single name.
    /// </summary>
    private bool ParseDropQueue( out SingleChildStatement2 value )
    {
        value = new SingleChildStatement2( LookAheadToken.TextRange );
        Advance();

        if( !ParseObjectNameToken( out var name ) ) return false;

        value.Inner = name;

        value.EndOffset = Token.EndOffset;
        return true;
    }
}
