/*
 * Recursive-descent routines that turn the tokens of a query's source part into syntax nodes:
 * named tables with system-time periods, hints, aliases and sampling, join operators with join
 * hints, derived, rowset and function tables, PIVOT and UNPIVOT, table storage options, and TOP
 * clauses. Each method reads the lookahead token and consumes tokens with Advance or
 * TryConsumeToken. It fills an out node whose range starts at the lookahead on entry and ends at
 * the last consumed token, and returns false at the first token that does not fit.
 * ParseTableSource is the hub: it picks one base form, then loops, wrapping its result in pivot,
 * unpivot or join nodes, and calls ParseJoinClause and itself for each right operand. Keyword
 * groups are tested through arrays indexed by token id, where a nonzero entry admits the token. A
 * false return leaves consumed tokens consumed; only the derived-table attempt saves and restores
 * the offset.
 */
using Parser.TSQL.Base;
using System;
using TableOptionType = Parser.TSQL.Sybase.TableOptionType;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    /// <summary>
    /// Maps one hint keyword from the restricted set to its TableHintLimitedType. The node is
    /// created before the switch, so the out value is non-null even when false is returned.
    /// EndOffset is read from Token, which after Advance is the keyword just taken.
    /// </summary>
    private bool ParseTableHintLimited(out TableHintNode result)
    {
        result = new TableHintNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Keepidentity:
                Advance();
                result.SetHintType(TableHintLimitedType.KeepIdentity);
                break;
            case TokenId.Keepdefaults:
                Advance();
                result.SetHintType(TableHintLimitedType.KeepDefaults);
                break;
            case TokenId.Fastfirstrow:
                Advance();
                result.SetHintType(TableHintLimitedType.FastFirstRow);
                break;
            case TokenId.Holdlock:
                Advance();
                result.SetHintType(TableHintLimitedType.HoldLock);
                break;
            case TokenId.Ignore_Constraints:
                Advance();
                result.SetHintType(TableHintLimitedType.IgnoreConstraints);
                break;
            case TokenId.Ignore_Triggers:
                Advance();
                result.SetHintType(TableHintLimitedType.IgnoreTriggers);
                break;
            case TokenId.Noexpand:
                Advance();
                result.SetHintType(TableHintLimitedType.NoExpand);
                break;
            case TokenId.Nowait:
                Advance();
                result.SetHintType(TableHintLimitedType.NoWait);
                break;
            case TokenId.Paglock:
                Advance();
                result.SetHintType(TableHintLimitedType.PagLock);
                break;
            case TokenId.Readcommitted:
                Advance();
                result.SetHintType(TableHintLimitedType.ReadCommitted);
                break;
            case TokenId.Readcommittedlock:
                Advance();
                result.SetHintType(TableHintLimitedType.ReadCommittedLock);
                break;
            case TokenId.Readpast:
                Advance();
                result.SetHintType(TableHintLimitedType.ReadPast);
                break;
            case TokenId.Repeatableread:
                Advance();
                result.SetHintType(TableHintLimitedType.RepeatableRead);
                break;
            case TokenId.Rowlock:
                Advance();
                result.SetHintType(TableHintLimitedType.RowLock);
                break;
            case TokenId.Serializable:
                Advance();
                result.SetHintType(TableHintLimitedType.Serializable);
                break;
            case TokenId.Tablock:
                Advance();
                result.SetHintType(TableHintLimitedType.TabLock);
                break;
            case TokenId.Tablockx:
                Advance();
                result.SetHintType(TableHintLimitedType.TabLockX);
                break;
            case TokenId.Updlock:
                Advance();
                result.SetHintType(TableHintLimitedType.UpdLock);
                break;
            case TokenId.Xlock:
                Advance();
                result.SetHintType(TableHintLimitedType.XLock);
                break;
            case TokenId.Nolock:
                Advance();
                result.SetHintType(TableHintLimitedType.NoLock);
                break;
            case TokenId.Snapshot:
                Advance();
                result.SetHintType(TableHintLimitedType.Snapshot);
                break;
            // Any token outside the twenty-one keywords returns false with the lookahead
            // untouched, so nothing is consumed on a mismatch.
            default:
                return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a leading keyword, which is skipped without checking its kind, then a parenthesized
    /// list of one or more full table hints into result.Elements; the caller must already have
    /// matched that keyword. Example: for a list holding two hints separated by a comma, the first
    /// is read before the loop and the second inside it, and EndOffset ends at the closing
    /// parenthesis.
    /// </summary>
    private bool ParseParenthesizedNameList(out WithOptions result)
    {
        TableHintClause hint;
        var start = LookAheadToken;
        result = new WithOptions(start.TextRange);
        Advance();
        // A missing opening parenthesis fails after the leading keyword was already consumed; the
        // out node is still returned, empty.
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        // At least one hint is required, so an empty pair of parentheses fails here.
        if (!ParseTableHint(out hint))
        {
            return false;
        }
        result.Elements.Add(hint);
        // The loop test reads the lookahead before any comma is skipped, so a comma keeps the list
        // going only if its own token id has a nonzero entry in TableHintTokens. Hints with no
        // comma between them are accepted too, since the comma step is optional.
        while (TableHintTokens[(int)LookAheadToken.Id] != 0)
        {
            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
            }
            // Once inside the loop a hint must follow; a token that passed the table test but is
            // rejected by ParseTableHint fails the whole list rather than ending it.
            if (ParseTableHint(out hint))
            {
                result.Elements.Add(hint);
                continue;
            }
            return false;
        }
        // The list ends when the lookahead is outside TableHintTokens, and that token must be the
        // closing parenthesis.
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Same shape as ParseParenthesizedNameList, but each item goes through ParseTableHintLimited,
    /// so only the restricted keyword hints are allowed; they are collected in result.Items. The
    /// loop is driven by TableHintLimitedTokens, with the same rule that a comma continues the list
    /// only if that table admits it.
    /// </summary>
    private bool ParseTableHintList(out ElementListNode result)
    {
        TableHintNode hint;
        var start = LookAheadToken;
        result = new ElementListNode(start.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        // An empty list or a first item outside the restricted keywords fails here.
        if (!ParseTableHintLimited(out hint))
        {
            return false;
        }
        result.Items.Add(hint);
        while (TableHintLimitedTokens[(int)LookAheadToken.Id] != 0)
        {
            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
            }
            if (ParseTableHintLimited(out hint))
            {
                result.Items.Add(hint);
                continue;
            }
            return false;
        }
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Variant used after a table name: the WITH keyword is optional, so a bare parenthesized hint
    /// list is also accepted. ParseTableNameAlias calls it when the lookahead is WITH ( or an opening
    /// parenthesis.
    /// </summary>
    private bool ParseWithNameList(out WithOptions result)
    {
        TableHintClause hint;
        var start = LookAheadToken;
        result = new WithOptions(start.TextRange);
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
        }
        // Whether or not WITH was present, an opening parenthesis is required next; WITH followed
        // by anything else fails.
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        if (!ParseTableHint(out hint))
        {
            return false;
        }
        result.Elements.Add(hint);
        // Loop rules match ParseParenthesizedNameList: the table test is made before an optional
        // comma is skipped.
        while (TableHintTokens[(int)LookAheadToken.Id] != 0)
        {
            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
            }
            if (ParseTableHint(out hint))
            {
                result.Elements.Add(hint);
                continue;
            }
            return false;
        }
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads the join operator between two table sources and records its join type and optional
    /// hint. It does not read the right operand or the ON condition; ParseTableSource handles those
    /// after it. Three shapes are accepted: CROSS [hint] JOIN or APPLY; LEFT, RIGHT or FULL,
    /// optional OUTER, optional hint, then JOIN; and INNER [hint] JOIN, bare JOIN, or OUTER APPLY.
    /// Example: LEFT OUTER HASH JOIN takes the second branch, sets LeftOuterJoin, skips OUTER and
    /// sets the Hash hint.
    /// </summary>
    private bool ParseJoinClause(out TableJoinNode2 result)
    {
        var start = LookAheadToken;
        result = new TableJoinNode2(start.TextRange);
        TableJoinHintType? joinHint;
        if (GetLookAheadTokenKind() == TokenId.Cross)
        {
            Advance();
            // The hint sits between CROSS and JOIN or APPLY. A token flagged in JoinHintTokens
            // that ParseTableJoinHint does not recognize makes the whole join fail.
            if (JoinHintTokens[(int)LookAheadToken.Id] != 0)
            {
                if (!ParseTableJoinHint(out joinHint))
                {
                    return false;
                }
                result.SetJoinHintType(joinHint);
            }
            // Only JOIN or APPLY may follow a CROSS operator; anything else fails after CROSS was
            // consumed.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Join:
                    Advance();
                    result.SetJoinType(TableJoinType.CrossJoin);
                    break;
                case TokenId.Apply:
                    Advance();
                    result.SetJoinType(TableJoinType.CrossApply);
                    break;
                default:
                    return false;
            }
        }
        else if (OuterJoinTokens[(int)LookAheadToken.Id] != 0)
        {
            // This branch is chosen by the OuterJoinTokens table, and the switch then accepts only
            // LEFT, RIGHT and FULL; any other token flagged in that table fails here.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Left:
                    Advance();
                    result.SetJoinType(TableJoinType.LeftOuterJoin);
                    break;
                case TokenId.Right:
                    Advance();
                    result.SetJoinType(TableJoinType.RightOuterJoin);
                    break;
                case TokenId.Full:
                    Advance();
                    result.SetJoinType(TableJoinType.FullOuterJoin);
                    break;
                default:
                    return false;
            }
            // OUTER is optional and adds nothing to the node: LEFT JOIN and LEFT OUTER JOIN give
            // the same result.
            if (GetLookAheadTokenKind() == TokenId.Outer)
            {
                Advance();
            }
            // For outer joins the hint must follow OUTER, not precede it. LEFT HASH OUTER JOIN
            // reads HASH as the hint and then fails at the JOIN check, because OUTER is still the
            // lookahead.
            if (JoinHintTokens[(int)LookAheadToken.Id] != 0)
            {
                if (!ParseTableJoinHint(out joinHint))
                {
                    return false;
                }
                result.SetJoinHintType(joinHint);
            }
            if (!TryConsumeToken(TokenId.Join))
            {
                return false;
            }
        }
        else
        {
            // Remaining forms: INNER allows a hint before JOIN, a bare JOIN allows none, and an
            // OUTER reaching this branch must be followed by APPLY.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Inner:
                    Advance();
                    if (JoinHintTokens[(int)LookAheadToken.Id] != 0)
                    {
                        if (!ParseTableJoinHint(out joinHint))
                        {
                            return false;
                        }
                        result.SetJoinHintType(joinHint);
                    }
                    if (!TryConsumeToken(TokenId.Join))
                    {
                        return false;
                    }
                    result.SetJoinType(TableJoinType.InnerJoin);
                    break;
                // A bare JOIN is recorded as InnerJoin, so it cannot be told apart from INNER JOIN
                // later, and ParseTableSource expects a condition for it.
                case TokenId.Join:
                    Advance();
                    result.SetJoinType(TableJoinType.InnerJoin);
                    break;
                case TokenId.Outer:
                    Advance();
                    if (!TryConsumeToken(TokenId.Apply))
                    {
                        return false;
                    }
                    result.SetJoinType(TableJoinType.OuterApply);
                    break;
                default:
                    return false;
            }
        }
        // On every successful path the last consumed token is JOIN or APPLY, so that is where the
        // node's range ends.
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Maps one join-hint keyword to TableJoinHintType. result starts as null and stays null when
    /// the token is not one of the seven hint keywords; in that case false is returned and nothing
    /// is consumed. No range is kept, because the hint is stored on the join node as a plain enum
    /// value.
    /// </summary>
    private bool ParseTableJoinHint(out TableJoinHintType? result)
    {
        result = null;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Merge:
                Advance();
                result = TableJoinHintType.Merge;
                break;
            case TokenId.Reduce:
                Advance();
                result = TableJoinHintType.Reduce;
                break;
            case TokenId.Loop:
                Advance();
                result = TableJoinHintType.Loop;
                break;
            case TokenId.Hash:
                Advance();
                result = TableJoinHintType.Hash;
                break;
            case TokenId.Remote:
                Advance();
                result = TableJoinHintType.Remote;
                break;
            case TokenId.Replicate:
                Advance();
                result = TableJoinHintType.Replicate;
                break;
            case TokenId.Redistribute:
                Advance();
                result = TableJoinHintType.Redistribute;
                break;
            default:
                return false;
        }
        return true;
    }

    /// <summary>
    /// Parses a named table reference in this order: multipart name, optional FOR SYSTEM_TIME
    /// period, optional hint list, optional alias with or without AS, optional TABLESAMPLE, then
    /// another optional hint list. The period goes to Schema, the hint list to Database, the alias
    /// to Alias and the sample to Owner. Example: dbo.t AS x TABLESAMPLE (10 PERCENT) fills Name,
    /// Alias and Owner and leaves Schema and Database unset.
    /// </summary>
    private bool ParseTableNameAlias(out NamedObjectReference result)
    {
        FullyQualifiedNameNode name;
        var start = LookAheadToken;
        result = new NamedObjectReference(start.TextRange);
        if (!ParseMultipartName(out name))
        {
            return false;
        }
        result.Name = name;
        // FOR is consumed only when the two-token sequence FOR SYSTEM_TIME is ahead, so a FOR that
        // starts some other clause stays in place.
        if (AheadIsTokenSequence(TokenId.For, TokenId.System_Time))
        {
            Advance();
            if (!TryConsumeToken(TokenId.System_Time))
            {
                return false;
            }
            SystemTimePeriod period;
            if (!ParseSystemTimePeriod(out period))
            {
                return false;
            }
            result.Schema = period;
        }
        var nextToken = GetLookAheadTokenKind();
        if (nextToken == TokenId.OpenParen || AheadIsTokenSequence(TokenId.With, TokenId.OpenParen))
        {
            WithOptions hints;
            if (!ParseWithNameList(out hints))
            {
                return false;
            }
            result.Database = hints;
        }
        nextToken = GetLookAheadTokenKind();
        // An alias may start with AS, a TempVar token or an identifier. Example: both t AS x and t
        // x set Alias to x.
        if (nextToken == TokenId.TempVar || nextToken == TokenId.As || AheadIsIdentifier())
        {
            // TABLESAMPLE is excluded here so that, if the identifier test accepts that keyword,
            // it is not taken as an alias and is left for the sampling step below.
            if (!AheadIsTokenSequence(TokenId.Tablesample))
            {
                if (GetLookAheadTokenKind() == TokenId.As)
                {
                    Advance();
                }
                // After an optional AS the alias must be an identifier or a TempVar token; AS
                // followed by anything else fails.
                if (AheadIsIdentifier())
                {
                    SimpleName identifier;
                    if (!ParseIdentifier2(out identifier))
                    {
                        return false;
                    }
                    result.Alias = identifier;
                }
                else if (GetLookAheadTokenKind() == TokenId.TempVar)
                {
                    SimpleName identifier;
                    if (!ParseTempVariable(out identifier))
                    {
                        return false;
                    }
                    result.Alias = identifier;
                }
                else
                {
                    return false;
                }
            }
        }
        // Sampling is tried whether or not an alias was read, so t TABLESAMPLE (...) with no alias
        // is accepted too.
        if (GetLookAheadTokenKind() == TokenId.Tablesample)
        {
            TableSampleNode sample;
            if (!ParseTableSample(out sample))
            {
                return false;
            }
            result.Owner = sample;
        }
        nextToken = GetLookAheadTokenKind();
        // A second hint position comes after the alias and sample, so a hint list may appear
        // either before or after them; either way it is stored in Database.
        if (nextToken == TokenId.OpenParen || AheadIsTokenSequence(TokenId.With, TokenId.OpenParen))
        {
            WithOptions hints;
            if (!ParseWithNameList(out hints))
            {
                return false;
            }
            result.Database = hints;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one table storage option by dispatching on its keyword to a dedicated parser. The
    /// result goes to the property for that option, and SetTableOption records which option it was,
    /// so readers check the option type before reading a property. This method consumes nothing
    /// itself, so the keyword and its value are left to each helper.
    /// </summary>
    private bool ParseTableOption(out TableOptionsNode result)
    {
        result = new TableOptionsNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Data_Compression:
                DataCompressionNode option;
                if (!ParseDataCompressionOption(out option))
                {
                    return false;
                }
                result.Storage = option;
                result.SetTableOption(TableOptionType.DataCompression);
                break;
            case TokenId.Filetable_Directory:
                SingleExpressionNode3 directory;
                if (!ParseValueOption(out directory))
                {
                    return false;
                }
                result.Index = directory;
                result.SetTableOption(TableOptionType.FileTableDirectory);
                break;
            case TokenId.Filetable_Collate_Filename:
                SingleExpressionNode collateFileName;
                if (!ParseBindingOption(out collateFileName))
                {
                    return false;
                }
                result.Compression = collateFileName;
                result.SetTableOption(TableOptionType.FileTableCollateFilename);
                break;
            case TokenId.Filetable_Primary_Key_Constraint_Name:
                AssignedIdentifierOption primaryKeyConstraintName;
                if (!ParseExpressionOption(out primaryKeyConstraintName))
                {
                    return false;
                }
                result.Lock = primaryKeyConstraintName;
                result.SetTableOption(TableOptionType.FileTablePrimaryKeyConstraintName);
                break;
            case TokenId.Filetable_Streamid_Unique_Constraint_Name:
                ExpressionHolderNode streamIdUcName;
                if (!ParseAssignedValueOption(out streamIdUcName))
                {
                    return false;
                }
                result.Locking = streamIdUcName;
                result.SetTableOption(TableOptionType.FileTableStreamIdUniqueConstraintName);
                break;
            case TokenId.Filetable_Fullpath_Unique_Constraint_Name:
                WrapperNode5 fullPathUcName;
                if (!ParseNamedValueOption(out fullPathUcName))
                {
                    return false;
                }
                result.Sparse = fullPathUcName;
                result.SetTableOption(TableOptionType.FileTableFullPathUniqueConstraintName);
                break;
            case TokenId.System_Versioning:
                ItemListNode7 versioning;
                if (!ParseSystemVersioningOption(out versioning))
                {
                    return false;
                }
                result.Identity = versioning;
                result.SetTableOption(TableOptionType.SystemVersioning);
                break;
            case TokenId.Remote_Data_Archive:
                OnOffOptionsNode archive;
                if (!ParseRemoteDataArchiveOption(out archive))
                {
                    return false;
                }
                result.Filestream = archive;
                result.SetTableOption(TableOptionType.RemoteDataArchive);
                break;
            case TokenId.Data_Deletion:
                TemporalRetentionClause deletion;
                if (!ParseDataDeletionOption(out deletion))
                {
                    return false;
                }
                result.Encryption = deletion;
                result.SetTableOption(TableOptionType.DataDeletion);
                break;
            case TokenId.Ledger:
                ItemListNode13 ledger;
                if (!ParseLedgerOption(out ledger))
                {
                    return false;
                }
                result.Replication = ledger;
                result.SetTableOption(TableOptionType.Ledger);
                break;
            default:
                // Memory options have no single keyword: any token flagged in
                // MemoryTableOptionTokens goes to ParseMemoryTableOption, and any other token
                // returns false with nothing consumed.
                if (MemoryTableOptionTokens[(int)LookAheadToken.Id] != 0)
                {
                    MemoryTableOptionsClause memory;
                    if (!ParseMemoryTableOption(out memory))
                    {
                        return false;
                    }
                    result.Partition = memory;
                    result.SetTableOption(TableOptionType.Memory);
                }
                else
                {
                    return false;
                }
                break;
        }
        // When the option parses, its range runs from the option keyword to the last token the
        // helper consumed.
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses TABLESAMPLE with its size and an optional REPEATABLE seed; the leading keyword is
    /// skipped without a check, and ParseTableNameAlias calls it when the lookahead is TABLESAMPLE.
    /// The sample type defaults to Percent, so a size with no unit counts as a percentage. Example:
    /// TABLESAMPLE (100 ROWS) REPEATABLE (7) sets SizeNode to 100, the type to Rows and SeedNode to
    /// 7.
    /// </summary>
    private bool ParseTableSample(out TableSampleNode result)
    {
        SqlExpression value;
        var start = LookAheadToken;
        result = new TableSampleNode(start.TextRange);
        Advance();
        result.SetSampleType(TableSampleType.Percent);
        // A SYSTEM keyword before the parenthesis is recorded through SetIsRepeatable(true). The
        // REPEATABLE seed below is stored separately in SeedNode and does not touch that flag.
        if (GetLookAheadTokenKind() == TokenId.System)
        {
            Advance();
            result.SetIsRepeatable(true);
        }
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        // The size is parsed as a full expression, so a variable or arithmetic is accepted, not
        // only a literal.
        if (!ParseBooleanExpression(out value))
        {
            return false;
        }
        result.SizeNode = value;
        TokenId nextToken = GetLookAheadTokenKind();
        // PERCENT keeps the default type and ROWS switches it; with neither, the closing
        // parenthesis must follow the size directly.
        if (nextToken == TokenId.Percent || nextToken == TokenId.Rows)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Percent:
                    Advance();
                    break;
                case TokenId.Rows:
                    Advance();
                    result.SetSampleType(TableSampleType.Rows);
                    break;
                default:
                    return false;
            }
        }
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        // REPEATABLE must be followed by a parenthesized seed expression; without it the sample
        // ends at the closing parenthesis of the size.
        if (GetLookAheadTokenKind() == TokenId.Repeatable)
        {
            SqlExpression repeatSeed;
            Advance();
            if (!TryConsumeToken(TokenId.OpenParen))
            {
                return false;
            }
            if (!ParseBooleanExpression(out repeatSeed))
            {
                return false;
            }
            result.SeedNode = repeatSeed;
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one table source and any pivots and joins that follow it. The first switch chooses
    /// one base form, stores it in a form-specific property and sets the source type that says
    /// which property holds it; the loop at the end then wraps the current result. Each join node
    /// takes everything parsed so far as its Left, so a chain read by this loop nests to the left.
    /// Example: a JOIN b ON p JOIN c ON q becomes (a JOIN b) JOIN c, provided the recursive call
    /// for b stops at ON.
    /// </summary>
    private bool ParseTableSource(out TableSourceNode result)
    {
        TokenId nextToken;
        var start = LookAheadToken;
        result = new TableSourceNode(start.TextRange);
        TableSourceNode left = null;
        TableSourceNode right = null;
        ThreePartNode2 pivotedClause = null;
        UnpivotClause2 unpivotedClause = null;
        TableJoinNode2 qualifiedClause = null;
        TableSourceType kind;
        TableJoinType joinType;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.OpenParen:
                {
                    // The offset is saved because ParseDerivedTable may consume tokens before it
                    // fails. Restoring it lets the same opening parenthesis be read again as a
                    // parenthesized join.
                    int currentOffset = Offset;
                    DerivedTableNode derivedTable;
                    if (ParseDerivedTable(out derivedTable))
                    {
                        result.SampleClause = derivedTable;
                        result.SetSourceType(TableSourceType.DerivedTable);
                    }
                    else
                    {
                        GoToOffset(currentOffset);
                    }
                    if (result.GetSourceType() == TableSourceType.DerivedTable)
                    {
                        break;
                    }
                    // Not a derived table: step over the opening parenthesis and parse the inner
                    // source recursively; the recursive call's own loop reads the joins inside the
                    // parentheses.
                    Advance();
                    if (!ParseTableSource(out left))
                    {
                        return false;
                    }
                    kind = left.GetSourceType();
                    // Only a joined or an already parenthesized joined source may be wrapped in
                    // parentheses. Example: (a JOIN b ON p) passes, while a plain (a) that reaches
                    // this point fails.
                    if (kind != TableSourceType.JoinedTable && kind != TableSourceType.ParenthesizedJoinedTable)
                    {
                        return false;
                    }
                    result.SetSourceType(TableSourceType.ParenthesizedJoinedTable);
                    // Only the inner join node is kept; the inner wrapper's own range and type are
                    // dropped, and the outer node's range starts at the opening parenthesis.
                    result.OperandTable = left.JoinedTable ?? left.OperandTable;
                    if (!TryConsumeToken(TokenId.CloseParen))
                    {
                        return false;
                    }
                    break;
                }
            case TokenId.Openxml:
                {
                    MultiPartNode openXmlTable;
                    if (!ParseOpenXmlTable(out openXmlTable))
                    {
                        return false;
                    }
                    result.UnpivotClause = openXmlTable;
                    result.SetSourceType(TableSourceType.OpenXml);
                    break;
                }
            default:
                {
                    // A local variable followed by a dot is tested before a bare local variable,
                    // because the one-token check below would also match it.
                    if (AheadIsTokenSequence(TokenId.LocalVar, TokenId.Dot))
                    {
                        ColumnSetNode variableFunctionCall;
                        if (!ParseFunctionDeclaration(out variableFunctionCall))
                        {
                            return false;
                        }
                        result.WithClause = variableFunctionCall;
                        result.SetSourceType(TableSourceType.VariableFunctionCall);
                        break;
                    }
                    if (AheadIsTokenSequence(TokenId.LocalVar))
                    {
                        BinaryOperandNode variable;
                        if (!ParseTableVariableAlias(out variable))
                        {
                            return false;
                        }
                        result.WhereClause = variable;
                        result.SetSourceType(TableSourceType.Variable);
                        break;
                    }
                    // When AheadIsTableWithHints() is false, only function-style sources are
                    // tried, and a failure among them returns false without trying a table name.
                    // The table-name branch further down is reached only when that check is true.
                    if (!AheadIsTableWithHints())
                    {
                        nextToken = GetLookAheadTokenKind();
                        if (nextToken == TokenId.Containstable || nextToken == TokenId.Freetexttable)
                        {
                            FullTextSearchNode fullTextSearch;
                            if (!ParseFullTextTableFunction(out fullTextSearch))
                            {
                                return false;
                            }
                            result.JoinHints = fullTextSearch;
                            result.SetSourceType(TableSourceType.FullTextSearchFunction);
                            break;
                        }
                        // Rowset functions are tested by table before the keyword switch, so a
                        // token flagged in RowsetFunctionTokens goes there even if it is also one
                        // of the switch's keywords.
                        if (RowsetFunctionTokens[(int)LookAheadToken.Id] != 0)
                        {
                            CompoundNode rowset;
                            if (!ParseRowsetFunctionWithAlias(out rowset))
                            {
                                return false;
                            }
                            result.OptionClause = rowset;
                            result.SetSourceType(TableSourceType.Rowset);
                            break;
                        }
                        switch (GetLookAheadTokenKind())
                        {
                            case TokenId.Generate_Series:
                                TripleChildNode generateSeries;
                                if (!ParseConvertArguments(out generateSeries))
                                {
                                    return false;
                                }
                                result.OrderClause = generateSeries;
                                result.SetSourceType(TableSourceType.GenerateSeries);
                                break;
                            case TokenId.Openjson:
                                TableOptionsNode5 openJson;
                                if (!ParseOpenRowsetClause(out openJson))
                                {
                                    return false;
                                }
                                result.TailClause = openJson;
                                result.SetSourceType(TableSourceType.OpenJson);
                                break;
                            case TokenId.Predict:
                                QuadPartNode predict;
                                if (!ParsePredictFunction(out predict))
                                {
                                    return false;
                                }
                                result.LockClause = predict;
                                result.SetSourceType(TableSourceType.Predict);
                                break;
                            case TokenId.String_Split:
                                AssignmentNode3 stringSplit;
                                if (!ParseStringSplitFunction(out stringSplit))
                                {
                                    return false;
                                }
                                result.AnnotationNode = stringSplit;
                                result.SetSourceType(TableSourceType.StringSplit);
                                break;
                            default:
                                // Because && binds tighter than ||, a data type name counts only
                                // when the token after it is an opening parenthesis, while the
                                // other tests stand alone. An identifier, two colons, or an
                                // identifier followed by a colon all lead to ParseTableAlias.
                                if (FunctionTableTokens[(int)LookAheadToken.Id] != 0 || AheadIsTokenSequence(TokenId.Colon, TokenId.Colon) || AheadIsTokenSequence(TokenId.Identifier, TokenId.Colon) || AheadIsIdentifier() || AheadIsDataTypeName() && AheadTwoIs(TokenId.OpenParen))
                                {
                                    TripleOperandNode userDefinedFunction;
                                    if (!ParseTableAlias(out userDefinedFunction))
                                    {
                                        return false;
                                    }
                                    result.PivotClause = userDefinedFunction;
                                    result.SetSourceType(TableSourceType.UserDefinedFunction);
                                    break;
                                }
                                // Nothing matched, and the source fails here without this method
                                // having consumed a token.
                                return false;
                        }
                        break;
                    }
                    // A table name may start with a token flagged in TableNameTokens as well as
                    // with an identifier.
                    if (TableNameTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
                    {
                        NamedObjectReference tableNameAlias;
                        if (!ParseTableNameAlias(out tableNameAlias))
                        {
                            return false;
                        }
                        result.TableReference = tableNameAlias;
                        result.SetSourceType(TableSourceType.TableNameAlias);
                        break;
                    }
                    return false;
                }
        }
        // The loop runs while the lookahead is flagged in TableSourceContinuationTokens. PIVOT and
        // UNPIVOT wrap the current result, and every other flagged token must also be flagged in
        // JoinTokens, or the source fails.
        while (TableSourceContinuationTokens[(int)LookAheadToken.Id] != 0)
        {
            nextToken = GetLookAheadTokenKind();
            switch (nextToken)
            {
                case TokenId.Pivot:
                    {
                        if (!ParseAliasedReference(out pivotedClause))
                        {
                            return false;
                        }
                        // The pivot clause gets the source parsed so far, and a new wrapper takes
                        // its place, so a second PIVOT wraps the first. The wrapper starts with
                        // the old start range.
                        pivotedClause.Source = result;
                        TableSourceNode obj = new TableSourceNode(result.TextRange);
                        obj.SetSourceType(TableSourceType.Pivot);
                        obj.HintClause = pivotedClause;
                        result = obj;
                        break;
                    }
                case TokenId.Unpivot:
                    {
                        if (!ParseAliasedReference(out unpivotedClause))
                        {
                            return false;
                        }
                        // UNPIVOT mirrors PIVOT: the current result is stored in First and the
                        // clause in ForClause.
                        unpivotedClause.First = result;
                        TableSourceNode @out = new TableSourceNode(result.TextRange);
                        @out.SetSourceType(TableSourceType.Unpivot);
                        @out.ForClause = unpivotedClause;
                        result = @out;
                        break;
                    }
                default:
                    {
                        if (JoinTokens[(int)LookAheadToken.Id] == 0)
                        {
                            return false;
                        }
                        // condition stays null for CROSS JOIN, CROSS APPLY and OUTER APPLY, which
                        // take no ON clause.
                        SqlExpression condition = null;
                        if (!ParseJoinClause(out qualifiedClause))
                        {
                            return false;
                        }
                        // The right operand is parsed by a recursive call that runs its own
                        // continuation loop. Whatever that loop accepts before returning becomes
                        // part of the right operand, and the condition is read only afterwards.
                        if (!ParseTableSource(out right))
                        {
                            return false;
                        }
                        joinType = qualifiedClause.GetJoinType();
                        // Only the inner join and the three outer joins carry a condition.
                        bool hasCondition = joinType == TableJoinType.InnerJoin || joinType == TableJoinType.LeftOuterJoin || joinType == TableJoinType.FullOuterJoin || joinType == TableJoinType.RightOuterJoin;
                        if (hasCondition)
                        {
                            // ON must follow the right operand before the condition is parsed.
                            if (!TryConsumeToken(TokenId.On))
                            {
                                return false;
                            }
                            if (!ParseBooleanExpression(out condition))
                            {
                                return false;
                            }
                        }
                        // The joined node's range spans both operands, while the ContextMergeNode
                        // inside starts with the left operand's range only. Example: for a JOIN b
                        // ON p, Left is a, Right is b, Modifier holds the InnerJoin operator and
                        // Target holds p.
                        TableSourceNode joinedTable = new TableSourceNode(result.TextRange.MergeWith(right.TextRange));
                        joinedTable.SetSourceType(TableSourceType.JoinedTable);
                        joinedTable.JoinedTable = new ContextMergeNode(result.TextRange)
                        {
                            Left = result,
                            Right = right,
                            Modifier = qualifiedClause,
                            Target = condition
                        };
                        result = joinedTable;
                        break;
                    }
            }
        }
        // Only the outermost node gets its EndOffset here; nodes wrapped inside it keep the ends
        // they were given when they were created or parsed.
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips a leading token without checking it, then reads one or more parenthesized expression
    /// lists separated by commas into Entries. Example: after the leading token, (1, 2), (3, 4)
    /// yields two entries; a trailing comma with no list after it fails.
    /// </summary>
    private bool ParseItemList(out EntryListNode3 result)
    {
        result = new EntryListNode3(LookAheadToken.TextRange);
        Advance();
        if (!ParseParenthesizedExpressionList(out var first))
        {
            return false;
        }
        result.Entries.Add(first);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseParenthesizedExpressionList(out var second))
            {
                return false;
            }
            result.Entries.Add(second);
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Turns the next token into a SimpleName using its text and range. The token kind is not
    /// checked and the method always returns true, so the caller must make sure the lookahead is a
    /// TempVar token, as ParseTableNameAlias does.
    /// </summary>
    private bool ParseTempVariable(out SimpleName result)
    {
        result = null;
        Advance();
        result = new SimpleName(TokenText, Token.TextRange);
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips a leading token without checking it, then takes either the PRIMARY keyword or an
    /// identifier; anything else fails.
    /// </summary>
    private bool ParseNameOrPrimary(out NameNode result)
    {
        result = new NameNode(LookAheadToken.TextRange);
        Advance();
        if (GetLookAheadTokenKind() == TokenId.Primary)
        {
            Advance();
            // TokenText and Token now refer to PRIMARY, the token just consumed, so the reference
            // carries the keyword's own text.
            result.Reference = new SimpleName(TokenText, Token.TextRange);
        }
        else if (AheadIsIdentifier())
        {
            SimpleName columnName;
            if (!ParseIdentifier2(out columnName))
            {
                return false;
            }
            result.Reference = columnName;
        }
        else
        {
            return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips a leading token without checking it and, when the next token is flagged in
    /// VariableAssignmentTokens, reads three comma-separated parts into Open, Body and Close. If
    /// that token is not flagged, true is returned with all three parts unset and only the leading
    /// token consumed.
    /// </summary>
    private bool ParseThrowStatement(out DelimitedStatement result)
    {
        result = new DelimitedStatement(LookAheadToken.TextRange);
        Advance();
        if (VariableAssignmentTokens[(int)LookAheadToken.Id] != 0)
        {
            // UnaryExpressionTokens is tested first, so a local variable takes the raw-text path
            // only if its token id is not flagged there; the last part follows the same order.
            if (UnaryExpressionTokens[(int)LookAheadToken.Id] != 0)
            {
                SqlExpression open;
                if (!ParseUnaryExpression(out open))
                {
                    return false;
                }
                result.Open = open;
            }
            else if (GetLookAheadTokenKind() == TokenId.LocalVar)
            {
                SimpleName open;
                if (!ParseRawTokenText(out open))
                {
                    return false;
                }
                result.Open = open;
            }
            else
            {
                return false;
            }
            if (!TryConsumeToken(TokenId.Comma))
            {
                return false;
            }
            // The middle part is narrower: it must be a local variable or a string literal, never
            // a general expression.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                    SimpleName variableBody;
                    if (!ParseRawTokenText(out variableBody))
                    {
                        return false;
                    }
                    result.Body = variableBody;
                    break;
                case TokenId.StringLiteral:
                    QuotedStringLiteral literalBody;
                    if (!ParseStringLiteral(out literalBody))
                    {
                        return false;
                    }
                    result.Body = literalBody;
                    break;
                default:
                    return false;
            }
            if (!TryConsumeToken(TokenId.Comma))
            {
                return false;
            }
            if (UnaryExpressionTokens[(int)LookAheadToken.Id] != 0)
            {
                SqlExpression close;
                if (!ParseUnaryExpression(out close))
                {
                    return false;
                }
                result.Close = close;
            }
            else if (GetLookAheadTokenKind() == TokenId.LocalVar)
            {
                SimpleName close;
                if (!ParseRawTokenText(out close))
                {
                    return false;
                }
                result.Close = close;
            }
            else
            {
                return false;
            }
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses a TOP form whose count must be in parentheses: the leading keyword is skipped without
    /// a check, then come the parenthesized expression and an optional PERCENT, recorded with
    /// SetEnabled(true). Example: TOP (5) PERCENT sets Condition to 5 and Enabled; TOP 5 fails at
    /// the parenthesis check.
    /// </summary>
    private bool ParseTopClause(out ToggleOptionNode result)
    {
        result = new ToggleOptionNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
        {
            return false;
        }
        SqlExpression value;
        if (!ParseBooleanExpression(out value))
        {
            return false;
        }
        result.Condition = value;
        if (!TryConsumeToken(TokenId.CloseParen))
        {
            return false;
        }
        if (GetLookAheadTokenKind() == TokenId.Percent)
        {
            Advance();
            result.SetEnabled(true);
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseTopWithTies(out ToggleOptionNode result)
    {
        result = new ToggleOptionNode(LookAheadToken.TextRange);
        Advance();
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            SqlExpression value;
            if (!ParseBooleanExpression(out value))
            {
                return false;
            }
            result.Condition = value;
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }
        else if (NumericLiteralTokens[(int)LookAheadToken.Id] != 0)
        {
            // Without parentheses only a token flagged in NumericLiteralTokens is accepted, and it
            // is parsed as a literal rather than as an expression.
            NamedNode literal;
            if (!ParseNumericLiteral(out literal))
            {
                return false;
            }
            result.Condition = literal;
        }
        else
        {
            return false;
        }
        if (GetLookAheadTokenKind() == TokenId.Percent)
        {
            Advance();
            result.SetEnabled(true);
        }
        // WITH must be followed by TIES here; WITH followed by anything else fails the whole
        // clause after WITH was consumed.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Ties))
            {
                return false;
            }
            result.SetForced(true);
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
}
