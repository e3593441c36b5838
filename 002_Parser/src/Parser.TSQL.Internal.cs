/*
 * Parses the bodies of several DDL statements and their option clauses by recursive descent over a
 * shared token stream, filling one syntax node per construct. Each method builds its node from the
 * current lookahead's text range before it consumes anything. It then walks the grammar with
 * Advance, TryConsumeToken and helper parsers, and stops with false at the first token that does
 * not fit. On success it stamps EndOffset from the last consumed token, so the node spans exactly
 * the text it read. Callers must place the lookahead on the statement's leading keyword; most
 * methods skip that keyword with Advance without checking it. The lookup tables indexed by token
 * id decide which tokens may start an optional or repeated part.
 */
using System.Collections.Generic;
using Parser.TSQL.Base;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Reads one option of an external data source, one of LOCATION, CONNECTION_OPTIONS,
    /// CREDENTIAL, PUSHDOWN or TYPE, each followed by '=' and a value. The value lands in a
    /// different slot of the node depending on the keyword, so a consumer tells the option kind by
    /// which slot is set.
    /// </summary>
    private bool ParseExternalDataSourceOption( out ConditionListNode option )
    {
        // The node is created before any check so the out parameter is assigned on every return
        // path, including failures, and its start offset is the option keyword.
        option = new ConditionListNode( LookAheadToken.TextRange );

        TokenId id = GetLookAheadTokenKind( );

        switch( id )
        {
        case TokenId.Location:
            {
                // The keyword was already matched by the switch, so it is skipped unconditionally;
                // '=' must follow or the option fails.
                Advance( ); // eat it

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                QuotedStringLiteral location;

                if ( ! ParseStringOperand( out location ) )
                    return false;

                // LOCATION's string goes only into LeadingItem; the other slots stay unset for
                // this option.
                option.LeadingItem = location;

                break;
            }

        case TokenId.Connection_Options:
            {
                Advance( ); // eat it

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                QuotedStringLiteral connectionOption;

                if ( ! ParseStringOperand( out connectionOption ) )
                    return false;

                // At least one string is required. For CONNECTION_OPTIONS = 'a', 'b' the first
                // call stores 'a' and the loop stores 'b', giving two entries in Conditions.
                option.Conditions.Add( connectionOption );

                // The list has no parentheses and ends at the first lookahead that is not a comma;
                // a comma that is not followed by a string literal fails the whole option.
                while ( GetLookAheadTokenKind( ) == TokenId.Comma )
                {
                    Advance( );

                    QuotedStringLiteral nextConnectionOption;

                    if ( ! ParseStringOperand( out nextConnectionOption ) )
                        return false;

                    option.Conditions.Add( nextConnectionOption );
                }

                break;
            }

        case TokenId.Credential:
            {
                Advance( ); // eat it

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                SimpleName credential;

                if ( ! ParseObjectNameToken( out credential ) )
                    return false;

                // The credential is read as a single object name, not a qualified one, and stored
                // in Target.
                option.Target = credential;

                break;
            }

        case TokenId.Pushdown:
            {
                Advance( ); // eat it

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                OnOffOptionNode pushdown;

                if ( ! ParseOnOffOption( out pushdown ) )
                    return false;

                // PUSHDOWN takes an ON/OFF value, parsed by ParseOnOffOption and kept in Body.
                option.Body = pushdown;

                break;
            }

        case TokenId.Type:
            {
                Advance( ); // eat it

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                SimpleName type;

                if ( ! ParseObjectNameToken( out type ) )
                    return false;

                // TYPE's value is an object name stored in Tail, separate from the credential slot
                // even though both are names.
                option.Tail = type;

                break;
            }

        default:
            // An unknown keyword fails before Advance is called, so nothing has been consumed when
            // false comes back here.
            return false;
        }

        // Token is the last token consumed, so the node ends after the value, or after the closing
        // string of a CONNECTION_OPTIONS list.
        option.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one external file format option: FORMAT_OPTIONS with a parenthesized list,
    /// DATA_COMPRESSION = string, or FORMAT_TYPE = name. Each kind fills its own slot of the node.
    /// </summary>
    private bool ParseExternalFileFormatOption( out ItemWithOptionsNode option )
    {
        option = new ItemWithOptionsNode( LookAheadToken.TextRange );

        TokenId id = GetLookAheadTokenKind( );

        switch( id )
        {
        case TokenId.Format_Options:
            {
                Advance( ); // eat it

                // Unlike the other two options, FORMAT_OPTIONS takes no '=', only an opening
                // parenthesis.
                if ( ! TryConsumeToken( TokenId.OpenParen ) )
                    return false;

                ColumnDefinitionNode6 formatOption;

                // Each entry inside the parentheses is parsed by ParseBulkInsertOption; at least
                // one entry is required, so "FORMAT_OPTIONS ()" fails.
                if ( ! ParseBulkInsertOption( out formatOption ) )
                    return false;

                option.Items.Add( formatOption );

                while ( GetLookAheadTokenKind( ) == TokenId.Comma )
                {
                    Advance( );

                    ColumnDefinitionNode6 nextFormatOption;

                    if ( ! ParseBulkInsertOption( out nextFormatOption ) )
                        return false;

                    option.Items.Add( nextFormatOption );
                }

                // The closing parenthesis is checked only after the comma loop ends, so a missing
                // ')' fails after the entries have already been added to Items.
                if ( ! TryConsumeToken( TokenId.CloseParen ) )
                    return false;

                break;
            }

        case TokenId.Data_Compression:
            {
                Advance( ); // eat it

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                QuotedStringLiteral dataCompression;

                if ( ! ParseStringOperand( out dataCompression ) )
                    return false;

                // The compression value must be a string literal and is stored in Expression.
                option.Expression = dataCompression;

                break;
            }

        case TokenId.Format_Type:
            {
                Advance( ); // eat it

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                SimpleName formatType;

                if ( ! ParseObjectNameToken( out formatType ) )
                    return false;

                // FORMAT_TYPE's value is a single object name stored in Header.
                option.Header = formatType;

                break;
            }

        default:
            // Any other keyword fails without consuming a token.
            return false;
        }

        option.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "LANGUAGE name [AUTHORIZATION owner] FROM clause [, clause]*", skipping the LANGUAGE
    /// keyword first. The name goes to First, the owner to Second, and each library clause to Items
    /// in source order.
    /// </summary>
    private bool ParseCreateExternalLanguage( out CreateExternalLanguageStatement statement )
    {
        statement = new CreateExternalLanguageStatement( LookAheadToken.TextRange );

        // Language
        Advance( );

        // identifier_or_no_quote_identifier

        SimpleName name;

        // The language name is read as a single, unqualified object name.
        if ( ! ParseObjectNameToken( out name ) )
            return false;

        statement.First = name;

        // [ Authorization owner ]
        if ( GetLookAheadTokenKind( ) == TokenId.Authorization )
        {
            Advance( );

            SimpleName owner;

            if ( ! ParseObjectNameToken( out owner ) )
                return false;

            // Second stays unset when no AUTHORIZATION clause is present.
            statement.Second = owner;
        }

        // From
        if ( ! TryConsumeToken( TokenId.From ) )
            return false;

        ItemListNode8 clause;

        // FROM must be followed by at least one clause parsed by ParseExternalLibraryClause; the
        // comma loop below adds the rest.
        if ( ! ParseExternalLibraryClause( out clause ) )
            return false;

        statement.Items.Add( clause );

        // (, clause)*
        while ( GetLookAheadTokenKind( ) == TokenId.Comma )
        {
            // This eats the comma; the next clause must parse, so a trailing comma fails the
            // statement.
            Advance( );

            ItemListNode8 nextClause;

            if ( ! ParseExternalLibraryClause( out nextClause ) )
                return false;

            statement.Items.Add( nextClause );
        }

        // The node ends at the last token of the final clause.
        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "RESOURCE POOL {name | DEFAULT} [WITH (parameter [, parameter]*)]" for an alter
    /// statement. The pool name, when given, goes to Target, and each parameter goes to Items.
    /// </summary>
    private bool ParseAlterResourcePool( out ListStatementNode2 statement )
    {
        statement = new ListStatementNode2( LookAheadToken.TextRange );

        // Resource
        Advance( );

        // Pool
        if ( ! TryConsumeToken( TokenId.Pool ) )
            return false;

        // identifier | Default
        if ( AheadIsIdentifier( ) )
        {
            // An identifier is tried before DEFAULT, so which branch is taken depends on
            // AheadIsIdentifier's answer for the lookahead.
            SimpleName poolName;

            if ( ! ParseObjectNameToken( out poolName ) )
                return false;

            statement.Target = poolName;
        }
        else if ( GetLookAheadTokenKind( ) == TokenId.Default )
        {
            // DEFAULT is consumed but nothing is stored, so Target stays unset for the default
            // pool.
            if ( ! TryConsumeToken( TokenId.Default ) )
                return false;
        }
        else
        {
            // Anything other than an identifier or DEFAULT after POOL fails.
            return false;
        }

        // [ With ( parameter [, parameter]* ) ]
        if ( GetLookAheadTokenKind( ) == TokenId.With )
        {
            Advance( );

            // WITH must be followed by an opening parenthesis, and the list inside must hold at
            // least one parameter.
            if ( ! TryConsumeToken( TokenId.OpenParen ) )
                return false;

            ResourcePoolItemNode2 parameter;

            if ( ! ParseResourcePoolParameter( out parameter ) )
                return false;

            statement.Items.Add( parameter );

            // Parameters are comma-separated; the loop ends at the first non-comma, which must
            // then be ')'.
            while ( GetLookAheadTokenKind( ) == TokenId.Comma )
            {
                Advance( );

                ResourcePoolItemNode2 nextParameter;

                if ( ! ParseResourcePoolParameter( out nextParameter ) )
                    return false;

                statement.Items.Add( nextParameter );
            }

            if ( ! TryConsumeToken( TokenId.CloseParen ) )
                return false;
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "EXTERNAL TABLE name (column [, column]*) options [AS select]". The create type
    /// starts as Standard and becomes Select only when the AS query is present and parses.
    /// </summary>
    private bool ParseCreateExternalTable( out CreateExternalTableStatement statement )
    {
        statement = new CreateExternalTableStatement( LookAheadToken.TextRange );

        // External Table
        Advance( );

        // The Standard type is set first so a statement without AS needs no further change; the AS
        // branch overwrites it.
        statement.SetCreateType( Parser.TSQL.Base.CreateExternalTableType.Standard );

        FullyQualifiedNameNode tableName;

        // The table name may be qualified, since ParseColumnReference yields a fully qualified
        // name node.
        if ( ! ParseColumnReference( out tableName ) )
            return false;

        statement.TableName = tableName;

        // (
        if ( ! TryConsumeToken( TokenId.OpenParen ) )
            return false;

        // At least one column definition is required inside the parentheses.
        ColumnDefinitionNode7 column;

        if ( ! ParseColumnDefinition( out column ) )
            return false;

        statement.Columns.Add( column );

        // (, column_definition)*
        while ( GetLookAheadTokenKind( ) == TokenId.Comma )
        {
            Advance( );

            ColumnDefinitionNode7 nextColumn;

            if ( ! ParseColumnDefinition( out nextColumn ) )
                return false;

            statement.Columns.Add( nextColumn );
        }

        // )
        if ( ! TryConsumeToken( TokenId.CloseParen ) )
            return false;

        ItemListNode10 options;

        // ParseExternalTableOptions is called on every path after ')', so whether the options may
        // be absent is decided there, not here.
        if ( ! ParseExternalTableOptions( out options ) )
            return false;

        statement.Options = options;

        // [ As selectstatement ]
        if ( GetLookAheadTokenKind( ) == TokenId.As )
        {
            Advance( );

            SelectStatement select;

            // The query after AS is parsed by ParseQuerySpecification and kept in TableOptions.
            if ( ! ParseSelectStatement( out select ) )
                return false;

            statement.TableOptions = select;

            // The type changes only after the select parsed, so a failed query leaves the type as
            // Standard.
            statement.SetCreateType( Parser.TSQL.Base.CreateExternalTableType.Select );
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "STOPLIST name [FROM {SYSTEM STOPLIST | source}] [AUTHORIZATION owner]". The name
    /// goes to First, a named source to Second and the owner to Third.
    /// </summary>
    private bool ParseCreateFulltextStoplist( out ConditionalStatement5 statement )
    {
        statement = new ConditionalStatement5( LookAheadToken.TextRange );

        // Stoplist
        Advance( );

        SimpleName name;

        if ( ! ParseObjectNameToken( out name ) )
            return false;

        statement.First = name;

        // [ From { System Stoplist | source_stoplist } ]
        if ( GetLookAheadTokenKind( ) == TokenId.From )
        {
            Advance( );

            // "FROM SYSTEM STOPLIST" stores nothing, so Second stays unset for the system
            // stoplist, just as it does when FROM is absent.
            if ( GetLookAheadTokenKind( ) == TokenId.System )
            {
                Advance( );

                if ( ! TryConsumeToken( TokenId.Stoplist ) )
                    return false;
            }
            else if ( StoplistSourceTokens[ (int)LookAheadToken.Id ] != 0 || AheadIsIdentifier( ) )
            {
                // A source is accepted when its token's entry in StoplistSourceTokens is nonzero
                // or it is an identifier, and it may be qualified.
                FullyQualifiedNameNode source;

                if ( ! ParseColumnReference( out source ) )
                    return false;

                statement.Second = source;
            }
            else
            {
                // A FROM followed by neither SYSTEM nor an acceptable source fails after FROM was
                // consumed.
                return false;
            }
        }

        // [ Authorization owner ]
        if ( GetLookAheadTokenKind( ) == TokenId.Authorization )
        {
            Advance( );

            SimpleName owner;

            if ( ! ParseObjectNameToken( out owner ) )
                return false;

            // The AUTHORIZATION clause is checked after FROM, so "AUTHORIZATION x FROM y" leaves
            // FROM unconsumed for the caller.
            statement.Third = owner;
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "name [(argument)]"; the name goes to Body and the optional parenthesized argument to
    /// Fallback. Unlike the statement methods, the first token is part of the name and is not
    /// skipped.
    /// </summary>
    private bool ParseNameWithOptionalArgument( out BodyPairNode node )
    {
        node = new BodyPairNode( LookAheadToken.TextRange );

        SimpleName name;

        if ( ! ParseObjectNameToken( out name ) )
            return false;

        node.Body = name;

        // [ ( identifier ) ]
        if ( GetLookAheadTokenKind( ) == TokenId.OpenParen )
        {
            Advance( );

            SimpleName argument;

            if ( ! ParseObjectNameToken( out argument ) )
                return false;

            // Only one name is allowed inside the parentheses; a comma there fails because ')' is
            // required next.
            node.Fallback = argument;

            if ( ! TryConsumeToken( TokenId.CloseParen ) )
                return false;
        }

        node.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "LOGIN name" followed by exactly one of "FROM source" or "WITH option [, option]*". A
    /// FROM source goes to Body; WITH options go to Arguments in order.
    /// </summary>
    private bool ParseCreateLogin( out CreateStatementNode statement )
    {
        statement = new CreateStatementNode( LookAheadToken.TextRange );

        // Login
        Advance( );

        SimpleName name;

        if ( ! ParseObjectNameToken( out name ) )
            return false;

        statement.Name = name;

        // With option [, option]* | From source
        switch( GetLookAheadTokenKind( ) )
        {
        // FROM hands the rest to ParseLoginSource, which accepts a certificate, an asymmetric key
        // or Windows.
        case TokenId.From:
            {
                Advance( );

                PairedBodyNode source;

                if ( ! ParseLoginSource( out source ) )
                    return false;

                statement.Body = source;

                break;
            }

        // WITH must be followed by at least one login option; the loop below gathers further
        // comma-separated options.
        case TokenId.With:
            {
                Advance( );

                CreateLoginNode option;

                if ( ! ParseLoginOption( out option ) )
                    return false;

                statement.Arguments.Add( option );

                while ( GetLookAheadTokenKind( ) == TokenId.Comma )
                {
                    Advance( ); // eat the ','

                    CreateLoginNode nextOption;

                    if ( ! ParseLoginOption( out nextOption ) )
                        return false;

                    statement.Arguments.Add( nextOption );
                }

                break;
            }

        default:
            // A login with neither FROM nor WITH fails, so "CREATE LOGIN x" alone is rejected.
            return false;
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses one WITH option of a login. Each branch records its kind through SetLoginType and
    /// then stores its value in a slot specific to that kind, so a consumer reads the type to know
    /// which slot holds data.
    /// </summary>
    private bool ParseLoginOption( out CreateLoginNode option )
    {
        option = new CreateLoginNode( LookAheadToken.TextRange );

        switch( GetLookAheadTokenKind( ) )
        {
        case TokenId.Password:
            {
                Advance( );

                // The type is set before '=' is checked, so even a node returned on failure shows
                // which option was being read.
                option.SetLoginType( Parser.TSQL.Base.CreateLoginType.Password );

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                // hashed_password Hashed | 'password'
                switch( GetLookAheadTokenKind( ) )
                {
                // A hex literal is the hashed form; it is read by ParseStringLiteralToken into
                // ValueExpression and must be followed by HASHED.
                case TokenId.HexIntegerLiteral:
                    {
                        NamedNode3 hashedPassword;

                        if ( ! ParseStringLiteralToken( out hashedPassword ) )
                            return false;

                        option.ValueExpression = hashedPassword;

                        if ( ! TryConsumeToken( TokenId.Hashed ) )
                            return false;

                        break;
                    }

                // A quoted password goes to SourceNode instead, so the hashed and plain forms
                // never share a slot.
                case TokenId.StringLiteral:
                    {
                        QuotedStringLiteral password;

                        if ( ! ParseStringOperand( out password ) )
                            return false;

                        option.SourceNode = password;

                        break;
                    }

                // Any other token after "PASSWORD =" fails.
                default:
                    return false;
                }

                // [ Must_Change ]
                if ( GetLookAheadTokenKind( ) == TokenId.Must_Change )
                {
                    // MUST_CHANGE may follow either form and is recorded through
                    // SetIsEnabled(true); without it that flag is not set here.
                    Advance( );

                    option.SetIsEnabled( true );
                }

                break;
            }

        case TokenId.Sid:
            {
                Advance( );

                option.SetLoginType( Parser.TSQL.Base.CreateLoginType.Sid );

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                SqlExpression sid;

                // SID, DEFAULT_DATABASE and DEFAULT_LANGUAGE take a general expression parsed by
                // ParseOrExpression rather than a bare name, unlike the Windows form below.
                if ( ! ParseOrExpression( out sid ) )
                    return false;

                option.TertiaryOption = sid;

                break;
            }

        case TokenId.Default_Database:
            {
                Advance( );

                option.SetLoginType( Parser.TSQL.Base.CreateLoginType.DefaultDatabase );

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                SqlExpression database;

                if ( ! ParseOrExpression( out database ) )
                    return false;

                option.PrimaryOption = database;

                break;
            }

        case TokenId.Default_Language:
            {
                Advance( );

                option.SetLoginType( Parser.TSQL.Base.CreateLoginType.DefaultLanguage );

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                SqlExpression language;

                if ( ! ParseOrExpression( out language ) )
                    return false;

                option.SecondaryOption = language;

                break;
            }

        case TokenId.Check_Expiration:
            {
                Advance( );

                option.SetLoginType( Parser.TSQL.Base.CreateLoginType.CheckExpiration );

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                OnOffOptionNode checkExpiration;

                // CHECK_EXPIRATION and CHECK_POLICY both take ON/OFF values but land in FirstSpec
                // and SecondSpec respectively.
                if ( ! ParseOnOffOption( out checkExpiration ) )
                    return false;

                option.FirstSpec = checkExpiration;

                break;
            }

        case TokenId.Check_Policy:
            {
                Advance( );

                option.SetLoginType( Parser.TSQL.Base.CreateLoginType.CheckPolicy );

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                OnOffOptionNode checkPolicy;

                if ( ! ParseOnOffOption( out checkPolicy ) )
                    return false;

                option.SecondSpec = checkPolicy;

                break;
            }

        case TokenId.Credential:
            {
                Advance( );

                option.SetLoginType( Parser.TSQL.Base.CreateLoginType.Credential );

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                SimpleName credential;

                // The credential here is a single object name stored in NameExpression.
                if ( ! ParseObjectNameToken( out credential ) )
                    return false;

                option.NameExpression = credential;

                break;
            }

        default:
            // An unrecognized option keyword fails before anything is consumed.
            return false;
        }

        option.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses a login source after FROM: CERTIFICATE name, ASYMMETRIC KEY name, or WINDOWS with an
    /// optional WITH list. Which slot is set tells the form apart, and WINDOWS without options sets
    /// none of them.
    /// </summary>
    private bool ParseLoginSource( out PairedBodyNode source )
    {
        source = new PairedBodyNode( LookAheadToken.TextRange );

        // certificate | asymmetric key | windows [ with options ]
        switch( GetLookAheadTokenKind( ) )
        {
        case TokenId.Certificate:
            {
                Advance( );

                SimpleName certificateName;

                if ( ! ParseObjectNameToken( out certificateName ) )
                    return false;

                // A certificate name goes to ElseBody and a key name to ThenBody, so exactly one
                // of them is set for those two forms.
                source.ElseBody = certificateName;

                break;
            }

        case TokenId.Asymmetric:
            {
                Advance( );

                // key
                if ( ! TryConsumeToken( TokenId.Key ) )
                    return false;

                SimpleName keyName;

                if ( ! ParseObjectNameToken( out keyName ) )
                    return false;

                source.ThenBody = keyName;

                break;
            }

        case TokenId.Windows:
            {
                Advance( );

                // [ With < Option_List > ]
                if ( GetLookAheadTokenKind( ) == TokenId.With )
                {
                    // The WITH list under WINDOWS needs at least one option; each one is parsed by
                    // ParseWindowsLoginOption and added to Clauses.
                    Advance( );

                    WindowsLoginOptionNode option;

                    if ( ! ParseWindowsLoginOption( out option ) )
                        return false;

                    source.Clauses.Add( option );

                    while ( GetLookAheadTokenKind( ) == TokenId.Comma )
                    {
                        Advance( );

                        WindowsLoginOptionNode nextOption;

                        if ( ! ParseWindowsLoginOption( out nextOption ) )
                            return false;

                        source.Clauses.Add( nextOption );
                    }
                }

                break;
            }

        default:
            // Any other token after FROM fails the login statement.
            return false;
        }

        source.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses DEFAULT_DATABASE = name or DEFAULT_LANGUAGE = name for a Windows login. The kind is
    /// set through SetOptionType, and the name goes to PrimaryOption or SecondaryOption.
    /// </summary>
    private bool ParseWindowsLoginOption( out WindowsLoginOptionNode option )
    {
        option = new WindowsLoginOptionNode( LookAheadToken.TextRange );

        switch( GetLookAheadTokenKind( ) )
        {
        case TokenId.Default_Database:
            {
                Advance( );

                option.SetOptionType( Parser.TSQL.Base.CreateLoginWindowsOptionType.DefaultDatabase );

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                SimpleName database;

                // Unlike the general login options, these values are single object names, so an
                // expression is rejected here.
                if ( ! ParseObjectNameToken( out database ) )
                    return false;

                option.PrimaryOption = database;

                break;
            }

        case TokenId.Default_Language:
            {
                Advance( );

                option.SetOptionType( Parser.TSQL.Base.CreateLoginWindowsOptionType.DefaultLanguage );

                if ( ! TryConsumeToken( TokenId.Equality ) )
                    return false;

                SimpleName language;

                if ( ! ParseObjectNameToken( out language ) )
                    return false;

                option.SecondaryOption = language;

                break;
            }

        default:
            // Only these two keywords are accepted; anything else fails without consuming.
            return false;
        }

        option.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "MATERIALIZED VIEW name distribution AS select". The distribution clause is required,
    /// since its parser must succeed before AS is checked.
    /// </summary>
    private bool ParseCreateMaterializedView( out CreateViewStatement statement )
    {
        statement = new CreateViewStatement( LookAheadToken.TextRange );

        // Materialized
        Advance( );

        // View
        if ( ! TryConsumeToken( TokenId.View ) )
            return false;

        FullyQualifiedNameNode viewName;

        // The view name may be qualified and is stored in ViewName.
        if ( ! ParseColumnReference( out viewName ) )
            return false;

        statement.ViewName = viewName;

        DistributionClause distribution;

        if ( ! ParseDistributionClause( out distribution ) )
            return false;

        // The distribution clause is stored in Query and the select below in ViewColumns, so the
        // slots do not follow the clause order.
        statement.Query = distribution;

        // As
        if ( ! TryConsumeToken( TokenId.As ) )
            return false;

        SelectStatement select;

        // AS must come right after the distribution clause; the query itself is parsed by
        // ParseQuerySpecification.
        if ( ! ParseSelectStatement( out select ) )
            return false;

        statement.ViewColumns = select;

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses a procedure: PROC or PROCEDURE, a name, an optional ";number", parameters with or
    /// without parentheses, optional WITH options and FOR REPLICATION, then AS and a body. The body
    /// may be an atomic block, a BEGIN block, a statement list, an EXTERNAL NAME reference, or
    /// nothing at all.
    /// </summary>
    private bool ParseCreateProcedure( out CreateProcedureStatement statement )
    {
        statement = new CreateProcedureStatement( LookAheadToken.TextRange );

        // Proc | Procedure
        if ( ProcedureKeywordTokens[ (int)LookAheadToken.Id ] == 0 )
            return false;

        // Unlike most methods here, the keyword is checked against ProcedureKeywordTokens before
        // it is skipped, so a wrong token fails without consuming.
        Advance( );

        FullyQualifiedNameNode procedureName;

        if ( ! ParseColumnReference( out procedureName ) )
            return false;

        statement.ProcedureName = procedureName;

        // [ ; number ]
        if ( GetLookAheadTokenKind( ) == TokenId.Semicolon )
        {
            Advance( );

            NumericLiteral number;

            // The number after ';' is read through ParseIdentifierToken into a NumericLiteral and
            // stored in Parameters.
            if ( ! ParseIdentifierToken( out number ) )
                return false;

            statement.Parameters = number;
        }

        // parameters, with or without parentheses
        switch( GetLookAheadTokenKind( ) )
        {
        // Parameters without parentheses start directly with a local variable; any other lookahead
        // means there are no bare parameters.
        case TokenId.LocalVar:
            {
                // This label forms a loop through goto: each pass reads one declaration, and a
                // comma jumps back for the next. For "@a int, @b int" there are two passes, and
                // the loop ends at the first lookahead that is not a comma.
                ParameterDeclarationLoop:
                OptionFlagsNode parameter;

                if ( ! ParseParameterDeclaration( out parameter ) )
                    return false;

                statement.ProcedureParameters.Add( parameter );

                if ( GetLookAheadTokenKind( ) == TokenId.Comma )
                {
                    Advance( );
                    // The comma is eaten before the jump so the next pass starts on the next
                    // declaration.
                    goto ParameterDeclarationLoop;
                }

                break;
            }

        // The parenthesized form needs at least one declaration, so "()" fails; the list must end
        // with ')'.
        case TokenId.OpenParen:
            {
                Advance( );

                OptionFlagsNode parameter;

                if ( ! ParseParameterDeclaration( out parameter ) )
                    return false;

                statement.ProcedureParameters.Add( parameter );

                while ( GetLookAheadTokenKind( ) == TokenId.Comma )
                {
                    Advance( );

                    OptionFlagsNode nextParameter;

                    if ( ! ParseParameterDeclaration( out nextParameter ) )
                        return false;

                    statement.ProcedureParameters.Add( nextParameter );
                }

                if ( ! TryConsumeToken( TokenId.CloseParen ) )
                    return false;

                break;
            }
        }

        // [ With options ]
        if ( GetLookAheadTokenKind( ) == TokenId.With )
        {
            // WITH is not consumed here; ParseProcedureOptionList receives the lookahead still on
            // WITH.
            OptionListNode2 options;

            if ( ! ParseProcedureOptionList( out options ) )
                return false;

            statement.Options = options;
        }

        // [ For Replication ]
        if ( GetLookAheadTokenKind( ) == TokenId.For )
        {
            Advance( );

            // FOR must be followed by REPLICATION, or the procedure fails.
            if ( ! TryConsumeToken( TokenId.Replication ) )
                return false;

            statement.SetIsNativelyCompiled( true );
        }

        // As
        if ( ! TryConsumeToken( TokenId.As ) )
            return false;

        // BEGIN ATOMIC is detected by looking ahead at two tokens without consuming either.
        bool isAtomicBlock = AheadIsTokenSequence( TokenId.Begin, TokenId.Atomic );
        // A BEGIN counts as a block only when the next token is neither TRAN nor TRANSACTION, so
        // "BEGIN TRAN" is left to the statement list as a statement of its own.
        bool isBlock = AheadIsTokenSequence( TokenId.Begin ) && ! AheadSecondIsAnyOf( new TokenId[] { TokenId.Tran, TokenId.Transaction } );
        // A lone ';' counts as an empty body only when HasNoTrailingStatement agrees, so a ';'
        // followed by more statements is not treated as an empty body.
        bool isEmptyBody = AheadIsTokenSequence( TokenId.Semicolon ) && HasNoTrailingStatement( );

        // When none of these conditions hold, the body is skipped entirely and the procedure still
        // succeeds with no statements.
        if ( ProcedureBodyStartTokens[ (int)LookAheadToken.Id ] != 0 || isAtomicBlock || isBlock || isEmptyBody )
        {
            // The atomic check must come first, because BEGIN ATOMIC also satisfies isBlock, since
            // ATOMIC is not TRAN or TRANSACTION.
            if ( isAtomicBlock )
            {
                StatementAndBlockNode atomicBlock;

                if ( ! ParseAtomicBlock( out atomicBlock ) )
                    return false;

                statement.Statements.Add( atomicBlock );
            }
            else if ( isBlock )
            {
                StatementBlock3 block;

                if ( ! ParseStatementBlock( out block ) )
                    return false;

                statement.Statements.Add( block );
            }
            else if ( StatementStartTokens[ (int)LookAheadToken.Id ] != 0 || isEmptyBody )
            {
                List<Parser.TSQL.Base.Ast.Statement> statements;

                // All statements returned by ParseStatementList are appended in order; the
                // empty-body case also goes through this call.
                if ( ! ParseStatementList( out statements ) )
                    return false;

                statement.Statements.AddRange( statements );
            }
            else if ( GetLookAheadTokenKind( ) == TokenId.External )
            {
                // External Name assembly.class.method
                Advance( );

                // EXTERNAL must be followed by NAME and then three dot-separated parts,
                // assembly.class.method; a missing dot fails.
                if ( ! TryConsumeToken( TokenId.Name ) )
                    return false;

                SimpleName assemblyName;

                if ( ! ParseObjectNameToken( out assemblyName ) )
                    return false;

                // The assembly name goes to WithClause, the class to ReplicationClause and the
                // method to ExecuteClause, so these slots hold the external reference rather than
                // the clauses their names suggest.
                statement.WithClause = assemblyName;

                if ( ! TryConsumeToken( TokenId.Dot ) )
                    return false;

                SimpleName className;

                if ( ! ParseObjectNameToken( out className ) )
                    return false;

                statement.ReplicationClause = className;

                if ( ! TryConsumeToken( TokenId.Dot ) )
                    return false;

                SimpleName methodName;

                if ( ! ParseObjectNameToken( out methodName ) )
                    return false;

                statement.ExecuteClause = methodName;
            }
            else
            {
                // The lookahead passed ProcedureBodyStartTokens but fits none of the body forms,
                // so the procedure fails.
                return false;
            }
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "RESOURCE POOL name [WITH (definition [, definition]*)]" for creation. Unlike the
    /// alter form, the name is mandatory and DEFAULT is not accepted.
    /// </summary>
    private bool ParseCreateResourcePool( out AlterResourcePoolAffinityStatement statement )
    {
        statement = new AlterResourcePoolAffinityStatement( LookAheadToken.TextRange );

        // Resource
        Advance( );

        // Pool
        if ( ! TryConsumeToken( TokenId.Pool ) )
            return false;

        SimpleName poolName;

        if ( ! ParseObjectNameToken( out poolName ) )
            return false;

        // The pool name is stored in Scheduler, and each definition goes to Entries.
        statement.Scheduler = poolName;

        // [ With ( definition [, definition]* ) ]
        if ( GetLookAheadTokenKind( ) == TokenId.With )
        {
            Advance( );

            if ( ! TryConsumeToken( TokenId.OpenParen ) )
                return false;

            ResourcePoolDefinition definition;

            // Definitions are parsed by ParseResourcePoolDefinition, a different parser from the
            // one the alter form uses for its parameters.
            if ( ! ParseResourcePoolDefinition( out definition ) )
                return false;

            statement.Entries.Add( definition );

            while ( GetLookAheadTokenKind( ) == TokenId.Comma )
            {
                Advance( );

                ResourcePoolDefinition nextDefinition;

                if ( ! ParseResourcePoolDefinition( out nextDefinition ) )
                    return false;

                statement.Entries.Add( nextDefinition );
            }

            // The list must close with ')'; otherwise the statement fails after the entries were
            // added.
            if ( ! TryConsumeToken( TokenId.CloseParen ) )
                return false;
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "keyword name [AUTHORIZATION owner]" for any statement of that shape. The leading
    /// keyword is skipped without checking, the name goes to ThenStatement and the owner to
    /// ElseStatement.
    /// </summary>
    private bool ParseOwnedStatement( out TwoBranchStatement statement )
    {
        statement = new TwoBranchStatement( LookAheadToken.TextRange );

        Advance( );

        SimpleName name;

        if ( ! ParseObjectNameToken( out name ) )
            return false;

        statement.ThenStatement = name;

        // [ Authorization owner ]
        if ( GetLookAheadTokenKind( ) == TokenId.Authorization )
        {
            Advance( );

            SimpleName owner;

            if ( ! ParseObjectNameToken( out owner ) )
                return false;

            // ElseStatement stays unset when there is no owner.
            statement.ElseStatement = owner;
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "keyword name AS expression". The leading keyword is skipped unchecked, the possibly
    /// qualified name goes to Name, and the expression to Argument.
    /// </summary>
    private bool ParseCreateDefinitionAs( out AssignmentNode7 statement )
    {
        statement = new AssignmentNode7( LookAheadToken.TextRange );

        Advance( );

        FullyQualifiedNameNode name;

        if ( ! ParseColumnReference( out name ) )
            return false;

        statement.Name = name;

        // As
        if ( ! TryConsumeToken( TokenId.As ) )
            return false;

        SqlExpression expression;

        // The expression after AS is parsed by ParseOrExpression, so it can be any expression that
        // parser accepts.
        if ( ! ParseOrExpression( out expression ) )
            return false;

        statement.Argument = expression;

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "SCHEMA name [AUTHORIZATION owner]" or "SCHEMA AUTHORIZATION owner". For "SCHEMA s"
    /// only Left is set; for "SCHEMA AUTHORIZATION o" only Right is set.
    /// </summary>
    private bool ParseCreateSchema( out PairStatement statement )
    {
        statement = new PairStatement( LookAheadToken.TextRange );

        // Schema
        Advance( );

        // name [ Authorization owner ] | Authorization owner
        if ( AheadIsIdentifier( ) )
        {
            // An identifier is tried first; whether AUTHORIZATION could be taken as a name depends
            // on AheadIsIdentifier.
            SimpleName schemaName;

            if ( ! ParseObjectNameToken( out schemaName ) )
                return false;

            statement.Left = schemaName;

            if ( GetLookAheadTokenKind( ) == TokenId.Authorization )
            {
                Advance( );

                SimpleName owner;

                if ( ! ParseObjectNameToken( out owner ) )
                    return false;

                statement.Right = owner;
            }
        }
        else if ( GetLookAheadTokenKind( ) == TokenId.Authorization )
        {
            Advance( );

            SimpleName owner;

            if ( ! ParseObjectNameToken( out owner ) )
                return false;

            statement.Right = owner;
        }
        else
        {
            // A SCHEMA followed by neither a name nor AUTHORIZATION fails.
            return false;
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "SEQUENCE name [AS data_type] option*". The options take no separators, and each is
    /// added to OptionList in order.
    /// </summary>
    private bool ParseCreateSequence( out CreateSequenceStatement2 statement )
    {
        statement = new CreateSequenceStatement2( LookAheadToken.TextRange );

        // Sequence
        Advance( );

        FullyQualifiedNameNode sequenceName;

        if ( ! ParseColumnReference( out sequenceName ) )
            return false;

        statement.SequenceName = sequenceName;

        // [ As data_type ]
        if ( GetLookAheadTokenKind( ) == TokenId.As )
        {
            Advance( );

            DataTypeReference dataType;

            if ( ! ParseDataType( out dataType ) )
                return false;

            // The data type from AS is stored in Options, which is a different slot from
            // OptionList.
            statement.Options = dataType;
        }

        // sequence options
        while ( SequenceOptionStartTokens[ (int)LookAheadToken.Id ] != 0 )
        {
            // The loop keeps going while the lookahead's entry in SequenceOptionStartTokens is
            // nonzero. Zero options are allowed, and the sequence ends at the first token outside
            // that table.
            SequenceOptions option;

            if ( ! ParseSequenceOption( out option ) )
                return false;

            statement.OptionList.Add( option );
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "name TO target [WITH (option [, option]*)] [WHERE predicate]" for a server audit.
    /// The target picks the audit type; file options go to Filters, audit options to Options and
    /// the predicate to Target.
    /// </summary>
    private bool ParseCreateServerAudit( out CreateServerAuditStatement statement )
    {
        statement = new CreateServerAuditStatement( LookAheadToken.TextRange );

        // identifier_or_no_quote_identifier

        SimpleName name;

        // The lookahead must already be on the audit name, since no leading keyword is skipped
        // here.
        if ( ! ParseObjectNameToken( out name ) )
            return false;

        statement.Name = name;

        // To Target Options
        if ( ! TryConsumeToken( TokenId.To ) )
            return false;

        // { File ( file_option ) | Application_Log | Security_Log | URL | External_Monitor }
        switch( GetLookAheadTokenKind( ) )
        {
        case TokenId.File:
            {
                Advance( );

                // FILE requires a parenthesized list with at least one file option, each parsed by
                // ParseServerAuditFileOption.
                statement.SetAuditType( Parser.TSQL.Base.CreateServerAuditType.ToFile );

                if ( ! TryConsumeToken( TokenId.OpenParen ) )
                    return false;

                AlterServerAuditFileOption fileOption;

                if ( ! ParseServerAuditFileOption( out fileOption ) )
                    return false;

                statement.Filters.Add( fileOption );

                while ( GetLookAheadTokenKind( ) == TokenId.Comma )
                {
                    Advance( ); // eat it

                    AlterServerAuditFileOption nextFileOption;

                    if ( ! ParseServerAuditFileOption( out nextFileOption ) )
                        return false;

                    statement.Filters.Add( nextFileOption );
                }

                if ( ! TryConsumeToken( TokenId.CloseParen ) )
                    return false;

                break;
            }

        // The log, URL and external monitor targets take no arguments; they only set the audit
        // type.
        case TokenId.Application_Log:
            {
                Advance( );

                statement.SetAuditType( Parser.TSQL.Base.CreateServerAuditType.ToApplicationLog );

                break;
            }

        case TokenId.Security_Log:
            {
                Advance( );

                statement.SetAuditType( Parser.TSQL.Base.CreateServerAuditType.ToSecurityLog );

                break;
            }

        case TokenId.Url:
            {
                Advance( );

                statement.SetAuditType( Parser.TSQL.Base.CreateServerAuditType.ToUrl );

                break;
            }

        case TokenId.External_Monitor:
            {
                Advance( );

                statement.SetAuditType( Parser.TSQL.Base.CreateServerAuditType.ExternalMonitor );

                break;
            }

        default:
            // An unknown target fails after TO was consumed.
            return false;
        }

        // [ With ( audit_option [, audit_option]* ) ]
        if ( GetLookAheadTokenKind( ) == TokenId.With )
        {
            Advance( );

            if ( ! TryConsumeToken( TokenId.OpenParen ) )
                return false;

            AuditOptionClause auditOption;

            // Audit options are only allowed inside WITH's parentheses, and at least one is
            // required.
            if ( ! ParseAuditOption( out auditOption ) )
                return false;

            statement.Options.Add( auditOption );

            while ( GetLookAheadTokenKind( ) == TokenId.Comma )
            {
                Advance( ); // eat it

                AuditOptionClause nextAuditOption;

                if ( ! ParseAuditOption( out nextAuditOption ) )
                    return false;

                statement.Options.Add( nextAuditOption );
            }

            if ( ! TryConsumeToken( TokenId.CloseParen ) )
                return false;
        }

        // [ Where predicate ]
        if ( GetLookAheadTokenKind( ) == TokenId.Where )
        {
            Advance( );

            SqlExpression predicate;

            if ( ! ParseOrExpression( out predicate ) )
                return false;

            // The WHERE predicate is parsed as a general expression and stored in Target, after
            // any WITH list.
            statement.Target = predicate;
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "keyword (name)": the keyword is skipped unchecked, and exactly one object name must
    /// appear between the parentheses; it is stored in Operand.
    /// </summary>
    private bool ParseParenthesizedName( out SingleChildNode3 node )
    {
        node = new SingleChildNode3( LookAheadToken.TextRange );

        Advance( );

        // (
        if ( ! TryConsumeToken( TokenId.OpenParen ) )
            return false;

        SimpleName name;

        if ( ! ParseObjectNameToken( out name ) )
            return false;

        node.Operand = name;

        // )
        if ( ! TryConsumeToken( TokenId.CloseParen ) )
            return false;

        node.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "keyword name [AUTHORIZATION owner]" into an expression-shaped node, with the name in
    /// LeftExpression and the optional owner in RightExpression.
    /// </summary>
    private bool ParseOwnedExpressionNode( out PairedExpressionNode node )
    {
        node = new PairedExpressionNode( LookAheadToken.TextRange );

        Advance( );

        SimpleName name;

        if ( ! ParseObjectNameToken( out name ) )
            return false;

        node.LeftExpression = name;

        // [ Authorization owner ]
        if ( GetLookAheadTokenKind( ) == TokenId.Authorization )
        {
            Advance( );

            SimpleName owner;

            if ( ! ParseObjectNameToken( out owner ) )
                return false;

            node.RightExpression = owner;
        }

        node.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "STATISTICS name ON table (column [, column]*) [WHERE filter] [WITH option ...]". The
    /// statistics name goes to TableName, the table to TableOptions, the columns to Columns, the
    /// filter to TableComment and the options to Indexes.
    /// </summary>
    private bool ParseCreateStatistics( out TableDefinitionStatement2 statement )
    {
        statement = new TableDefinitionStatement2( LookAheadToken.TextRange );

        // Statistics
        Advance( );

        // identifier | #temp
        if ( AheadIsIdentifier( ) )
        {
            SimpleName statisticsName;

            if ( ! ParseObjectNameToken( out statisticsName ) )
                return false;

            statement.TableName = statisticsName;
        }
        else if ( GetLookAheadTokenKind( ) == TokenId.TempVar )
        {
            SimpleName tempName;

            // A temporary name is read through ParseIdentifier rather than ParseObjectNameToken,
            // but it lands in the same TableName slot.
            if ( ! ParseIdentifier( out tempName ) )
                return false;

            statement.TableName = tempName;
        }
        else
        {
            return false;
        }

        // On table
        if ( ! TryConsumeToken( TokenId.On ) )
            return false;

        // The table after ON may be qualified.
        FullyQualifiedNameNode tableName;

        if ( ! ParseColumnReference( out tableName ) )
            return false;

        statement.TableOptions = tableName;

        // ( column [, column]* )
        if ( ! TryConsumeToken( TokenId.OpenParen ) )
            return false;

        // Columns are single object names; at least one is required between the parentheses.
        SimpleName column;

        if ( ! ParseObjectNameToken( out column ) )
            return false;

        statement.Columns.Add( column );

        while ( GetLookAheadTokenKind( ) == TokenId.Comma )
        {
            Advance( );

            SimpleName nextColumn;

            if ( ! ParseObjectNameToken( out nextColumn ) )
                return false;

            statement.Columns.Add( nextColumn );
        }

        if ( ! TryConsumeToken( TokenId.CloseParen ) )
            return false;

        // [ Where filter ]
        if ( GetLookAheadTokenKind( ) == TokenId.Where )
        {
            // WHERE is not eaten here; ParseWhereClause receives the lookahead still on WHERE.
            WhereClause2 filter;

            if ( ! ParseWhereClause( out filter ) )
                return false;

            statement.TableComment = filter;
        }

        // [ With option [[,] option]* ]
        if ( GetLookAheadTokenKind( ) == TokenId.With )
        {
            Advance( );

            StatisticsNode option;

            // The first option after WITH is mandatory.
            if ( ! ParseStatisticsOption( out option ) )
                return false;

            statement.Indexes.Add( option );

            // The loop continues while the lookahead's entry in StatisticsOptionStartTokens is
            // nonzero, so options may follow with or without commas. Whether a comma lookahead
            // enters the loop depends on that table.
            while ( StatisticsOptionStartTokens[ (int)LookAheadToken.Id ] != 0 )
            {
                // A comma, when present, is eaten so the next call starts on the option keyword.
                if ( GetLookAheadTokenKind( ) == TokenId.Comma )
                    Advance( );

                StatisticsNode nextOption;

                if ( ! ParseStatisticsOption( out nextOption ) )
                    return false;

                statement.Indexes.Add( nextOption );
            }
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "SYMMETRIC KEY name [AUTHORIZATION owner] [FROM PROVIDER name] WITH [options
    /// [ENCRYPTION BY mechanism, ...]]". The name goes to Subject, the owner to ElseResult, the
    /// provider to Tail, the key options to WhenClauses and the mechanisms to Branches.
    /// </summary>
    private bool ParseCreateSymmetricKey( out CaseStatement statement )
    {
        statement = new CaseStatement( LookAheadToken.TextRange );

        // Symmetric
        Advance( );

        // Key
        if ( ! TryConsumeToken( TokenId.Key ) )
            return false;

        // identifier | #temp
        if ( AheadIsIdentifier( ) )
        {
            SimpleName keyName;

            if ( ! ParseObjectNameToken( out keyName ) )
                return false;

            // A regular or temporary key name both go to Subject; anything else fails.
            statement.Subject = keyName;
        }
        else if ( GetLookAheadTokenKind( ) == TokenId.TempVar )
        {
            SimpleName tempName;

            if ( ! ParseIdentifier( out tempName ) )
                return false;

            statement.Subject = tempName;
        }
        else
        {
            return false;
        }

        // [ Authorization owner ]
        if ( GetLookAheadTokenKind( ) == TokenId.Authorization )
        {
            Advance( );

            SimpleName owner;

            if ( ! ParseObjectNameToken( out owner ) )
                return false;

            statement.ElseResult = owner;
        }

        // [ From Provider provider_name ]
        if ( GetLookAheadTokenKind( ) == TokenId.From )
        {
            Advance( );

            // FROM must be followed by PROVIDER before the provider name.
            if ( ! TryConsumeToken( TokenId.Provider ) )
                return false;

            SimpleName providerName;

            if ( ! ParseObjectNameToken( out providerName ) )
                return false;

            statement.Tail = providerName;
        }

        // With
        if ( ! TryConsumeToken( TokenId.With ) )
            return false;

        // WITH itself is required, but the option list after it is entered only when the
        // lookahead's entry in SymmetricKeyOptionStartTokens is nonzero; otherwise the statement
        // ends right after WITH.
        if ( SymmetricKeyOptionStartTokens[ (int)LookAheadToken.Id ] != 0 )
        {
            SymmetricKeyStatement keyOption;

            if ( ! ParseSymmetricKeyOption( out keyOption ) )
                return false;

            statement.WhenClauses.Add( keyOption );

            // Key options are comma-separated; the loop ends at the first token that is not a
            // comma.
            while ( GetLookAheadTokenKind( ) == TokenId.Comma )
            {
                Advance( );

                SymmetricKeyStatement nextKeyOption;

                if ( ! ParseSymmetricKeyOption( out nextKeyOption ) )
                    return false;

                statement.WhenClauses.Add( nextKeyOption );
            }

            // [ Encryption By mechanism [, mechanism]* ]
            if ( GetLookAheadTokenKind( ) == TokenId.Encryption )
            {
                Advance( );

                if ( ! TryConsumeToken( TokenId.By ) )
                    return false;

                EncryptionMechanismNode mechanism;

                // At least one mechanism must follow BY; the comma loop adds the rest to Branches.
                if ( ! ParseEncryptingMechanism( out mechanism ) )
                    return false;

                statement.Branches.Add( mechanism );

                while ( GetLookAheadTokenKind( ) == TokenId.Comma )
                {
                    Advance( );

                    EncryptionMechanismNode nextMechanism;

                    if ( ! ParseEncryptingMechanism( out nextMechanism ) )
                        return false;

                    statement.Branches.Add( nextMechanism );
                }
            }
        }

        statement.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Parses "SYNONYM name FOR target", where both names may be qualified; they are stored in
    /// SynonymName and TargetName.
    /// </summary>
    private bool ParseCreateSynonym( out CreateSynonymStatement statement )
    {
        statement = new CreateSynonymStatement( LookAheadToken.TextRange );

        // Synonym
        Advance( );

        FullyQualifiedNameNode synonymName;

        if ( ! ParseColumnReference( out synonymName ) )
            return false;

        statement.SynonymName = synonymName;

        // For
        if ( ! TryConsumeToken( TokenId.For ) )
            return false;

        FullyQualifiedNameNode targetName;

        if ( ! ParseColumnReference( out targetName ) )
            return false;

        statement.TargetName = targetName;

        // The node ends at the last token of the target name.
        statement.EndOffset = Token.EndOffset;

        return true;
    }
}
