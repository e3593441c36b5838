/*
 * Recursive-descent routines that turn the tokens of T-SQL definition statements into syntax tree
 * nodes, with one bool-returning method per statement or clause. Each method builds its node from
 * the lookahead token's text range before consuming anything. It then fills properties and child
 * lists as sub-parsers succeed, and sets EndOffset from the last consumed token only on success. A
 * false return stops at the first mismatch and leaves the out node partly filled, and callers pass
 * that false straight up without retrying. Lookahead is read through GetLookAheadTokenKind,
 * AheadIsTokenSequence and per-token flag tables indexed by token id, where any non-zero entry
 * means the token is accepted.
 */
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using System.Collections.Generic;

/// <summary>
/// Statement parsing methods covering CREATE DATABASE, file groups, logins, procedures,
/// resource pools, external data sources, external tables, schemas, sequences and endpoints.
/// </summary>
internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    #region CREATE DATABASE

    /// <summary>
    /// Reads the database name straight from the lookahead, so the caller must already have
    /// consumed the keywords before it. The clauses that follow are each optional but must appear
    /// in the fixed order CONTAINMENT, ON, COLLATE, WITH.
    /// </summary>
    private bool ParseCreateDatabase(out ProcedureDefinition2 result)
    {
        var start = LookAheadToken;
        // The node's range starts at the name token, because nothing has been consumed yet at this
        // point.
        result = new ProcedureDefinition2(start.TextRange);

        // Parse database name
        if (!ParseMultipartName(out FullyQualifiedNameNode databaseName))
        {
            return false;
        }
        // Block holds the database name as a multipart name.
        result.Block = databaseName;

        // Optional CONTAINMENT = NONE | PARTIAL
        if (GetLookAheadTokenKind() == TokenId.Containment)
        {
            Advance(); // consume Containment
            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }
            // A containment value is accepted when its entry in ContainmentOptionTokens is
            // non-zero; any other token after "=" fails the whole statement.
            if (ContainmentOptionTokens[(int)LookAheadToken.Id] != 0)
                Advance();
            else
            {
                return false;
            }
        }

        // Optional ON clause
        if (GetLookAheadTokenKind() == TokenId.On)
        {
            Advance(); // consume On

            // Optional PRIMARY
            if (GetLookAheadTokenKind() == TokenId.Primary)
            {
                Advance();
                // PRIMARY is recorded only as the flag set through SetIsEncrypted; no separate
                // node is stored for it.
                result.SetIsEncrypted(true);
            }

            // Optional ( filespec [,...n] )
            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                // Data file specs go into Parameters in source order, and ParseFileSpec is entered
                // with the open parenthesis still as the lookahead.
                if (!ParseFileSpec(out SizeOptionsNode fileSpec))
                {
                    return false;
                }
                result.Parameters.Add(fileSpec);

                // The two-token check leaves a comma that is not followed by "(" for the file
                // group branch below. In ON (a), (b), FILEGROUP g (c) this loop takes (b) and
                // stops before ", FILEGROUP", keeping that comma as the lookahead.
                while (AheadIsTokenSequence(TokenId.Comma, TokenId.OpenParen))
                {
                    Advance(); // consume Comma
                    if (!ParseFileSpec(out SizeOptionsNode nextFileSpec))
                    {
                        return false;
                    }
                    result.Parameters.Add(nextFileSpec);
                }
            }

            // Optional , filegroup [,...n] and LOG ON ( filespec [,...n] ) | FOR ATTACH | FOR ATTACH_REBUILD_LOG
            var tid = GetLookAheadTokenKind();
            // A comma here can only start a file group list, because the loop above has already
            // taken every comma followed by "("; LOG on its own skips straight to the log specs.
            bool isLog = tid == TokenId.Comma || tid == TokenId.Log;

            if (isLog)
            {
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance(); // consume Comma
                    // Each file group is appended to ExecuteClauses. ParseFileGroup consumes its
                    // leading keyword itself, so it relies on FILEGROUP following the comma.
                    if (!ParseFileGroup(out ClauseListNode3 fileGroup))
                    {
                        return false;
                    }
                    result.ExecuteClauses.Add(fileGroup);

                    // Keeps taking ", FILEGROUP ..." entries. ParseFileGroup ends its own spec
                    // loop at a comma not followed by "(", so each such comma comes back here.
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance(); // consume Comma
                        if (!ParseFileGroup(out ClauseListNode3 nextFileGroup))
                        {
                            return false;
                        }
                        result.ExecuteClauses.Add(nextFileGroup);
                    }
                }

                // LOG ON may follow the file groups or come directly after the data specs.
                if (GetLookAheadTokenKind() == TokenId.Log)
                {
                    Advance(); // consume Log
                    if (!TryConsumeToken(TokenId.On))
                    {
                        return false;
                    }
                    if (!ParseFileSpec(out SizeOptionsNode logOnFileSpec))
                    {
                        return false;
                    }
                    // Log file specs are kept apart from the data specs, in OutParameters.
                    result.OutParameters.Add(logOnFileSpec);

                    // This loop uses a one-token comma check, so every comma after a log spec must
                    // begin another file spec.
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance(); // consume Comma
                        if (!ParseFileSpec(out SizeOptionsNode nextLogFileSpec))
                        {
                            return false;
                        }
                        result.OutParameters.Add(nextLogFileSpec);
                    }
                }
            }
            else
            {
                // FOR ATTACH or FOR ATTACH_REBUILD_LOG
                if (GetLookAheadTokenKind() == TokenId.For)
                {
                    Advance(); // consume For
                    var t2 = GetLookAheadTokenKind();
                    switch (t2)
                    {
                        case TokenId.Attach:
                            Advance();
                            // ATTACH and ATTACH_REBUILD_LOG are told apart only by the flag that
                            // is set: SetIsCalledOnNullInput for ATTACH, SetIsForReplication for
                            // ATTACH_REBUILD_LOG.
                            result.SetIsCalledOnNullInput(true);
                            break;
                        case TokenId.Attach_Rebuild_Log:
                            Advance();
                            result.SetIsForReplication(true);
                            break;
                        default:
                            return false;
                    }
                }
            }
        }

        // Optional COLLATE collation_name
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance(); // consume Collate
            if (!ParseIdentifier2(out SimpleName collationName))
            {
                return false;
            }
            // Value holds the collation name, which is parsed as a single identifier.
            result.Value = collationName;
        }

        // Optional WITH <option> [,...n]
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance(); // consume With
            // Database options go into Conditions. The WITH list has no parentheses, so it ends at
            // the first token after an option that is not a comma.
            if (!ParseDatabaseOption(out CreateDatabaseStatement firstOption))
            {
                return false;
            }
            result.Conditions.Add(firstOption);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance(); // consume Comma
                if (!ParseDatabaseOption(out CreateDatabaseStatement nextOption))
                {
                    return false;
                }
                result.Conditions.Add(nextOption);
            }
        }

        // Token is the last consumed token, so EndOffset covers the final clause actually present.
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Stores the file group name in TableSource and its file specs in Clauses. Options between the
    /// name and the specs are checked but not kept.
    /// </summary>
    private bool ParseFileGroup(out ClauseListNode3 result)
    {
        result = new ClauseListNode3(LookAheadToken.TextRange);
        // The lookahead is consumed without checking its kind, so this method must only be called
        // when that token is FILEGROUP.
        Advance(); // consume FILEGROUP

        if (!ParseIdentifier2(out SimpleName fileGroupName))
        {
            return false;
        }
        result.TableSource = fileGroupName;

        // Optional CONTAINS FILESTREAM [DEFAULT] | CONTAINS MEMORY_OPTIMIZED_DATA | DEFAULT
        var tid = GetLookAheadTokenKind();
        bool hasOption = tid == TokenId.Contains || tid == TokenId.Default;

        if (hasOption)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Contains:
                    Advance(); // consume Contains
                    // After CONTAINS, FILESTREAM may be followed by DEFAULT, MEMORY_OPTIMIZED_DATA
                    // stands alone, and any other token fails.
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
                case TokenId.Default:
                    Advance();
                    break;
                default:
                    return false;
            }
        }

        // At least one file spec is required after the name and the options.
        if (!ParseFileSpec(out SizeOptionsNode fileSpec))
        {
            return false;
        }
        result.Clauses.Add(fileSpec);

        // As in the database parser, a comma without "(" ends this list, so the caller can read
        // the next FILEGROUP.
        while (AheadIsTokenSequence(TokenId.Comma, TokenId.OpenParen))
        {
            Advance(); // consume Comma
            if (!ParseFileSpec(out SizeOptionsNode nextFileSpec))
            {
                return false;
            }
            result.Clauses.Add(nextFileSpec);
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region Name AS expression

    /// <summary>
    /// Consumes the leading token without checking it, then reads name AS boolean expression,
    /// storing the multipart name in Identifier and the expression in Expression. The caller must
    /// already have matched that leading token.
    /// </summary>
    private bool ParseCreateDefault(out IdentifierExpressionPair result)
    {
        result = new IdentifierExpressionPair(LookAheadToken.TextRange);
        Advance();

        if (!ParseMultipartName(out FullyQualifiedNameNode name))
        {
            return false;
        }
        result.Identifier = name;

        // AS is mandatory between the name and the expression.
        if (!TryConsumeToken(TokenId.As))
        {
            return false;
        }

        if (!ParseBooleanExpression(out SqlExpression expression))
        {
            return false;
        }
        result.Expression = expression;

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Uses the same grammar as ParseCreateDefault, name AS expression, but fills an AssignmentNode7
    /// with Name and Argument.
    /// </summary>
    private bool ParseCreateRule(out AssignmentNode7 result)
    {
        result = new AssignmentNode7(LookAheadToken.TextRange);
        Advance();

        if (!ParseMultipartName(out FullyQualifiedNameNode name))
        {
            return false;
        }
        result.Name = name;

        if (!TryConsumeToken(TokenId.As))
        {
            return false;
        }

        if (!ParseBooleanExpression(out SqlExpression argument))
        {
            return false;
        }
        result.Argument = argument;

        result.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region ENDPOINT

    /// <summary>
    /// Parses an ENDPOINT definition after consuming its leading keyword without checking it. The
    /// name is followed by optional AUTHORIZATION, STATE, AS TCP and FOR clauses in that fixed
    /// order. A clause out of that order ends parsing early with success and is left for the
    /// caller.
    /// </summary>
    private bool ParseCreateEndpoint(out TableSourceClause result)
    {
        var start = LookAheadToken;
        result = new TableSourceClause(start.TextRange);
        Advance();

        if (!ParseIdentifier2(out SimpleName name))
        {
            return false;
        }
        // First holds the endpoint name and Second holds the optional owner.
        result.First = name;

        // Optional AUTHORIZATION owner_name
        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            if (!ParseIdentifier2(out SimpleName owner))
            {
                return false;
            }
            result.Second = owner;
        }

        // Optional STATE = value
        if (GetLookAheadTokenKind() == TokenId.State)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Equality))
            {
                return false;
            }
            // STATE accepts any token flagged non-zero in StateValueTokens; the value is consumed
            // without being stored.
            if (StateValueTokens[(int)LookAheadToken.Id] != 0)
            {
                Advance();
            }
            else
            {
                return false;
            }
        }

        // Optional AS TCP ( ... )
        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
            // Only TCP is accepted after AS; ParseEndpointProtocol then reads the protocol
            // settings into JoinType.
            if (!TryConsumeToken(TokenId.Tcp))
            {
                return false;
            }
            if (!ParseEndpointProtocol(out QueryExpression3 protocol))
            {
                return false;
            }
            result.JoinType = protocol;
        }

        // Optional FOR SERVICE_BROKER | DATABASE_MIRRORING | TSQL
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            Advance();
            var t = GetLookAheadTokenKind();
            // SERVICE_BROKER options go into Condition and DATABASE_MIRRORING options go into
            // Options. TSQL is handled in the default branch and adds nothing to the node, while
            // any other token after FOR fails.
            switch (t)
            {
                case TokenId.Service_Broker:
                    Advance();
                    if (!ParseServiceBrokerOptions(out ListNode3 serviceBroker))
                    {
                        return false;
                    }
                    result.Condition = serviceBroker;
                    break;
                case TokenId.Database_Mirroring:
                    Advance();
                    if (!ParseMirroringOptions(out ItemListNode14 mirroring))
                    {
                        return false;
                    }
                    result.Options = mirroring;
                    break;
                default:
                    if (t == TokenId.Tsql)
                    {
                        Advance();
                    }
                    else
                    {
                        return false;
                    }
                    break;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region EXTERNAL DATA SOURCE / FILE FORMAT / TABLE / LANGUAGE

    /// <summary>
    /// Parses a single external data source option per call, chosen by its leading keyword. Each
    /// kind fills its own property, so repeated options need separate calls and separate nodes. An
    /// unknown keyword returns false without consuming anything.
    /// </summary>
    private bool ParseExternalDataSourceOption(out ConditionListNode result)
    {
        result = new ConditionListNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Location: // LOCATION = 'location'
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseStringLiteral(out QuotedStringLiteral location))
                {
                    return false;
                }
                result.LeadingItem = location;
                break;

            // CONNECTION_OPTIONS takes one or more quoted strings separated by commas and collects
            // them into Conditions; for example, 'a', 'b' yields two entries.
            case TokenId.Connection_Options: // CONNECTION_OPTIONS = 'option' [,...n]
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseStringLiteral(out QuotedStringLiteral firstOption))
                {
                    return false;
                }
                result.Conditions.Add(firstOption);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseStringLiteral(out QuotedStringLiteral nextOption))
                    {
                        return false;
                    }
                    result.Conditions.Add(nextOption);
                }
                break;

            case TokenId.Credential: // CREDENTIAL = credential_name
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseIdentifier2(out SimpleName credential))
                {
                    return false;
                }
                result.Target = credential;
                break;

            // PUSHDOWN stores its ON/OFF node in Body, and ParseOnOffOption reads the value token
            // after "=".
            case TokenId.Pushdown: // PUSHDOWN = ON | OFF
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseOnOffOption(out OnOffOptionNode pushdown))
                {
                    return false;
                }
                result.Body = pushdown;
                break;

            // TYPE stores an identifier in Tail, while LOCATION goes to LeadingItem and CREDENTIAL
            // goes to Target.
            case TokenId.Type: // TYPE = type
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseIdentifier2(out SimpleName type))
                {
                    return false;
                }
                result.Tail = type;
                break;

            default:
                return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one file format option. FORMAT_OPTIONS nests a parenthesised list handled by the
    /// ColumnDefinitionNode6 overload of ParseFormatOption. DATA_COMPRESSION stores a quoted string
    /// in Expression. FORMAT_TYPE, handled in the default branch, stores an identifier in Header.
    /// </summary>
    private bool ParseFormatOption(out ItemWithOptionsNode result)
    {
        result = new ItemWithOptionsNode(LookAheadToken.TextRange);

        var tid = GetLookAheadTokenKind();
        switch (tid)
        {
            // The inner options go into Items in order. At least one inner option is parsed before
            // the comma loop, and the closing parenthesis is required.
            case TokenId.Format_Options: // FORMAT_OPTIONS ( option [,...n] )
                Advance();
                if (!TryConsumeToken(TokenId.OpenParen))
                {
                    return false;
                }
                if (!ParseFormatOption(out ColumnDefinitionNode6 first))
                {
                    return false;
                }
                result.Items.Add(first);

                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseFormatOption(out ColumnDefinitionNode6 next))
                    {
                        return false;
                    }
                    result.Items.Add(next);
                }

                if (!TryConsumeToken(TokenId.CloseParen))
                {
                    return false;
                }
                break;

            case TokenId.Data_Compression: // DATA_COMPRESSION = 'codec'
                Advance();
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }
                if (!ParseStringLiteral(out QuotedStringLiteral compression))
                {
                    return false;
                }
                result.Expression = compression;
                break;

            default:
                if (tid == TokenId.Format_Type) // FORMAT_TYPE = type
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
                    result.Header = formatType;
                }
                else
                {
                    return false;
                }
                break;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword without checking it and parses name [AUTHORIZATION owner] FROM
    /// file option lists into a CreateExternalLanguageStatement. FROM is required, and at least one
    /// file option list must follow it.
    /// </summary>
    private bool ParseCreateExternalLanguage(out CreateExternalLanguageStatement result)
    {
        result = new CreateExternalLanguageStatement(LookAheadToken.TextRange);
        Advance();

        if (!ParseIdentifier2(out SimpleName name))
        {
            return false;
        }
        result.First = name;

        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            if (!ParseIdentifier2(out SimpleName owner))
            {
                return false;
            }
            result.Second = owner;
        }

        if (!TryConsumeToken(TokenId.From))
        {
            return false;
        }

        // Each file option list becomes one entry in Items; the loop stops at the first token
        // after an entry that is not a comma.
        if (!ParseFileOptionList(out ItemListNode8 first))
        {
            return false;
        }
        result.Items.Add(first);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseFileOptionList(out ItemListNode8 next))
            {
                return false;
            }
            result.Items.Add(next);
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword without checking it, then reads the table name, a mandatory
    /// parenthesised column list, the options and an optional AS query.
    /// </summary>
    private bool ParseCreateExternalTable(out CreateExternalTableStatement result)
    {
        result = new CreateExternalTableStatement(LookAheadToken.TextRange);
        Advance();
        // The create type starts as Standard. It changes only when an AS query is parsed
        // successfully, so a failure inside the query leaves it as Standard.
        result.SetCreateType(CreateExternalTableType.Standard);

        if (!ParseMultipartName(out FullyQualifiedNameNode tableName))
        {
            return false;
        }
        result.TableName = tableName;

        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }

        // At least one column definition is parsed before the comma loop, and the closing
        // parenthesis must follow the last column.
        if (!ParseColumnDefinition(out ColumnDefinitionNode7 first))
        {
            return false;
        }
        result.Columns.Add(first);

        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseColumnDefinition(out ColumnDefinitionNode7 nextCol))
            {
                return false;
            }
            result.Columns.Add(nextCol);
        }

        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }

        // ParseExternalTableOptions is called whatever the lookahead is, so that method alone
        // decides how the options clause begins and whether it may be absent.
        if (!ParseExternalTableOptions(out ItemListNode10 withClause))
        {
            return false;
        }
        result.Options = withClause;

        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
            // The query is stored in TableOptions, and the create type switches to Select only
            // after the query parses.
            if (!ParseQueryExpressionWithOption(out SelectStatement selectStmt))
            {
                return false;
            }
            result.TableOptions = selectStmt;
            result.SetCreateType(CreateExternalTableType.Select);
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region RESOURCE POOL

    /// <summary>
    /// Consumes the leading keyword without checking it and requires POOL. Then comes a pool name
    /// or DEFAULT, followed by an optional WITH ( ... ) list of resource pool options collected
    /// into Items.
    /// </summary>
    private bool ParseCreateExternalResourcePool(out ListStatementNode2 result)
    {
        result = new ListStatementNode2(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.Pool))
        {
            return false;
        }

        // pool_name | DEFAULT
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier2(out SimpleName poolName))
            {
                return false;
            }
            result.Target = poolName;
        }
        else if (GetLookAheadTokenKind() == TokenId.Default)
        {
            // DEFAULT is consumed without being recorded, so Target is not assigned on this path.
            if (!TryConsumeToken(TokenId.Default))
            {
                return false;
            }
        }
        else
        {
            // Any token after POOL other than an identifier or DEFAULT fails.
            return false;
        }

        // Optional WITH ( option [,...n] )
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            // After WITH the opening parenthesis is required, and the list must hold at least one
            // option before the closing parenthesis.
            if (!TryConsumeToken(TokenId.OpenParen))
            {
                return false;
            }
            if (!ParseResourcePoolOption(out ResourcePoolItemNode2 first))
            {
                return false;
            }
            result.Items.Add(first);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseResourcePoolOption(out ResourcePoolItemNode2 next))
                {
                    return false;
                }
                result.Items.Add(next);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword without checking it and requires POOL and a pool name, which is
    /// stored in Scheduler. An optional WITH ( ... ) list is then parsed by
    /// ParseResourcePoolDefinition into Entries. Only ParseIdentifier2 reads the name here, with no
    /// separate DEFAULT branch.
    /// </summary>
    private bool ParseCreateResourcePool(out AlterResourcePoolAffinityStatement result)
    {
        result = new AlterResourcePoolAffinityStatement(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.Pool))
        {
            return false;
        }

        if (!ParseIdentifier2(out SimpleName poolName))
        {
            return false;
        }
        result.Scheduler = poolName;

        // Optional WITH ( option [,...n] )
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.OpenParen))
            {
                return false;
            }
            if (!ParseResourcePoolDefinition(out ResourcePoolDefinition first))
            {
                return false;
            }
            result.Entries.Add(first);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseResourcePoolDefinition(out ResourcePoolDefinition next))
                {
                    return false;
                }
                result.Entries.Add(next);
            }

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region STOPLIST / SERVER ROLE / SYNONYM

    /// <summary>
    /// Consumes the leading keyword without checking it and parses a stoplist-style header. The
    /// name goes to First, an optional FROM source to Second and an optional AUTHORIZATION owner to
    /// Third, in that fixed order.
    /// </summary>
    private bool ParseCreateFullTextStoplist(out ConditionalStatement5 result)
    {
        result = new ConditionalStatement5(LookAheadToken.TextRange);
        Advance();

        if (!ParseIdentifier2(out SimpleName name))
        {
            return false;
        }
        result.First = name;

        // Optional FROM { [database_name.]source_name | SYSTEM STOPLIST }
        if (GetLookAheadTokenKind() == TokenId.From)
        {
            Advance(); // consume From
            // FROM SYSTEM STOPLIST is consumed without creating a node, so Second is set only when
            // a named source is given.
            if (GetLookAheadTokenKind() == TokenId.System)
            {
                Advance();
                if (!TryConsumeToken(TokenId.Stoplist))
                {
                    return false;
                }
            }
            else if (MultipartNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
            {
                // A source may start with any token flagged in MultipartNameStartTokens or with
                // any identifier, so database_name.source_name goes through ParseMultipartName;
                // any other token after FROM fails.
                if (!ParseMultipartName(out FullyQualifiedNameNode source))
                {
                    return false;
                }
                result.Second = source;
            }
            else
            {
                return false;
            }
        }

        // Optional AUTHORIZATION owner_name
        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            if (!ParseIdentifier2(out SimpleName owner))
            {
                return false;
            }
            result.Third = owner;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes no leading keyword. Reads a name with an optional parenthesised inner name: r (x)
    /// sets Body to r and Fallback to x, while r alone leaves Fallback unset.
    /// </summary>
    private bool ParseServerRoleReference(out BodyPairNode result)
    {
        result = new BodyPairNode(LookAheadToken.TextRange);

        if (!ParseIdentifier2(out SimpleName name))
        {
            return false;
        }
        result.Body = name;

        // Once "(" is seen, both the inner identifier and the closing ")" are required.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            if (!ParseIdentifier2(out SimpleName inner))
            {
                return false;
            }
            result.Fallback = inner;

            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword without checking it, reads a single-part name into
    /// ThenStatement and an optional AUTHORIZATION owner into ElseStatement, and stops there.
    /// </summary>
    private bool ParseCreateRole(out TwoBranchStatement result)
    {
        result = new TwoBranchStatement(LookAheadToken.TextRange);
        Advance();

        if (!ParseIdentifier2(out SimpleName name))
        {
            return false;
        }
        result.ThenStatement = name;

        // Optional AUTHORIZATION owner_name
        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            if (!ParseIdentifier2(out SimpleName owner))
            {
                return false;
            }
            result.ElseStatement = owner;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region CREATE LOGIN

    /// <summary>
    /// Consumes the leading keyword without checking it and reads the login name. Exactly one of a
    /// FROM source or a WITH option list must follow; any other token after the name returns false.
    /// </summary>
    private bool ParseCreateLogin(out CreateStatementNode result)
    {
        var startToken = LookAheadToken;
        result = new CreateStatementNode(startToken.TextRange);
        Advance();

        // Login name
        if (!ParseIdentifier2(out SimpleName loginName))
        {
            return false;
        }
        result.Name = loginName;

        // FROM or WITH?
        switch (GetLookAheadTokenKind())
        {
            case TokenId.From: // FROM { WINDOWS | CERTIFICATE | ASYMMETRIC KEY }
                Advance(); // consume From

                // ParseLoginSource puts the source in Body, and Arguments stays empty on this
                // path.
                if (!ParseLoginSource(out PairedBodyNode fromOption))
                {
                    return false;
                }
                result.Body = fromOption;

                break;

            case TokenId.With: // WITH <options>
                // WITH options have no parentheses and are separated by commas. Each becomes a
                // CreateLoginNode in Arguments in source order, and a repeated option is kept as a
                // separate entry.
                Advance(); // consume With

                // Parse first option
                if (!ParseLoginOption(out CreateLoginNode firstOption))
                {
                    return false;
                }
                result.Arguments.Add(firstOption);

                // Parse additional options separated by commas
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance(); // consume Comma
                    if (!ParseLoginOption(out CreateLoginNode nextOption))
                    {
                        return false;
                    }
                    result.Arguments.Add(nextOption);
                }

                break;
            default:
                return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one login option chosen by its keyword. The login type is set right after the keyword
    /// and before "=" is checked, so a node returned with false already carries its kind. Each kind
    /// writes only its own property.
    /// </summary>
    private bool ParseLoginOption(out CreateLoginNode result)
    {
        result = new CreateLoginNode(LookAheadToken.TextRange);

        var tid = GetLookAheadTokenKind();
        switch (tid)
        {
            case TokenId.Password: // PASSWORD = { 'password' | hashed_password HASHED } [MUST_CHANGE]
                Advance();
                result.SetLoginType(CreateLoginType.Password);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // The token after "=" decides the password form. A hex literal goes to
                // ValueExpression and must be followed by HASHED. A string literal goes to
                // SourceNode, so PASSWORD = 'p' MUST_CHANGE fills SourceNode and sets the flag.
                // Any other token fails.
                var passwordKind = GetLookAheadTokenKind();
                if (passwordKind == TokenId.HexIntegerLiteral)
                {
                    if (!ParseTextLiteral(out NamedNode3 hexLit))
                    {
                        return false;
                    }
                    result.ValueExpression = hexLit;

                    // HASHED must follow a hex literal
                    if (!TryConsumeToken(TokenId.Hashed))
                    {
                        return false;
                    }
                }
                else if (passwordKind == TokenId.StringLiteral)
                {
                    if (!ParseStringLiteral(out QuotedStringLiteral strLit))
                    {
                        return false;
                    }
                    result.SourceNode = strLit;
                }
                else
                {
                    return false;
                }

                // Check if MUST_CHANGE
                if (GetLookAheadTokenKind() == TokenId.Must_Change)
                {
                    // MUST_CHANGE is optional after either password form and is recorded through
                    // SetIsEnabled(true).
                    Advance();
                    result.SetIsEnabled(true);
                }

                break;

            case TokenId.Sid: // SID = sid
                Advance();
                result.SetLoginType(CreateLoginType.Sid);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // SID, DEFAULT_DATABASE and DEFAULT_LANGUAGE take a general expression here,
                // unlike the WINDOWS options below, which take only an identifier. Their values
                // land in TertiaryOption, PrimaryOption and SecondaryOption respectively.
                if (!ParseBooleanExpression(out SqlExpression sid))
                {
                    return false;
                }
                result.TertiaryOption = sid;

                break;

            case TokenId.Default_Database: // DEFAULT_DATABASE = database
                Advance();
                result.SetLoginType(CreateLoginType.DefaultDatabase);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseBooleanExpression(out SqlExpression dbName))
                {
                    return false;
                }
                result.PrimaryOption = dbName;

                break;

            case TokenId.Default_Language: // DEFAULT_LANGUAGE = language
                Advance();
                result.SetLoginType(CreateLoginType.DefaultLanguage);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseBooleanExpression(out SqlExpression lang))
                {
                    return false;
                }
                result.SecondaryOption = lang;
                break;

            case TokenId.Check_Expiration: // CHECK_EXPIRATION = { ON | OFF }
                Advance();
                result.SetLoginType(CreateLoginType.CheckExpiration);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // CHECK_EXPIRATION goes to FirstSpec and CHECK_POLICY goes to SecondSpec, both as
                // ON/OFF nodes.
                if (!ParseOnOffOption(out OnOffOptionNode checkExp))
                {
                    return false;
                }
                result.FirstSpec = checkExp;

                break;

            case TokenId.Check_Policy: // CHECK_POLICY = { ON | OFF }
                Advance();
                result.SetLoginType(CreateLoginType.CheckPolicy);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOnOffOption(out OnOffOptionNode checkPolicy))
                {
                    return false;
                }
                result.SecondSpec = checkPolicy;

                break;

            case TokenId.Credential: // CREDENTIAL = credential_name
                Advance();
                result.SetLoginType(CreateLoginType.Credential);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // CREDENTIAL takes a single identifier, stored in NameExpression.
                if (!ParseIdentifier2(out SimpleName credName))
                {
                    return false;
                }
                result.NameExpression = credName;
                break;

            default:
                return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Called after FROM has been consumed. CERTIFICATE fills ElseBody and ASYMMETRIC KEY fills
    /// ThenBody. WINDOWS, handled in the default branch, may add WITH options to Clauses. Any other
    /// token fails without being consumed.
    /// </summary>
    private bool ParseLoginSource(out PairedBodyNode result)
    {
        var token = LookAheadToken;
        result = new PairedBodyNode(token.TextRange);

        var tid = GetLookAheadTokenKind();
        switch (tid)
        {
            case TokenId.Certificate: // CERTIFICATE certname
                Advance();

                if (!ParseIdentifier2(out SimpleName certName))
                {
                    return false;
                }
                result.ElseBody = certName;

                break;

            case TokenId.Asymmetric: // ASYMMETRIC KEY asym_key_name
                Advance();

                // KEY must come directly after ASYMMETRIC.
                if (!TryConsumeToken(TokenId.Key))
                {
                    return false;
                }

                if (!ParseIdentifier2(out SimpleName keyName))
                {
                    return false;
                }
                result.ThenBody = keyName;
                break;

            default:
                if (tid == TokenId.Windows) // WINDOWS [ WITH <with_options> [ ,... ] ]
                {
                    // WITH after WINDOWS is optional; without it Clauses stays empty and WINDOWS
                    // stands alone.
                    Advance();

                    // Optional WITH clause
                    if (GetLookAheadTokenKind() == TokenId.With)
                    {
                        Advance(); // consume With

                        if (!ParseWindowsLoginOption(out WindowsLoginOptionNode firstOption))
                        {
                            return false;
                        }
                        result.Clauses.Add(firstOption);

                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance(); // consume Comma
                            if (!ParseWindowsLoginOption(out WindowsLoginOptionNode nextOption))
                            {
                                return false;
                            }
                            result.Clauses.Add(nextOption);
                        }
                    }
                }
                else
                {
                    return false;
                }

                break;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parse a WINDOWS login option: DEFAULT_DATABASE or DEFAULT_LANGUAGE.
    /// </summary>
    private bool ParseWindowsLoginOption(out WindowsLoginOptionNode result)
    {
        // As in ParseLoginOption, the option type is set before "=" is checked. Only the two
        // listed keywords are accepted, so CHECK_POLICY or PASSWORD after FROM WINDOWS WITH fails
        // here.
        result = new WindowsLoginOptionNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Default_Database: // DEFAULT_DATABASE = database
                Advance();
                result.SetOptionType(CreateLoginWindowsOptionType.DefaultDatabase);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseIdentifier2(out SimpleName db))
                {
                    return false;
                }
                result.PrimaryOption = db;
                break;

            case TokenId.Default_Language: // DEFAULT_LANGUAGE = language
                Advance();
                result.SetOptionType(CreateLoginWindowsOptionType.DefaultLanguage);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseIdentifier2(out SimpleName lang))
                {
                    return false;
                }
                result.SecondaryOption = lang;
                break;

            default:
                return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region CREATE PROCEDURE

    /// <summary>
    /// Starts at PROC or PROCEDURE, checked through ProcedureKeywordTokens. It then reads the name,
    /// an optional ;number, parameters, WITH options, FOR REPLICATION, the mandatory AS and a body,
    /// in that order.
    /// </summary>
    private bool ParseCreateProcedure(out CreateProcedureStatement result)
    {
        var start = LookAheadToken;
        result = new CreateProcedureStatement(start.TextRange);

        // PROC | PROCEDURE
        if (ProcedureKeywordTokens[(int)LookAheadToken.Id] != 0)
        {
            Advance();
        }
        else
        {
            return false;
        }

        if (!ParseMultipartName(out FullyQualifiedNameNode procedureName))
        {
            return false;
        }
        result.ProcedureName = procedureName;

        // Optional ; number
        if (GetLookAheadTokenKind() == TokenId.Semicolon)
        {
            // The number after ";" is stored in Parameters, while declared parameters go into
            // ProcedureParameters.
            Advance();
            if (!ParseTokenValue(out NumericLiteral number))
            {
                return false;
            }
            result.Parameters = number;
        }

        // Optional parameter list, with or without parentheses
        var tid = GetLookAheadTokenKind();
        // Parameters may appear bare, starting at a local variable, or wrapped in parentheses. The
        // bare list ends at the first token after a parameter that is not a comma; the
        // parenthesised list must also close with ")".
        bool hasParameters = tid == TokenId.LocalVar || tid == TokenId.OpenParen;

        if (hasParameters)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                    // The bare list starts with the LocalVar token still as the lookahead, and
                    // ParseProcedureParameter reads that token itself.
                    if (!ParseProcedureParameter(out OptionFlagsNode firstParameter))
                    {
                        return false;
                    }
                    result.ProcedureParameters.Add(firstParameter);

                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseProcedureParameter(out OptionFlagsNode nextParameter))
                        {
                            return false;
                        }
                        result.ProcedureParameters.Add(nextParameter);
                    }
                    break;
                case TokenId.OpenParen:
                    // The opening parenthesis is consumed here, and the closing one is checked
                    // after the comma loop.
                    Advance();
                    if (!ParseProcedureParameter(out OptionFlagsNode firstParenParameter))
                    {
                        return false;
                    }
                    result.ProcedureParameters.Add(firstParenParameter);

                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        if (!ParseProcedureParameter(out OptionFlagsNode nextParenParameter))
                        {
                            return false;
                        }
                        result.ProcedureParameters.Add(nextParenParameter);
                    }

                    if (!TryConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                    break;
                default:
                    return false;
            }
        }

        // Optional WITH <procedure_option> [,...n]
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            // ParseProcedureOptionList is entered at WITH itself, unlike the other WITH clauses in
            // this class, which consume WITH before parsing.
            if (!ParseProcedureOptionList(out OptionListNode2 options))
            {
                return false;
            }
            result.Options = options;
        }

        // Optional FOR REPLICATION
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Replication))
            {
                return false;
            }
            // FOR REPLICATION is recorded through SetIsNativelyCompiled(true).
            result.SetIsNativelyCompiled(true);
        }

        // AS is mandatory; if it is absent the whole definition fails.
        if (!TryConsumeToken(TokenId.As))
        {
            return false;
        }

        // BEGIN followed by TRAN or TRANSACTION starts a transaction statement rather than a
        // block, so only other BEGIN forms count here as a block start.
        var beginWithoutTransaction = AheadIsTokenSequence(TokenId.Begin)
            && !AheadSecondIsAnyOf(new[] { TokenId.Tran, TokenId.Transaction });
        // AS followed only by ";" with no later statement counts as an empty body.
        var emptyBody = AheadIsTokenSequence(TokenId.Semicolon) && HasNoTrailingStatement();

        // When none of these starts matches, no body is parsed and the method still returns true
        // with an empty Statements list.
        if (ProcedureBodyStartTokens[(int)LookAheadToken.Id] != 0
            || AheadIsTokenSequence(TokenId.Begin, TokenId.Atomic)
            || beginWithoutTransaction
            || emptyBody)
        {
            // BEGIN ATOMIC is tested before plain BEGIN because the plain BEGIN test also matches
            // it, since ATOMIC is neither TRAN nor TRANSACTION. Swapping the two tests would send
            // atomic blocks to ParseBeginEndBlock.
            if (AheadIsTokenSequence(TokenId.Begin, TokenId.Atomic))
            {
                // BEGIN ATOMIC ... END
                if (!ParseAtomicBlock(out StatementAndBlockNode atomicBlock))
                {
                    return false;
                }
                result.Statements.Add(atomicBlock);
            }
            else if (AheadIsTokenSequence(TokenId.Begin)
                && !AheadSecondIsAnyOf(new[] { TokenId.Tran, TokenId.Transaction }))
            {
                // BEGIN ... END
                if (!ParseBeginEndBlock(out StatementBlock3 block))
                {
                    return false;
                }
                result.Statements.Add(block);
            }
            else if (StatementStartTokens[(int)LookAheadToken.Id] != 0
                || AheadIsTokenSequence(TokenId.Semicolon) && HasNoTrailingStatement())
            {
                // Each statement from ParseStatementList is appended to Statements; the empty-body
                // ";" case also comes through here.
                if (!ParseStmtBlock(out List<Statement> statements))
                {
                    return false;
                }
                result.Statements.AddRange(statements);
            }
            else if (GetLookAheadTokenKind() == TokenId.External)
            {
                // EXTERNAL NAME assembly.class.method
                Advance();
                // EXTERNAL NAME a.b.c is split on two periods, each part a single identifier: a
                // goes to WithClause, b to ReplicationClause and c to ExecuteClause. With fewer
                // than three parts, parsing fails at the missing period.
                if (!TryConsumeToken(TokenId.Name))
                {
                    return false;
                }
                if (!ParseIdentifier2(out SimpleName assemblyName))
                {
                    return false;
                }
                result.WithClause = assemblyName;

                if (!TryConsumeToken(TokenId.Period))
                {
                    return false;
                }
                if (!ParseIdentifier2(out SimpleName className))
                {
                    return false;
                }
                result.ReplicationClause = className;

                if (!TryConsumeToken(TokenId.Period))
                {
                    return false;
                }
                if (!ParseIdentifier2(out SimpleName methodName))
                {
                    return false;
                }
                result.ExecuteClause = methodName;
            }
            else
            {
                return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion

    #region CREATE SCHEMA / SEQUENCE

    /// <summary>
    /// Consumes the leading keyword without checking it and reads a schema header in one of two
    /// forms, name [AUTHORIZATION owner] or AUTHORIZATION owner. Left holds the name and Right the
    /// owner, so AUTHORIZATION o leaves Left unset and sets Right to o.
    /// </summary>
    private bool ParseCreateSchema(out TableHintList result)
    {
        var startToken = LookAheadToken;
        result = new TableHintList(startToken.TextRange);
        Advance();

        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier2(out SimpleName name))
            {
                return false;
            }
            result.Left = name;

            if (GetLookAheadTokenKind() == TokenId.Authorization)
            {
                Advance();
                if (!ParseIdentifier2(out SimpleName owner))
                {
                    return false;
                }
                result.Right = owner;
            }
        }
        else if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();
            if (!ParseIdentifier2(out SimpleName owner))
            {
                return false;
            }
            result.Right = owner;
        }
        else
        {
            // Any token after the keyword other than a name or AUTHORIZATION fails.
            return false;
        }

        // Schema elements
        while (GetLookAheadTokenKind() == TokenId.Create)
        {
            // Each schema element starts at CREATE and is appended to Hints in order. The loop
            // ends at the first token that is not CREATE, which is left for the caller.
            if (!ParseSchemaElementStatement(out SchemaElementStatement element))
            {
                return false;
            }
            result.Hints.Add(element);
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the leading keyword without checking it. It reads a multipart name into
    /// SequenceName, an optional AS data type into Options, and then any number of sequence options
    /// into OptionList.
    /// </summary>
    private bool ParseCreateSequence(out CreateSequenceStatement2 result)
    {
        result = new CreateSequenceStatement2(LookAheadToken.TextRange);
        Advance();

        if (!ParseMultipartName(out FullyQualifiedNameNode name))
        {
            return false;
        }
        result.SequenceName = name;

        // Optional AS data_type
        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
            // Once AS is seen, TryParseDataType must succeed, or the whole definition fails.
            if (!TryParseDataType(out DataTypeSpec dataType))
            {
                return false;
            }
            result.Options = dataType;
        }

        // Sequence options
        while (SequenceOptionStartTokens[(int)LookAheadToken.Id] != 0)
        {
            // Options repeat while the lookahead is flagged in SequenceOptionStartTokens. They may
            // come in any order, repeats are kept as separate entries, and zero options is
            // allowed.
            if (!ParseSequenceOption(out SequenceOptions option))
            {
                return false;
            }
            result.OptionList.Add(option);
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion
}
