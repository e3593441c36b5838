/*
 * Turns tokenized SQL Server CREATE-style statements into syntax tree nodes by recursive descent
 * over a single lookahead token. Each method builds its result node at the lookahead's text range
 * before consuming anything. It then fills node fields as clauses are recognized and returns false
 * at the first unexpected token, without restoring the position. Methods peek with
 * GetLookAheadTokenKind or AheadIsTokenSequence and consume with Advance or TryConsumeToken.
 * Keyword sets are tested through lookup tables indexed by token id, where a nonzero entry accepts
 * the token. Lists parse a first item and then loop while a comma is ahead, and on success each
 * method closes its node with Token.EndOffset.
 */
using System.Collections.Generic;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    #region Create Database Statement

    /// <summary>
    /// Parses what follows the CREATE DATABASE keywords. No keyword is skipped here, so the
    /// lookahead must already be the database name. The optional clauses are tried in a fixed
    /// order: CONTAINMENT, ON, COLLATE, WITH. A clause found out of that order is not an error;
    /// parsing returns true and leaves its tokens for the caller.
    /// </summary>
    private bool ParseCreateDatabase(out ExecuteStatement createDatabaseStatement)
    {
        // The node is created before any check, so the out parameter holds a node even when false
        // is returned; its span starts at the name token.
        createDatabaseStatement = new ExecuteStatement(LookAheadToken.TextRange);
        TokenId tokenId;

        // Database name
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode dbName))
        {
            return false;
        }

        createDatabaseStatement.Source = dbName;

        // [ CONTAINMENT = { NONE | PARTIAL } ]
        if (GetLookAheadTokenKind() == TokenId.Containment)
        {
            Advance();  // Containment

            // CONTAINMENT must be followed by '='; a missing sign fails the whole statement rather
            // than skipping the clause.
            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            // ContainmentValueTokens is indexed by the lookahead's token id, and any nonzero entry
            // accepts the value. The value is consumed but not stored on the node, so only its
            // presence is checked.
            if (ContainmentValueTokens[(int)LookAheadToken.Id] != 0)
            {
                Advance();
            }
            else
            {
                return false;
            }
        }

        // [ ON  
        //     [ PRIMARY ] [ <filespec> [ ,...n ] ]  
        //     [ <filegroup> [ ,...n ] ] 
        //     [ LOG ON { <filespec> [ ,...n ] } ] 
        // ]  
        if (GetLookAheadTokenKind() == TokenId.On)
        {
            Advance();  // ON

            // PRIMARY takes no operands and is recorded only as a flag, through
            // SetRecompile(true).
            if (GetLookAheadTokenKind() == TokenId.Primary)
            {
                Advance();
                createDatabaseStatement.SetRecompile(true);
            }

            // The primary file list is parsed only when a parenthesis follows. ON followed
            // directly by a comma or by LOG skips it.
            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                // Parse <filespec> [ ,...n ]
                if (!ParseFileSpec(out SizeSpecification fileSpec))
                {
                    return false;
                }

                // Primary file specs go to Clauses, filegroups to Arguments and log file specs to
                // OptionClauses, so each list can be read back separately.
                createDatabaseStatement.Clauses.Add(fileSpec);

                // Both a comma and an open parenthesis are required. In ON (NAME = a), (NAME = b),
                // FILEGROUP g (...) the loop takes b, then stops at the comma before FILEGROUP,
                // which the branch below consumes.
                while (AheadIsTokenSequence(TokenId.Comma, TokenId.OpenParen))
                {
                    Advance();  // ,

                    if (!ParseFileSpec(out fileSpec))
                    {
                        return false;
                    }

                    createDatabaseStatement.Clauses.Add(fileSpec);
                }
            }

            // The token after the file list chooses between the filegroup/log path and FOR. The
            // FOR path is therefore reached only when neither a comma nor LOG follows the file
            // list.
            tokenId = GetLookAheadTokenKind();

            if (tokenId == TokenId.Comma || tokenId == TokenId.Log)
            {
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    // This is the comma the file loop left in place. ParseFileGroupDefinition then
                    // skips the filegroup keyword itself.
                    Advance();    // ,

                    // Parse <filegroup> [ ,...n ]
                    if (!ParseFileGroupDefinition(out InPredicate2 fileGroup))
                    {
                        return false;
                    }

                    createDatabaseStatement.Arguments.Add(fileGroup);

                    // At this point any comma means another filegroup. ParseFileGroupDefinition's
                    // own loop stops before such commas because it demands an open parenthesis
                    // after them.
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();  // ,

                        if (!ParseFileGroupDefinition(out fileGroup))
                        {
                            return false;
                        }

                        createDatabaseStatement.Arguments.Add(fileGroup);
                    }
                }

                // LOG ON is accepted either right after the file list or after the filegroups;
                // both paths converge here.
                if (GetLookAheadTokenKind() == TokenId.Log)
                {
                    Advance(); // LOG 

                    // ON  
                    if (!TryConsumeToken(TokenId.On))
                    {
                        return false;
                    }

                    // { <filespec> }  
                    if (!ParseFileSpec(out SizeSpecification logSpec))
                    {
                        return false;
                    }

                    createDatabaseStatement.OptionClauses.Add(logSpec);

                    // [ ,...n ]  
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseFileSpec(out logSpec))
                        {
                            return false;
                        }

                        createDatabaseStatement.OptionClauses.Add(logSpec);
                    }
                }
            }
            else if (GetLookAheadTokenKind() == TokenId.For)
            {
                Advance();  // FOR

                tokenId = GetLookAheadTokenKind();

                // Only ATTACH and ATTACH_REBUILD_LOG are allowed after FOR; any other token fails
                // the statement.
                switch (tokenId)
                {
                    // ATTACH is recorded through SetDirectCall(true) and ATTACH_REBUILD_LOG
                    // through SetEncrypted(true); the flag that is set is how the node tells the
                    // two forms apart.
                    case TokenId.Attach:
                        Advance();  // ATTACH
                        createDatabaseStatement.SetDirectCall(true);
                        break;
                    case TokenId.Attach_Rebuild_Log:
                        Advance();  // ATTACH_REBUILD_LOG
                        createDatabaseStatement.SetEncrypted(true);
                        break;
                    default:
                        return false;
                }
            }
        }

        // [ COLLATE collation_name ] 
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            // The collation name is read as a single identifier and stored in ProcedureName.
            Advance();

            // Parse collation_name
            if (!ParseIdentifier2(out SimpleName collateName))
            {
                return false;
            }

            createDatabaseStatement.ProcedureName = collateName;
        }

        // [ WITH <option> [ ,...n ] ]
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            // WITH is followed directly by options, with no parentheses around them. Each parsed
            // option is appended to Hints in source order.
            Advance();

            // Parse <option>
            if (!ParseDatabaseOption(out CreateDatabaseOptions option))
            {
                return false;
            }

            createDatabaseStatement.Hints.Add(option);

            // [ ,...n ] 
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseDatabaseOption(out option))
                {
                    return false;
                }

                createDatabaseStatement.Hints.Add(option);
            }
        }

        // The span is closed only here, after the last optional clause, so it covers every token
        // consumed; the early returns do not set EndOffset.
        createDatabaseStatement.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Create Database Statement

    #region FileGroup

    /// <summary>
    /// Parses one filegroup entry: a leading keyword, a name, an optional CONTAINS or DEFAULT
    /// qualifier, then one or more file specs stored in Values. The qualifier is consumed but not
    /// recorded on the node.
    /// </summary>
    private bool ParseFileGroupDefinition(out InPredicate2 fileGroup)
    {
        fileGroup = new InPredicate2(LookAheadToken.TextRange);

        // FileGroup
        Advance();

        // The keyword before the name is skipped without testing its kind, so the caller must
        // already have seen the filegroup keyword at the lookahead.
        if (!ParseIdentifier2(out SimpleName filegroupName))
        {
            return false;
        }

        fileGroup.Operand = filegroupName;

        // [ CONTAINS { FILESTREAM [ DEFAULT ] | MEMORY_OPTIMIZED_DATA } | DEFAULT ]
        switch (GetLookAheadTokenKind())
        {
            // The switch has no default case, so a token other than CONTAINS or DEFAULT means no
            // qualifier and parsing moves on to the file spec. After CONTAINS, however, only
            // FILESTREAM (optionally with DEFAULT) or MEMORY_OPTIMIZED_DATA is accepted.
            case TokenId.Contains:
                {
                    Advance();

                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Filestream:
                            Advance();

                            if (GetLookAheadTokenKind() == TokenId.Default)
                            {
                                Advance();
                            }
                            break;
                        case TokenId.Memory_Optimized_Data:
                            Advance();
                            break;
                        default:
                            return false;
                    }
                    break;
                }
            case TokenId.Default:
                {
                    Advance();
                    break;
                }
        }

        // At least one file spec is required, so a filegroup with a name but no file fails.
        if (!ParseFileSpec(out SizeSpecification file))
        {
            return false;
        }

        fileGroup.Values.Add(file);

        // A comma plus an open parenthesis continues the file list. A comma followed by anything
        // else is left for ParseCreateDatabase, which reads it as the start of the next filegroup.
        while (AheadIsTokenSequence(TokenId.Comma, TokenId.OpenParen))
        {
            Advance();

            if (!ParseFileSpec(out file))
            {
                return false;
            }

            fileGroup.Values.Add(file);
        }

        fileGroup.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion FileGroup

    #region Create Symmetric Key

    /// <summary>
    /// Skips one keyword, then reads a possibly multi-part name, the mandatory AS and one
    /// expression from ParseOrExpression. The name and the expression are stored in the pair node.
    /// </summary>
    private bool ParseCreateDefault(out IdentifierExpressionPair symmetricKey)
    {
        symmetricKey = new IdentifierExpressionPair(LookAheadToken.TextRange);

        // The keyword at the lookahead is skipped without checking its kind; the node's span
        // therefore starts at that keyword.
        Advance();

        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode name))
        {
            return false;
        }

        symmetricKey.Identifier = name;

        if (!TryConsumeToken(TokenId.As))
        {
            return false;
        }

        if (!ParseOrExpression(out SqlExpression expression))
        {
            return false;
        }

        symmetricKey.Expression = expression;
        symmetricKey.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Create Symmetric Key

    #region Create Endpoint

    /// <summary>
    /// Parses an endpoint whose optional clauses must appear in the order AUTHORIZATION, STATE, AS
    /// TCP, FOR. A clause out of that order is not an error here: parsing stops, returns true and
    /// leaves the remaining tokens for the caller.
    /// </summary>
    private bool ParseCreateEndpoint(out TableSourceClause endpoint)
    {
        endpoint = new TableSourceClause(LookAheadToken.TextRange);

        Advance();

        if (!ParseIdentifier2(out SimpleName name))
        {
            return false;
        }

        endpoint.First = name;

        // [ AUTHORIZATION login ]
        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();

            if (!ParseIdentifier2(out SimpleName owner))
            {
                return false;
            }

            endpoint.Second = owner;
        }

        // [ STATE = { STARTED | STOPPED | DISABLED } ]
        if (GetLookAheadTokenKind() == TokenId.State)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }

            // EndpointStateTokens is a lookup indexed by token id. A nonzero entry accepts the
            // state value, which is consumed without being stored.
            if (EndpointStateTokens[(int)LookAheadToken.Id] != 0)
            {
                Advance();
            }
            else
            {
                return false;
            }
        }

        // AS TCP ( <protocol_specific_arguments> )
        if (GetLookAheadTokenKind() == TokenId.As)
        {
            // After AS only TCP is accepted. Its argument list is parsed by ParseProtocolOptions
            // and kept in JoinType.
            Advance();

            if (!TryConsumeToken(TokenId.Tcp))
            {
                return false;
            }

            if (!ParseProtocolOptions(out QueryExpression3 protocolOptions))
            {
                return false;
            }

            endpoint.JoinType = protocolOptions;
        }

        // FOR { TSQL | SERVICE_BROKER | DATABASE_MIRRORING }
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            Advance();

            // The FOR target decides which field is filled: Condition for service broker options,
            // Options for mirroring options, and nothing for TSQL.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Service_Broker:
                    {
                        Advance();

                        if (!ParseServiceBrokerOptions(out ListNode3 serviceBrokerOptions))
                        {
                            return false;
                        }

                        endpoint.Condition = serviceBrokerOptions;
                        break;
                    }
                case TokenId.Database_Mirroring:
                    {
                        Advance();

                        if (!ParseDatabaseMirroringOptions(out ItemListNode14 mirroringOptions))
                        {
                            return false;
                        }

                        endpoint.Options = mirroringOptions;
                        break;
                    }
                // TSQL takes no further arguments, so only the keyword is consumed.
                case TokenId.Tsql:
                    {
                        Advance();
                        break;
                    }
                default:
                    return false;
            }
        }

        endpoint.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Create Endpoint

    #region Create External Data Source Option

    /// <summary>
    /// Parses a single external data source option; separators between options are handled by the
    /// caller. Each kind writes a different field (LeadingItem, Conditions, Target, Body, Tail), so
    /// the field that is set identifies which option was read. Any other leading token fails.
    /// </summary>
    private bool ParseExternalDataSourceOption(out ConditionListNode externalDataOption)
    {
        externalDataOption = new ConditionListNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Location:
                {
                    Advance();

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    // LOCATION accepts only a quoted string literal, not an identifier or an
                    // expression.
                    if (!ParseStringLiteral(out QuotedStringLiteral location))
                    {
                        return false;
                    }

                    externalDataOption.LeadingItem = location;
                    break;
                }
            case TokenId.Connection_Options:
                {
                    Advance();

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    if (!ParseStringLiteral(out QuotedStringLiteral connectionOption))
                    {
                        return false;
                    }

                    externalDataOption.Conditions.Add(connectionOption);

                    // After the first literal, every comma must be followed by another string
                    // literal. For example, CONNECTION_OPTIONS = 'a', 'b' yields two entries in
                    // Conditions.
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseStringLiteral(out connectionOption))
                        {
                            return false;
                        }

                        externalDataOption.Conditions.Add(connectionOption);
                    }
                    break;
                }
            case TokenId.Credential:
                {
                    Advance();

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    if (!ParseIdentifier2(out SimpleName credential))
                    {
                        return false;
                    }

                    externalDataOption.Target = credential;
                    break;
                }
            case TokenId.Pushdown:
                {
                    Advance();

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    // PUSHDOWN takes ON or OFF through ParseOnOffOption and keeps the result in
                    // Body.
                    if (!ParseOnOffOption(out OnOffOptionNode pushdown))
                    {
                        return false;
                    }

                    externalDataOption.Body = pushdown;
                    break;
                }
            case TokenId.Type:
                {
                    Advance();

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    // TYPE takes a bare identifier rather than a string literal.
                    if (!ParseIdentifier2(out SimpleName type))
                    {
                        return false;
                    }

                    externalDataOption.Tail = type;
                    break;
                }
            default:
                return false;
        }

        externalDataOption.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Create External Data Source Option

    #region Create External File Format Option

    /// <summary>
    /// Parses one external file format option, and any other leading token fails. FORMAT_OPTIONS
    /// takes a parenthesized list with no equals sign, whereas DATA_COMPRESSION and FORMAT_TYPE
    /// require '='. Each kind fills a different field: Items, Expression or Header.
    /// </summary>
    private bool ParseExternalFileFormatOption(out ItemWithOptionsNode fileFormatOption)
    {
        fileFormatOption = new ItemWithOptionsNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Format_Options:
                {
                    Advance();

                    if (!TryConsumeToken(TokenId.OpenParen))
                    {
                        return false;
                    }

                    // Sub-options are read with ParseBulkInsertOption and kept in order in Items;
                    // at least one is required before the closing parenthesis.
                    if (!ParseBulkInsertOption(out ColumnDefinitionNode6 formatOption))
                    {
                        return false;
                    }

                    fileFormatOption.Items.Add(formatOption);

                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseBulkInsertOption(out formatOption))
                        {
                            return false;
                        }

                        fileFormatOption.Items.Add(formatOption);
                    }

                    // A missing closing parenthesis fails the option even after all items have
                    // parsed.
                    if (!TryConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                    break;
                }
            case TokenId.Data_Compression:
                {
                    Advance();

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    // DATA_COMPRESSION takes a string literal, while FORMAT_TYPE below takes an
                    // identifier.
                    if (!ParseStringLiteral(out QuotedStringLiteral compression))
                    {
                        return false;
                    }

                    fileFormatOption.Expression = compression;
                    break;
                }
            case TokenId.Format_Type:
                {
                    Advance();

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    if (!ParseIdentifier2(out SimpleName formatType))
                    {
                        return false;
                    }

                    fileFormatOption.Header = formatType;
                    break;
                }
            default:
                return false;
        }

        fileFormatOption.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Create External File Format Option

    #region Create External Language

    /// <summary>
    /// Builds a CreateExternalLanguageStatement. It skips one keyword and reads the name and an
    /// optional AUTHORIZATION owner. It then requires FROM followed by one or more comma-separated
    /// file option groups, collected in Items.
    /// </summary>
    private bool ParseCreateExternalLanguage(out CreateExternalLanguageStatement externalLanguage)
    {
        externalLanguage = new CreateExternalLanguageStatement(LookAheadToken.TextRange);

        Advance();

        if (!ParseIdentifier2(out SimpleName name))
        {
            return false;
        }

        externalLanguage.First = name;

        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();

            if (!ParseIdentifier2(out SimpleName owner))
            {
                return false;
            }

            externalLanguage.Second = owner;
        }

        // FROM is mandatory, so a name with an owner but no file options fails.
        if (!TryConsumeToken(TokenId.From))
        {
            return false;
        }

        if (!ParseExternalFileOptions(out ItemListNode8 fileOptions))
        {
            return false;
        }

        externalLanguage.Items.Add(fileOptions);

        // Each comma starts another option group, and the list ends at the first non-comma token.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseExternalFileOptions(out fileOptions))
            {
                return false;
            }

            externalLanguage.Items.Add(fileOptions);
        }

        externalLanguage.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Create External Language

    #region Create Resource Pool

    /// <summary>
    /// Builds a ListStatementNode2 for a resource pool. It skips one keyword, requires POOL, then a
    /// pool name or DEFAULT. An optional WITH list of parameters, which must be parenthesized,
    /// follows and goes into Items.
    /// </summary>
    private bool ParseCreateExternalResourcePool(out ListStatementNode2 resourcePool)
    {
        resourcePool = new ListStatementNode2(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Pool))
        {
            return false;
        }

        // { pool_name | DEFAULT }
        if (AheadIsIdentifier())
        {
            // An identifier is tried before DEFAULT. A named pool sets Target, while the DEFAULT
            // branch only consumes the keyword and leaves Target unassigned, which is how the two
            // cases differ on the node.
            if (!ParseIdentifier2(out SimpleName poolName))
            {
                return false;
            }

            resourcePool.Target = poolName;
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
            // With neither a name nor DEFAULT ahead the pool target is missing, so the statement
            // fails.
            return false;
        }

        // [ WITH ( <parameter> [ ,...n ] ) ]
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();

            // Unlike the WITH clause of ParseCreateDatabase, this list must be enclosed in
            // parentheses, and both are required.
            if (!TryConsumeToken(TokenId.OpenParen))
            {
                return false;
            }

            if (!ParseResourcePoolParameter(out ResourcePoolItemNode2 parameter))
            {
                return false;
            }

            resourcePool.Items.Add(parameter);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseResourcePoolParameter(out parameter))
                {
                    return false;
                }

                resourcePool.Items.Add(parameter);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        resourcePool.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Create Resource Pool

    #region Create External Table Statement

    /// <summary>
    /// Parses an external table: it skips the keyword, then reads the name, a parenthesized column
    /// list, a mandatory option block and an optional AS select. The create type starts as Standard
    /// and changes to Select only after a select body has parsed.
    /// </summary>
    private bool ParseCreateExternalTable(out CreateExternalTableStatement createExternalTableStatement)
    {
        createExternalTableStatement = new CreateExternalTableStatement(LookAheadToken.TextRange);

        // Table
        Advance();

        createExternalTableStatement.SetCreateType(CreateExternalTableType.Standard);

        // TableName
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode tableName))
        {
            return false;
        }

        createExternalTableStatement.TableName = tableName;

        // The columns must be parenthesized, and at least one column definition is required.
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        // Column definitions
        if (!ParseColumnDefinition(out ColumnDefinitionNode7 column))
        {
            return false;
        }

        createExternalTableStatement.Columns.Add(column);

        // { ,...Next }
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (!ParseColumnDefinition(out column))
            {
                return false;
            }

            createExternalTableStatement.Columns.Add(column);
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // WITH
        if (!ParseExternalTableOptions(out ItemListNode10 tableOptions))
        {
            return false;
        }

        // The option block is not optional here: ParseExternalTableOptions must succeed, so a
        // table without it fails.
        createExternalTableStatement.Options = tableOptions;

        // [ AS <select_statement> ]
        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();

            // <select_statement>
            if (!ParseSelectStatementBody(out SelectStatement selectStatement))
            {
                return false;
            }

            createExternalTableStatement.TableOptions = selectStatement;
            // The type is set only after the select body has parsed, so on success a Select type
            // always comes with TableOptions holding the parsed SelectStatement.
            createExternalTableStatement.SetCreateType(CreateExternalTableType.Select);
        }

        createExternalTableStatement.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Create External Table Statement

    #region Create User

    /// <summary>
    /// Parses a user definition after its keyword: a name, then an optional FROM source and an
    /// optional AUTHORIZATION owner, in that order.
    /// </summary>
    private bool ParseCreateFullTextStoplist(out ConditionalStatement5 createUser)
    {
        createUser = new ConditionalStatement5(LookAheadToken.TextRange);

        Advance();

        if (!ParseIdentifier2(out SimpleName userName))
        {
            return false;
        }

        createUser.First = userName;

        // [ FROM source ]
        if (GetLookAheadTokenKind() == TokenId.From)
        {
            Advance();

            // FROM SYSTEM must be followed by SYSNAME. This form stores nothing, so Second stays
            // unassigned.
            if (GetLookAheadTokenKind() == TokenId.System)
            {
                Advance();

                if (!TryConsumeToken(TokenId.Sysname))
                {
                    return false;
                }
            }
            else if (UserSourceStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
            {
                // A source starts either with a token accepted by the UserSourceStartTokens lookup
                // or with an identifier, and is read as a multi-part name into Second. Any other
                // token after FROM fails.
                if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode source))
                {
                    return false;
                }

                createUser.Second = source;
            }
            else
            {
                return false;
            }
        }

        // [ AUTHORIZATION owner ]
        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();

            if (!ParseIdentifier2(out SimpleName owner))
            {
                return false;
            }

            createUser.Third = owner;
        }

        createUser.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Create User

    #region Create Application Role

    /// <summary>
    /// Reads a name and an optional parenthesized identifier. No keyword is skipped, so the
    /// lookahead must already be the name. The name goes to Body and the inner identifier to
    /// Fallback.
    /// </summary>
    private bool ParseCreateApplicationRole(out BodyPairNode applicationRole)
    {
        applicationRole = new BodyPairNode(LookAheadToken.TextRange);

        if (!ParseIdentifier2(out SimpleName name))
        {
            return false;
        }

        applicationRole.Body = name;

        // When a parenthesis is present, exactly one identifier and the closing parenthesis are
        // required; empty parentheses fail.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (!ParseIdentifier2(out SimpleName inner))
            {
                return false;
            }

            applicationRole.Fallback = inner;

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        applicationRole.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Create Application Role

    #region Create Login Statement

    /// <summary>
    /// Parses a login after its keyword: a name followed by exactly one of FROM source or WITH
    /// options. Unlike most clauses in this parser, one of them is required, and any other token
    /// fails.
    /// </summary>
    private bool ParseCreateLogin(out CreateStatementNode createLoginStatement)
    {
        createLoginStatement = new CreateStatementNode(LookAheadToken.TextRange);

        Advance();

        // login_name
        if (!ParseIdentifier2(out SimpleName loginName))
        {
            return false;
        }

        createLoginStatement.Name = loginName;

        // { FROM <sources> | WITH <option_list> }
        switch (GetLookAheadTokenKind())
        {
            case TokenId.From:
                {
                    // The source node from ParseLoginSource is stored in Body. FROM and WITH
                    // cannot both appear, because the switch takes only one branch.
                    Advance();

                    if (!ParseLoginSource(out PairedBodyNode fromSource))
                    {
                        return false;
                    }

                    createLoginStatement.Body = fromSource;
                    break;
                }
            case TokenId.With:
                {
                    // Options are parsed by ParseLoginOption, separated by commas, and appended to
                    // Arguments in source order.
                    Advance();

                    if (!ParseLoginOption(out CreateLoginNode loginOption))
                    {
                        return false;
                    }

                    createLoginStatement.Arguments.Add(loginOption);

                    // [ , ... n ]  
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseLoginOption(out loginOption))
                        {
                            return false;
                        }

                        createLoginStatement.Arguments.Add(loginOption);
                    }
                    break;
                }
            default:
                return false;
        }

        createLoginStatement.EndOffset = Token.EndOffset;
        return true;
    }

    // { PASSWORD = { 'password' | hashed_password HASHED } [ MUST_CHANGE ]
    //   | SID = sid  
    //   | DEFAULT_DATABASE = database   
    //   | DEFAULT_LANGUAGE = language   
    //   | CHECK_EXPIRATION = { ON | OFF }   
    //   | CHECK_POLICY = { ON | OFF }   
    //   | CREDENTIAL = credential_name  
    // }  
    private bool ParseLoginOption(out CreateLoginNode loginOption)
    {
        // The login type is set right after the option keyword and before '=' is checked, so even
        // a partly parsed option carries its kind. Each kind stores its value in its own field.
        loginOption = new CreateLoginNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Password:
                {
                    Advance();
                    loginOption.SetLoginType(CreateLoginType.Password);

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    TokenId tokenId = GetLookAheadTokenKind();

                    // A hex literal is taken as an already hashed password and must be followed by
                    // HASHED; a string literal is a plain password. Hashed values go to
                    // ValueExpression and plain ones to SourceNode, so readers tell them apart by
                    // which field is set.
                    if (tokenId == TokenId.HexIntegerLiteral)
                    {
                        if (!ParseStringLiteral(out NamedNode3 hashedPassword))
                        {
                            return false;
                        }

                        loginOption.ValueExpression = hashedPassword;

                        if (!TryConsumeToken(TokenId.Hashed))
                        {
                            return false;
                        }
                    }
                    else if (tokenId == TokenId.StringLiteral)
                    {
                        if (!ParseStringLiteral(out QuotedStringLiteral password))
                        {
                            return false;
                        }

                        loginOption.SourceNode = password;
                    }
                    else
                    {
                        return false;
                    }

                    // MUST_CHANGE is allowed after either password form and is recorded through
                    // SetIsEnabled(true).
                    if (GetLookAheadTokenKind() == TokenId.Must_Change)
                    {
                        Advance();
                        loginOption.SetIsEnabled(true);
                    }
                    break;
                }
            case TokenId.Sid:
                {
                    Advance();
                    loginOption.SetLoginType(CreateLoginType.Sid);

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    // SID, DEFAULT_DATABASE and DEFAULT_LANGUAGE accept any expression through
                    // ParseOrExpression, whereas the same names under Windows options accept only
                    // identifiers.
                    if (!ParseOrExpression(out SqlExpression sid))
                    {
                        return false;
                    }

                    loginOption.TertiaryOption = sid;
                    break;
                }
            case TokenId.Default_Database:
                {
                    Advance();
                    loginOption.SetLoginType(CreateLoginType.DefaultDatabase);

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    if (!ParseOrExpression(out SqlExpression database))
                    {
                        return false;
                    }

                    loginOption.PrimaryOption = database;
                    break;
                }
            case TokenId.Default_Language:
                {
                    Advance();
                    loginOption.SetLoginType(CreateLoginType.DefaultLanguage);

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    if (!ParseOrExpression(out SqlExpression language))
                    {
                        return false;
                    }

                    loginOption.SecondaryOption = language;
                    break;
                }
            // CHECK_EXPIRATION and CHECK_POLICY both read ON or OFF but are stored in different
            // fields, FirstSpec and SecondSpec.
            case TokenId.Check_Expiration:
                {
                    Advance();
                    loginOption.SetLoginType(CreateLoginType.CheckExpiration);

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    if (!ParseOnOffOption(out OnOffOptionNode checkExpiration))
                    {
                        return false;
                    }

                    loginOption.FirstSpec = checkExpiration;
                    break;
                }
            case TokenId.Check_Policy:
                {
                    Advance();
                    loginOption.SetLoginType(CreateLoginType.CheckPolicy);

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    if (!ParseOnOffOption(out OnOffOptionNode checkPolicy))
                    {
                        return false;
                    }

                    loginOption.SecondSpec = checkPolicy;
                    break;
                }
            case TokenId.Credential:
                {
                    Advance();
                    loginOption.SetLoginType(CreateLoginType.Credential);

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    if (!ParseIdentifier2(out SimpleName credential))
                    {
                        return false;
                    }

                    loginOption.NameExpression = credential;
                    break;
                }
            default:
                return false;
        }

        loginOption.EndOffset = Token.EndOffset;
        return true;
    }

    // { WINDOWS [ WITH <windows_options> [ ,... ] ]
    //   | CERTIFICATE certname  
    //   | ASYMMETRIC KEY asym_key_name  
    // }
    private bool ParseLoginSource(out PairedBodyNode loginSource)
    {
        // Reads one source per call: a certificate name goes to ElseBody, an asymmetric key name
        // to ThenBody and Windows options to Clauses.
        loginSource = new PairedBodyNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Certificate:
                {
                    Advance();

                    if (!ParseIdentifier2(out SimpleName certificateName))
                    {
                        return false;
                    }

                    loginSource.ElseBody = certificateName;
                    break;
                }
            case TokenId.Asymmetric:
                {
                    Advance();

                    // ASYMMETRIC must be followed by KEY before the key name.
                    if (!TryConsumeToken(TokenId.Key))
                    {
                        return false;
                    }

                    if (!ParseIdentifier2(out SimpleName keyName))
                    {
                        return false;
                    }

                    loginSource.ThenBody = keyName;
                    break;
                }
            case TokenId.Windows:
                {
                    Advance();

                    // WINDOWS on its own is valid and leaves Clauses empty; options are parsed
                    // only when WITH follows.
                    if (GetLookAheadTokenKind() == TokenId.With)
                    {
                        Advance();

                        if (!ParseWindowsLoginOption(out WindowsLoginOptionNode windowsOption))
                        {
                            return false;
                        }

                        loginSource.Clauses.Add(windowsOption);

                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();

                            if (!ParseWindowsLoginOption(out windowsOption))
                            {
                                return false;
                            }

                            loginSource.Clauses.Add(windowsOption);
                        }
                    }
                    break;
                }
            default:
                return false;
        }

        loginSource.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseWindowsLoginOption(out WindowsLoginOptionNode windowsOption)
    {
        // Accepts only DEFAULT_DATABASE and DEFAULT_LANGUAGE. Each takes '=' and a single
        // identifier, stored in PrimaryOption or SecondaryOption respectively.
        windowsOption = new WindowsLoginOptionNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Default_Database:
                {
                    Advance();
                    windowsOption.SetOptionType(CreateLoginWindowsOptionType.DefaultDatabase);

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    if (!ParseIdentifier2(out SimpleName database))
                    {
                        return false;
                    }

                    windowsOption.PrimaryOption = database;
                    break;
                }
            case TokenId.Default_Language:
                {
                    Advance();
                    windowsOption.SetOptionType(CreateLoginWindowsOptionType.DefaultLanguage);

                    if (!TryConsumeToken(TokenId.Equality))
                    {
                        return false;
                    }

                    if (!ParseIdentifier2(out SimpleName language))
                    {
                        return false;
                    }

                    windowsOption.SecondaryOption = language;
                    break;
                }
            default:
                return false;
        }

        windowsOption.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Create Login Statement

    #region Create Procedure Statement

    /// <summary>
    /// Builds a CreateProcedureStatement. It reads the procedure keyword, a name, an optional
    /// ;number, optional parameters, optional WITH options, an optional FOR REPLICATION and the
    /// mandatory AS. It then chooses a body by looking ahead.
    /// </summary>
    private bool ParseCreateProcedure(out CreateProcedureStatement createProcedureStatement)
    {
        createProcedureStatement = new CreateProcedureStatement(LookAheadToken.TextRange);

        // PROC | PROCEDURE
        if (ProcedureKeywordTokens[(int)LookAheadToken.Id] != 0)
        {
            Advance();
        }
        else
        {
            // A zero entry in ProcedureKeywordTokens for the lookahead's id rejects the keyword.
            return false;
        }

        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode procedureName))
        {
            return false;
        }

        createProcedureStatement.ProcedureName = procedureName;

        // [;number] 
        if (GetLookAheadTokenKind() == TokenId.Semicolon)
        {
            Advance();  // ;

            // The number after the semicolon is read by ParseKeyword and kept in Parameters,
            // separate from ProcedureParameters.
            if (!ParseKeyword(out NumericLiteral number))
            {
                return false;
            }

            createProcedureStatement.Parameters = number;
        }

        // [ @parameter ... [ ,...n ] ] or ( @parameter ... [ ,...n ] )
        switch (GetLookAheadTokenKind())
        {
            // Parameters may appear bare, starting with a local variable, or inside parentheses.
            // Any other token means there are none, which is valid. Both forms add to
            // ProcedureParameters in order.
            case TokenId.LocalVar:
                {
                    if (!ParseParameterDefinition(out OptionFlagsNode parameter))
                    {
                        return false;
                    }

                    createProcedureStatement.ProcedureParameters.Add(parameter);

                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseParameterDefinition(out parameter))
                        {
                            return false;
                        }

                        createProcedureStatement.ProcedureParameters.Add(parameter);
                    }
                    break;
                }
            case TokenId.OpenParen:
                {
                    // Inside parentheses at least one parameter is required, so empty parentheses
                    // fail.
                    Advance();

                    if (!ParseParameterDefinition(out OptionFlagsNode parameter))
                    {
                        return false;
                    }

                    createProcedureStatement.ProcedureParameters.Add(parameter);

                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();

                        if (!ParseParameterDefinition(out parameter))
                        {
                            return false;
                        }

                        createProcedureStatement.ProcedureParameters.Add(parameter);
                    }

                    if (!TryConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                    break;
                }
        }

        // [ WITH <procedure_option> [ ,...n ] ] 
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            // WITH is not consumed here; ParseProcedureOptions receives it at the lookahead.
            if (!ParseProcedureOptions(out OptionListNode2 procedureOptions))
            {
                return false;
            }

            createProcedureStatement.Options = procedureOptions;
        }

        // [ FOR REPLICATION ]  
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Replication))
            {
                return false;
            }

            // FOR REPLICATION is recorded through SetIsNativelyCompiled(true).
            createProcedureStatement.SetIsNativelyCompiled(true);
        }

        // AS
        if (!TryConsumeToken(TokenId.As))
        {
            // Without AS the statement fails, even though the body after it may be empty.
            return false;
        }

        // These three tests only peek, so all of them see the token right after AS; they must run
        // before any body is parsed.
        bool isAtomicBlock = AheadIsTokenSequence(TokenId.Begin, TokenId.Atomic);
        // BEGIN followed by TRAN or TRANSACTION starts a transaction statement rather than a
        // block, so it is excluded here. For BEGIN ATOMIC this test is also true, which is why the
        // atomic case is checked first below.
        bool isBeginBlock = AheadIsTokenSequence(TokenId.Begin) && !AheadSecondIsAnyOf(new[] { TokenId.Tran, TokenId.Transaction });
        // A lone semicolon counts as an empty body only when HasNoTrailingStatement holds.
        bool isEmptyBody = AheadIsTokenSequence(TokenId.Semicolon) && HasNoTrailingStatement();

        // If none of these conditions hold, no body is parsed at all, and the method still
        // succeeds with Statements empty.
        if (ProcedureBodyStartTokens[(int)LookAheadToken.Id] != 0 || isAtomicBlock || isBeginBlock || isEmptyBody)
        {
            // Order matters here. BEGIN ATOMIC satisfies both isAtomicBlock and isBeginBlock, so
            // testing isBeginBlock first would parse it as a plain block.
            if (isAtomicBlock)
            {
                // BEGIN ATOMIC ... END
                if (!ParseAtomicBlock(out StatementAndBlockNode atomicBlock))
                {
                    return false;
                }

                createProcedureStatement.Statements.Add(atomicBlock);
            }
            else if (isBeginBlock)
            {
                // BEGIN ... END
                if (!ParseStatementBlock(out StatementBlock3 statementBlock))
                {
                    return false;
                }

                createProcedureStatement.Statements.Add(statementBlock);
            }
            else if (StatementStartTokens[(int)LookAheadToken.Id] != 0 || isEmptyBody)
            {
                if (!ParseStatementBatch(out List<Statement> statements))
                {
                    return false;
                }

                // Statements from a batch are added individually, whereas the block cases add a
                // single block node.
                createProcedureStatement.Statements.AddRange(statements);
            }
            else if (GetLookAheadTokenKind() == TokenId.External)
            {
                // EXTERNAL NAME assembly_name.class_name.method_name
                Advance();

                // EXTERNAL NAME needs exactly three dot-separated identifiers. In EXTERNAL NAME
                // a.b.c, a goes to WithClause, b to ReplicationClause and c to ExecuteClause.
                if (!TryConsumeToken(TokenId.Name))
                {
                    return false;
                }

                if (!ParseIdentifier2(out SimpleName assemblyName))
                {
                    return false;
                }

                createProcedureStatement.WithClause = assemblyName;

                if (!TryConsumeToken(TokenId.Dot))
                {
                    return false;
                }

                if (!ParseIdentifier2(out SimpleName className))
                {
                    return false;
                }

                createProcedureStatement.ReplicationClause = className;

                if (!TryConsumeToken(TokenId.Dot))
                {
                    return false;
                }

                if (!ParseIdentifier2(out SimpleName methodName))
                {
                    return false;
                }

                createProcedureStatement.ExecuteClause = methodName;
            }
            else
            {
                // Reached when ProcedureBodyStartTokens accepted the token but none of the body
                // forms matched.
                return false;
            }
        }

        createProcedureStatement.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Create Procedure Statement

    #region Alter Resource Pool Affinity

    /// <summary>
    /// Builds an AlterResourcePoolAffinityStatement. It skips one keyword, requires POOL and a pool
    /// name, which is stored in Scheduler. An optional WITH list of pool definitions follows and
    /// goes into Entries. The name is always required; there is no DEFAULT branch here.
    /// </summary>
    private bool ParseCreateResourcePool(out AlterResourcePoolAffinityStatement resourcePool)
    {
        resourcePool = new AlterResourcePoolAffinityStatement(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Pool))
        {
            return false;
        }

        if (!ParseIdentifier2(out SimpleName poolName))
        {
            return false;
        }

        resourcePool.Scheduler = poolName;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();

            // The definition list must be parenthesized and must contain at least one definition.
            if (!TryConsumeToken(TokenId.OpenParen))
            {
                return false;
            }

            if (!ParseResourcePoolDefinition(out ResourcePoolDefinition definition))
            {
                return false;
            }

            resourcePool.Entries.Add(definition);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseResourcePoolDefinition(out definition))
                {
                    return false;
                }

                resourcePool.Entries.Add(definition);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        resourcePool.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Alter Resource Pool Affinity

    #region Create Service

    /// <summary>
    /// Reads a keyword, a service name into ThenStatement and an optional AUTHORIZATION owner into
    /// ElseStatement. Parsing stops there, and any further clauses are left for the caller.
    /// </summary>
    private bool ParseCreateRole(out TwoBranchStatement service)
    {
        service = new TwoBranchStatement(LookAheadToken.TextRange);

        Advance();

        if (!ParseIdentifier2(out SimpleName name))
        {
            return false;
        }

        service.ThenStatement = name;

        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();

            if (!ParseIdentifier2(out SimpleName owner))
            {
                return false;
            }

            service.ElseStatement = owner;
        }

        service.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Create Service

    #region Alter Symmetric Key

    /// <summary>
    /// Follows the same steps as ParseCreateDefault but builds an AssignmentNode7. It skips a
    /// keyword, reads a multi-part Name, requires AS and stores an expression in Argument.
    /// </summary>
    private bool ParseCreateRule(out AssignmentNode7 symmetricKey)
    {
        symmetricKey = new AssignmentNode7(LookAheadToken.TextRange);

        Advance();

        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode name))
        {
            return false;
        }

        symmetricKey.Name = name;

        if (!TryConsumeToken(TokenId.As))
        {
            return false;
        }

        if (!ParseOrExpression(out SqlExpression argument))
        {
            return false;
        }

        symmetricKey.Argument = argument;
        symmetricKey.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Alter Symmetric Key

    #region Create Schema Statement

    /// <summary>
    /// Parses a schema given either as a name with an optional AUTHORIZATION owner or as
    /// AUTHORIZATION alone. Any number of nested CREATE elements follow.
    /// </summary>
    private bool ParseCreateSchema(out ValueListNode createSchemaStatement)
    {
        createSchemaStatement = new ValueListNode(LookAheadToken.TextRange);

        // Schema
        Advance();

        // { schema_name [ AUTHORIZATION owner_name ] | AUTHORIZATION owner_name }
        if (AheadIsIdentifier())
        {
            // The name is tested first. A schema given only by its owner leaves Left unassigned
            // and sets only Right.
            if (!ParseIdentifier2(out SimpleName schemaName))
            {
                return false;
            }

            createSchemaStatement.Left = schemaName;

            if (GetLookAheadTokenKind() == TokenId.Authorization)
            {
                Advance();

                if (!ParseIdentifier2(out SimpleName owner))
                {
                    return false;
                }

                createSchemaStatement.Right = owner;
            }
        }
        else if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();

            if (!ParseIdentifier2(out SimpleName owner))
            {
                return false;
            }

            createSchemaStatement.Right = owner;
        }
        else
        {
            return false;
        }

        // [ <schema_element> [ ...n ] ]  
        while (GetLookAheadTokenKind() == TokenId.Create)
        {
            // Each nested element must begin with CREATE, which ParseSchemaElement receives at the
            // lookahead. The loop stops at the first other token and leaves it for the caller.
            if (!ParseSchemaElement(out SchemaElementNode element))
            {
                return false;
            }

            createSchemaStatement.Values.Add(element);
        }

        createSchemaStatement.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Create Schema Statement

    #region Create Sequence Statement

    /// <summary>
    /// Builds a CreateSequenceStatement2. It skips the keyword and reads the name and an optional
    /// AS data type, stored in Options. Any number of sequence options follow and go into
    /// OptionList.
    /// </summary>
    private bool ParseCreateSequence(out CreateSequenceStatement2 createSequenceStatement)
    {
        createSequenceStatement = new CreateSequenceStatement2(LookAheadToken.TextRange);

        Advance(); // Sequence

        // schema_name
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode sequenceName))
        {
            return false;
        }

        createSequenceStatement.SequenceName = sequenceName;

        // [ AS { built_in_integer_type } ]
        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();

            if (!ParseDataType(out DataTypeSpecifier dataType))
            {
                return false;
            }

            createSequenceStatement.Options = dataType;
        }

        // [ START WITH | INCREMENT BY | MINVALUE | MAXVALUE | CYCLE | CACHE ... ]
        while (SequenceOptionStartTokens[(int)LookAheadToken.Id] != 0)
        {
            // The loop runs while SequenceOptionStartTokens accepts the lookahead, so options may
            // repeat and come in any order. Each successful ParseSequenceOption call must consume
            // at least one token, or the loop would not advance.
            if (!ParseSequenceOption(out SequenceOptions sequenceOption))
            {
                return false;
            }

            createSequenceStatement.OptionList.Add(sequenceOption);
        }

        createSequenceStatement.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion Create Sequence Statement
}
