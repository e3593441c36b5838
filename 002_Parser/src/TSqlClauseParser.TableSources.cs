/*
 * Turns T-SQL tokens into syntax nodes for the table sources of a query. ParseTableSource is the
 * entry point: it picks the kind of source from the lookahead, calls a helper such as
 * ParseTableNameWithAlias or ParseDerivedTable, and then loops to wrap the result in PIVOT,
 * UNPIVOT or join nodes, recursing for each right operand. All the methods share one token cursor:
 * Advance and TryConsumeToken move it, and GetLookAheadTokenKind and the Ahead* checks read
 * without moving it. Each parser creates its node at the lookahead's range, and on success closes
 * it with the end of the last consumed token. On failure a parser returns false without rewinding,
 * so any caller that wants to try another path must save Offset and restore it with GoToOffset
 * itself.
 */
using Parser.TSQL.Base;

/// <summary>
/// Parser component for table source definitions and JOIN operations
/// </summary>
internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    #region Foreign Key

    /// <summary>Parses FOREIGN KEY ( column [ ,...n ] ) REFERENCES table [ ( column [ ,...n ] ) ] [ ON { DELETE | UPDATE } action ]... [ NOT FOR REPLICATION ]</summary>
    private bool ParseForeignKeyConstraint(out ForeignKeyConstraint constraint)
    {
        // The node starts at the lookahead's range. If any step below fails, the method returns
        // false, the partly filled node stays in the out parameter, and the tokens already read
        // stay consumed.
        constraint = new ForeignKeyConstraint(LookAheadToken.TextRange);

        if (!TryConsumeToken(TokenId.Foreign))
            return false;
        if (!TryConsumeToken(TokenId.Key))
            return false;
        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        if (!ParseVariableOrIdentifier(out var column))
            return false;
        constraint.Columns.Add(column);
        // The local column list needs at least one entry. Each comma must be followed by another
        // name, so a list ending in a comma fails at the next ParseVariableOrIdentifier.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            if (!TryConsumeToken(TokenId.Comma))
                return false;
            if (!ParseVariableOrIdentifier(out var nextColumn))
                return false;
            constraint.Columns.Add(nextColumn);
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;
        if (!TryConsumeToken(TokenId.References))
            return false;

        // The referenced table is parsed as a column reference, so it may be a multi-part name
        // such as dbo.Orders.
        if (!ParseColumnReference(out FullyQualifiedNameNode referencedTable))
            return false;
        constraint.ReferencedTable = referencedTable;

        // [ ( ref_column [ ,...n ] ) ]
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            if (!TryConsumeToken(TokenId.OpenParen))
                return false;
            if (!ParseVariableOrIdentifier(out var referencedColumn))
                return false;
            constraint.ReferencedColumns.Add(referencedColumn);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                if (!TryConsumeToken(TokenId.Comma))
                    return false;
                if (!ParseVariableOrIdentifier(out var nextReferencedColumn))
                    return false;
                constraint.ReferencedColumns.Add(nextReferencedColumn);
            }
            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
        }

        // [ ON DELETE { NO ACTION | CASCADE | SET NULL | SET DEFAULT } ] [ ON UPDATE { ... } ]
        while (GetLookAheadTokenKind() == TokenId.On)
        {
            if (!TryConsumeToken(TokenId.On))
                return false;

            // The ON keyword is already consumed here. Anything other than DELETE or UPDATE after
            // it fails the whole constraint instead of leaving ON for a caller.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Delete:
                    Advance();
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Cascade:
                            Advance();
                            constraint.SetDeleteAction(ForeignKeyAction.Cascade);
                            break;
                        // SET must be followed by DEFAULT or NULL. For example, ON DELETE SET NULL
                        // consumes three tokens after ON and records SetNull.
                        case TokenId.Set:
                            Advance();
                            switch (GetLookAheadTokenKind())
                            {
                                case TokenId.Default:
                                    Advance();
                                    constraint.SetDeleteAction(ForeignKeyAction.SetDefault);
                                    break;
                                case TokenId.Null:
                                    Advance();
                                    constraint.SetDeleteAction(ForeignKeyAction.SetNull);
                                    break;
                                default:
                                    return false;
                            }
                            break;
                        // NO must be followed by ACTION. NO alone fails.
                        case TokenId.No:
                            Advance();
                            if (!TryConsumeToken(TokenId.Action))
                                return false;
                            constraint.SetDeleteAction(ForeignKeyAction.NoAction);
                            break;
                        default:
                            return false;
                    }
                    break;
                // Mirrors the DELETE branch token for token, but stores the result through
                // SetUpdateAction.
                case TokenId.Update:
                    Advance();
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Cascade:
                            Advance();
                            constraint.SetUpdateAction(ForeignKeyAction.Cascade);
                            break;
                        case TokenId.Set:
                            Advance();
                            switch (GetLookAheadTokenKind())
                            {
                                case TokenId.Default:
                                    Advance();
                                    constraint.SetUpdateAction(ForeignKeyAction.SetDefault);
                                    break;
                                case TokenId.Null:
                                    Advance();
                                    constraint.SetUpdateAction(ForeignKeyAction.SetNull);
                                    break;
                                default:
                                    return false;
                            }
                            break;
                        case TokenId.No:
                            Advance();
                            if (!TryConsumeToken(TokenId.Action))
                                return false;
                            constraint.SetUpdateAction(ForeignKeyAction.NoAction);
                            break;
                        default:
                            return false;
                    }
                    break;
                default:
                    return false;
            }
        }

        // [ NOT FOR REPLICATION ]
        if (GetLookAheadTokenKind() == TokenId.Not)
        {
            if (!TryConsumeToken(TokenId.Not))
                return false;
            if (!TryConsumeToken(TokenId.For))
                return false;
            if (!TryConsumeToken(TokenId.Replication))
                return false;
            constraint.SetNotForReplication(true);
        }

        // Token is the last consumed token at this point, so the node ends after the final keyword
        // or parenthesis that was read.
        constraint.EndOffset = Token.EndOffset;
        return true;
    }
    #endregion Foreign Key


    #region Table Hints

    /// <summary>Parses a single limited table hint (NOLOCK, TABLOCK, HOLDLOCK, ...)</summary>
    private bool ParseTableHint(out TableHintNode hint)
    {
        hint = new TableHintNode(LookAheadToken.TextRange);

        // Maps the lookahead token to a limited hint kind without consuming it. For example,
        // NOLOCK gives TableHintLimitedType.NoLock, and any token not listed gives null.
        TableHintLimitedType? hintType = GetLookAheadTokenKind() switch
        {
            TokenId.Keepidentity => TableHintLimitedType.KeepIdentity,
            TokenId.Keepdefaults => TableHintLimitedType.KeepDefaults,
            TokenId.Fastfirstrow => TableHintLimitedType.FastFirstRow,
            TokenId.Holdlock => TableHintLimitedType.HoldLock,
            TokenId.Ignore_Constraints => TableHintLimitedType.IgnoreConstraints,
            TokenId.Ignore_Triggers => TableHintLimitedType.IgnoreTriggers,
            TokenId.Noexpand => TableHintLimitedType.NoExpand,
            TokenId.Nowait => TableHintLimitedType.NoWait,
            TokenId.Paglock => TableHintLimitedType.PagLock,
            TokenId.Readcommitted => TableHintLimitedType.ReadCommitted,
            TokenId.Readcommittedlock => TableHintLimitedType.ReadCommittedLock,
            TokenId.Readpast => TableHintLimitedType.ReadPast,
            TokenId.Repeatableread => TableHintLimitedType.RepeatableRead,
            TokenId.Rowlock => TableHintLimitedType.RowLock,
            TokenId.Serializable => TableHintLimitedType.Serializable,
            TokenId.Tablock => TableHintLimitedType.TabLock,
            TokenId.Tablockx => TableHintLimitedType.TabLockX,
            TokenId.Updlock => TableHintLimitedType.UpdLock,
            TokenId.Xlock => TableHintLimitedType.XLock,
            TokenId.Nolock => TableHintLimitedType.NoLock,
            TokenId.Snapshot => TableHintLimitedType.Snapshot,
            _ => null,
        };
        // On no match the cursor has not moved, so a caller can test for a hint this way at no
        // cost.
        if (hintType == null)
            return false;

        Advance();
        hint.SetHintType(hintType.Value);

        hint.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>Parses WITH ( table_hint [ [ , ] ...n ] ); the leading keyword is always skipped</summary>
    private bool ParseNameList(out WithOptions options)
    {
        // The first Advance skips the leading token without checking it, so callers must call this
        // only when the lookahead is already the keyword the list starts with.
        options = new WithOptions(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;
        if (!ParseTableHintClause(out var first))
            return false;
        options.Elements.Add(first);

        // A separating comma is only consumed inside this loop. So a comma-separated list
        // continues only if TableHintClauseFirstTokens marks the comma itself. Hints written with
        // no comma, such as (NOLOCK ROWLOCK), are also accepted.
        while (TableHintClauseFirstTokens[(int)LookAheadToken.Id] != 0)
        {
            if (GetLookAheadTokenKind() == TokenId.Comma)
                Advance();
            if (!ParseTableHintClause(out var next))
                return false;
            options.Elements.Add(next);
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        options.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>Parses ( limited_table_hint [ [ , ] ...n ] ) after the leading keyword</summary>
    private bool ParseTableHintList(out ElementListNode hints)
    {
        // Like ParseNameList, but each element is a single limited hint from ParseTableHint, and
        // the loop is driven by TableHintFirstTokens.
        hints = new ElementListNode(LookAheadToken.TextRange);
        Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;
        if (!ParseTableHint(out var first))
            return false;
        hints.Items.Add(first);

        // A comma followed by something that is not a hint makes ParseTableHint fail, so a
        // trailing comma before the closing parenthesis fails the whole list.
        while (TableHintFirstTokens[(int)LookAheadToken.Id] != 0)
        {
            if (GetLookAheadTokenKind() == TokenId.Comma)
                Advance();
            if (!ParseTableHint(out var next))
                return false;
            hints.Items.Add(next);
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        hints.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>Parses [ WITH ] ( table_hint [ [ , ] ...n ] )</summary>
    private bool ParseOptionalWithNameList(out WithOptions options)
    {
        // WITH is optional here, so a bare parenthesized hint list also parses.
        // ParseTableNameWithAlias calls this when the lookahead is either WITH or an open
        // parenthesis.
        options = new WithOptions(LookAheadToken.TextRange);
        if (GetLookAheadTokenKind() == TokenId.With)
            Advance();

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;
        if (!ParseTableHintClause(out var first))
            return false;
        options.Elements.Add(first);

        while (TableHintClauseFirstTokens[(int)LookAheadToken.Id] != 0)
        {
            if (GetLookAheadTokenKind() == TokenId.Comma)
                Advance();
            if (!ParseTableHintClause(out var next))
                return false;
            options.Elements.Add(next);
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        options.EndOffset = Token.EndOffset;
        return true;
    }
    #endregion Table Hints


    #region Joins

    /// <summary>Parses the join operator: [ INNER | { LEFT | RIGHT | FULL } [ OUTER ] ] [ join_hint ] JOIN | CROSS JOIN | CROSS APPLY | OUTER APPLY</summary>
    private bool ParseJoinClause(out TableJoinNode2 join)
    {
        join = new TableJoinNode2(LookAheadToken.TextRange);

        // There are three shapes. CROSS is followed by JOIN or APPLY. LEFT, RIGHT and FULL take an
        // optional OUTER. INNER, a bare JOIN, and OUTER APPLY are handled in the last branch.
        if (GetLookAheadTokenKind() == TokenId.Cross)
        {
            Advance();
            // A join hint is parsed only when JoinHintFirstTokens marks the lookahead. For
            // example, CROSS HASH JOIN records Hash as the hint and CrossJoin as the join type.
            if (JoinHintFirstTokens[(int)LookAheadToken.Id] != 0)
            {
                if (!ParseJoinHint(out var crossHint))
                    return false;
                join.SetJoinHintType(crossHint);
            }

            switch (GetLookAheadTokenKind())
            {
                case TokenId.Join:
                    Advance();
                    join.SetJoinType(TableJoinType.CrossJoin);
                    break;
                case TokenId.Apply:
                    Advance();
                    join.SetJoinType(TableJoinType.CrossApply);
                    break;
                // CROSS followed by anything other than JOIN or APPLY fails after CROSS and any
                // hint have been consumed.
                default:
                    return false;
            }
        }
        else if (OuterJoinFirstTokens[(int)LookAheadToken.Id] != 0)
        {
            // The join type is set before OUTER, the hint and JOIN are checked. So LEFT OUTER
            // MERGE JOIN gives LeftOuterJoin with the Merge hint, and LEFT followed by something
            // else fails with the type already set.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Left:
                    Advance();
                    join.SetJoinType(TableJoinType.LeftOuterJoin);
                    break;
                case TokenId.Right:
                    Advance();
                    join.SetJoinType(TableJoinType.RightOuterJoin);
                    break;
                case TokenId.Full:
                    Advance();
                    join.SetJoinType(TableJoinType.FullOuterJoin);
                    break;
                default:
                    return false;
            }

            // OUTER is optional here, so LEFT JOIN and LEFT OUTER JOIN give the same node.
            if (GetLookAheadTokenKind() == TokenId.Outer)
                Advance();

            if (JoinHintFirstTokens[(int)LookAheadToken.Id] != 0)
            {
                if (!ParseJoinHint(out var outerHint))
                    return false;
                join.SetJoinHintType(outerHint);
            }

            if (!TryConsumeToken(TokenId.Join))
                return false;
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Inner:
                    Advance();
                    if (JoinHintFirstTokens[(int)LookAheadToken.Id] != 0)
                    {
                        if (!ParseJoinHint(out var innerHint))
                            return false;
                        join.SetJoinHintType(innerHint);
                    }
                    if (!TryConsumeToken(TokenId.Join))
                        return false;
                    join.SetJoinType(TableJoinType.InnerJoin);
                    break;
                // A bare JOIN is recorded as InnerJoin, the same as INNER JOIN.
                case TokenId.Join:
                    Advance();
                    join.SetJoinType(TableJoinType.InnerJoin);
                    break;
                // In this branch OUTER must be followed by APPLY.
                case TokenId.Outer:
                    Advance();
                    if (!TryConsumeToken(TokenId.Apply))
                        return false;
                    join.SetJoinType(TableJoinType.OuterApply);
                    break;
                default:
                    return false;
            }
        }

        join.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>Parses a join hint: MERGE | REDUCE | LOOP | HASH | REMOTE | REPLICATE | REDISTRIBUTE</summary>
    private bool ParseJoinHint(out TableJoinHintType? hint)
    {
        // Maps the lookahead to a join hint kind without consuming it. An unlisted token gives
        // null and a false result, with the cursor unchanged.
        hint = GetLookAheadTokenKind() switch
        {
            TokenId.Merge => TableJoinHintType.Merge,
            TokenId.Reduce => TableJoinHintType.Reduce,
            TokenId.Loop => TableJoinHintType.Loop,
            TokenId.Hash => TableJoinHintType.Hash,
            TokenId.Remote => TableJoinHintType.Remote,
            TokenId.Replicate => TableJoinHintType.Replicate,
            TokenId.Redistribute => TableJoinHintType.Redistribute,
            _ => null,
        };
        if (hint == null)
            return false;

        Advance();
        return true;
    }
    #endregion Joins


    #region Table Name

    /// <summary>Parses table_or_view_name [ FOR SYSTEM_TIME ... ] [ WITH ( hints ) ] [ [ AS ] alias ] [ TABLESAMPLE ... ] [ WITH ( hints ) ]</summary>
    private bool ParseTableNameWithAlias(out NamedObjectReference reference)
    {
        reference = new NamedObjectReference(LookAheadToken.TextRange);

        // The table or view name is read as a column reference, so multi-part names are accepted.
        if (!ParseColumnReference(out FullyQualifiedNameNode name))
            return false;
        reference.Name = name;

        // [ FOR SYSTEM_TIME <system_time> ]
        if (AheadIsTokenSequence(TokenId.For, TokenId.System_Time))
        {
            Advance();
            if (!TryConsumeToken(TokenId.System_Time))
                return false;
            if (!ParseTemporalTableClause(out var period))
                return false;
            reference.Schema = period;
        }

        // Hints may come before the alias, as in t WITH (NOLOCK) AS x, or after the alias and
        // TABLESAMPLE, which is checked further below.
        var kind = GetLookAheadTokenKind();
        if (kind == TokenId.OpenParen || kind == TokenId.With && AheadTwoIs(TokenId.OpenParen))
        {
            if (!ParseOptionalWithNameList(out var leadingHints))
                return false;
            reference.Database = leadingHints;
        }

        // [ [ AS ] table_alias ]
        kind = GetLookAheadTokenKind();
        // An alias is tried only when the lookahead is AS, a TempVar or an identifier, and not
        // when a WINDOW token is ahead, so a following WINDOW clause is not taken as the alias.
        if ((kind == TokenId.TempVar || kind == TokenId.As || AheadIsIdentifier())
            && !AheadIsTokenSequence(TokenId.Window))
        {
            // After AS, an alias must follow. AS followed by anything other than an identifier or
            // a TempVar makes the method return false.
            if (GetLookAheadTokenKind() == TokenId.As)
                Advance();

            if (AheadIsIdentifier())
            {
                if (!ParseObjectNameToken(out var alias))
                    return false;
                reference.Alias = alias;
            }
            else if (GetLookAheadTokenKind() == TokenId.TempVar)
            {
                // A TempVar alias is taken as one raw token through ParseIdentifier, which keeps
                // the token text as it is.
                if (!ParseIdentifier(out var tempAlias))
                    return false;
                reference.Alias = tempAlias;
            }
            else
            {
                return false;
            }
        }

        // [ <tablesample_clause> ]
        if (GetLookAheadTokenKind() == TokenId.Tablesample)
        {
            // ParseTableSample consumes the TABLESAMPLE keyword itself.
            if (!ParseTableSample(out var sample))
                return false;
            reference.Owner = sample;
        }

        kind = GetLookAheadTokenKind();
        if (kind == TokenId.OpenParen || kind == TokenId.With && AheadTwoIs(TokenId.OpenParen))
        {
            if (!ParseOptionalWithNameList(out var trailingHints))
                return false;
            reference.Database = trailingHints;
        }

        reference.EndOffset = Token.EndOffset;
        return true;
    }
    #endregion Table Name


    #region Table Options

    /// <summary>Parses a table option: { CLUSTERED ... | HEAP } | DISTRIBUTION = ... | PARTITION ( ... ) | LOCATION = ...</summary>
    private bool ParseTableOption(out TableOptionsNode2 option)
    {
        option = new TableOptionsNode2(LookAheadToken.TextRange);

        var kind = GetLookAheadTokenKind();
        // CLUSTERED and HEAP both go to ParseClusteringOption. Each kind is stored in its own slot
        // (First to Fourth) and tagged with SetTableOptionType, so readers must pick the slot that
        // matches the type.
        if (kind == TokenId.Clustered || kind == TokenId.Heap)
        {
            if (!ParseClusteringOption(out var clustering))
                return false;
            option.First = clustering;
            option.SetTableOptionType(Parser.TSQL.Synapse.TableOptionType.Clustering);
        }
        else
        {
            // DISTRIBUTION, PARTITION and LOCATION are passed to their parsers with the keyword
            // still unconsumed. Any other token fails without consuming anything.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Distribution:
                    if (!ParseDistributionOption(out var distribution))
                        return false;
                    option.Second = distribution;
                    option.SetTableOptionType(Parser.TSQL.Synapse.TableOptionType.Distribution);
                    break;
                case TokenId.Partition:
                    if (!ParsePartitionOption(out var partition))
                        return false;
                    option.Third = partition;
                    option.SetTableOptionType(Parser.TSQL.Synapse.TableOptionType.Partition);
                    break;
                case TokenId.Location:
                    if (!ParseLocationOption(out var location))
                        return false;
                    option.Fourth = location;
                    option.SetTableOptionType(Parser.TSQL.Synapse.TableOptionType.Location);
                    break;
                default:
                    return false;
            }
        }

        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>Parses TABLESAMPLE [ SYSTEM ] ( sample_number [ PERCENT | ROWS ] ) [ REPEATABLE ( repeat_seed ) ]</summary>
    private bool ParseTableSample(out TableSampleNode sample)
    {
        sample = new TableSampleNode(LookAheadToken.TextRange);
        // Skips the TABLESAMPLE keyword without checking it. The sample type starts as Percent, so
        // a size with no unit keyword counts as a percentage.
        Advance();
        sample.SetSampleType(TableSampleType.Percent);

        if (GetLookAheadTokenKind() == TokenId.System)
        {
            Advance();
            sample.SetIsRepeatable(true);
        }

        if (!TryConsumeToken(TokenId.OpenParen))
            return false;
        // The sample size is a full OR-level expression, so TABLESAMPLE (10 + 5 PERCENT) reads 10
        // + 5 as the size.
        if (!ParseOrExpression(out var size))
            return false;
        sample.SizeNode = size;

        // PERCENT keeps the default. ROWS switches to Rows. Any other token is left for the
        // closing parenthesis check.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Percent:
                Advance();
                break;
            case TokenId.Rows:
                Advance();
                sample.SetSampleType(TableSampleType.Rows);
                break;
        }

        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        // The REPEATABLE seed is optional. When REPEATABLE is present, it needs a parenthesized
        // expression, which is stored in SeedNode.
        if (GetLookAheadTokenKind() == TokenId.Repeatable)
        {
            Advance();
            if (!TryConsumeToken(TokenId.OpenParen))
                return false;
            if (!ParseOrExpression(out var seed))
                return false;
            sample.SeedNode = seed;
            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
        }

        sample.EndOffset = Token.EndOffset;
        return true;
    }
    #endregion Table Options


    #region Table Source

    /// <summary>Parses a table source followed by any PIVOT, UNPIVOT and JOIN operators</summary>
    private bool ParseTableSource(out TableSourceNode source)
    {
        // Each kind of source is stored in a different property of the node and tagged with
        // SetSourceType. Consumers must read the property that matches GetSourceType.
        source = new TableSourceNode(LookAheadToken.TextRange);

        var kind = GetLookAheadTokenKind();
        if (kind == TokenId.OpenParen)
        {
            // derived table, otherwise a parenthesized joined table
            var offset = Offset;
            if (ParseDerivedTable(out var derivedTable))
            {
                source.SampleClause = derivedTable;
                source.SetSourceType(TableSourceType.DerivedTable);
            }
            else
            {
                // Rewinds to the open parenthesis, because ParseDerivedTable may have consumed
                // tokens before it failed.
                GoToOffset(offset);
            }

            if (source.GetSourceType() != TableSourceType.DerivedTable)
            {
                // Skips the open parenthesis and parses what is inside recursively. Only a joined
                // table or another parenthesized joined table is accepted there, so (t) alone
                // fails.
                Advance();
                if (!ParseTableSource(out var inner))
                    return false;
                var innerType = inner.GetSourceType();
                if (innerType != TableSourceType.JoinedTable
                    && innerType != TableSourceType.ParenthesizedJoinedTable)
                    return false;
                source.SetSourceType(TableSourceType.ParenthesizedJoinedTable);
                source.OperandTable = inner.JoinedTable ?? inner.OperandTable;
                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;
            }
        }
        else if (kind == TokenId.Openxml)
        {
            if (!ParseOpenRowset(out MultiPartNode openXml))
                return false;
            source.UnpivotClause = openXml;
            source.SetSourceType(TableSourceType.OpenXml);
        }
        else if (AheadIsTokenSequence(TokenId.Variable, TokenId.Dot))
        {
            if (!ParseSynonymDefinition(out var variableCall))
                return false;
            source.WithClause = variableCall;
            source.SetSourceType(TableSourceType.VariableFunctionCall);
        }
        else if (AheadIsTokenSequence(TokenId.Variable))
        {
            if (!ParseAliasedName(out var variable))
                return false;
            source.WhereClause = variable;
            source.SetSourceType(TableSourceType.Variable);
        }
        else if (!AheadIsTableWithHints())
        {
            kind = GetLookAheadTokenKind();
            // CONTAINSTABLE and FREETEXTTABLE share one parser. The rowset functions come next,
            // and then the named built-ins in the switch.
            if (kind == TokenId.Containstable || kind == TokenId.Freetexttable)
            {
                if (!ParseFullTextTableFunction(out var fullText))
                    return false;
                source.JoinHints = fullText;
                source.SetSourceType(TableSourceType.FullTextSearchFunction);
            }
            else if (RowsetFunctionFirstTokens[(int)LookAheadToken.Id] != 0)
            {
                if (!ParseRowsetTableSource(out var rowset))
                    return false;
                source.OptionClause = rowset;
                source.SetSourceType(TableSourceType.Rowset);
            }
            else
            {
                switch (kind)
                {
                    case TokenId.Generate_Series:
                        if (!ParseTripleArgumentFunction(out var series))
                            return false;
                        source.OrderClause = series;
                        source.SetSourceType(TableSourceType.GenerateSeries);
                        break;
                    case TokenId.Openjson:
                        if (!ParseOpenXmlClause(out var openJson))
                            return false;
                        source.TailClause = openJson;
                        source.SetSourceType(TableSourceType.OpenJson);
                        break;
                    case TokenId.Predict:
                        if (!ParsePredictFunction(out var predict))
                            return false;
                        source.LockClause = predict;
                        source.SetSourceType(TableSourceType.Predict);
                        break;
                    case TokenId.String_Split:
                        if (!ParseFullTextTableSource(out var stringSplit))
                            return false;
                        source.AnnotationNode = stringSplit;
                        source.SetSourceType(TableSourceType.StringSplit);
                        break;
                    default:
                        // The && binds tighter than the || operators, so a data type name counts
                        // only when a parenthesis follows it. A plain identifier also passes, so
                        // any identifier start that reaches here is tagged UserDefinedFunction.
                        if (!(UserDefinedFunctionFirstTokens[(int)LookAheadToken.Id] != 0
                            || AheadIsTokenSequence(TokenId.Colon, TokenId.Colon)
                            || AheadIsTokenSequence(TokenId.Identifier, TokenId.Colon)
                            || AheadIsIdentifier()
                            || AheadIsDataTypeName() && AheadTwoIs(TokenId.OpenParen)))
                            return false;
                        if (!ParseAliasedTableSource(out var function))
                            return false;
                        source.PivotClause = function;
                        source.SetSourceType(TableSourceType.UserDefinedFunction);
                        break;
                }
            }
        }
        else if (TableNameFirstTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseTableNameWithAlias(out var table))
                return false;
            source.TableReference = table;
            source.SetSourceType(TableSourceType.TableNameAlias);
        }
        else
        {
            return false;
        }

        // PIVOT | UNPIVOT | joined_table
        while (TableSourceContinuationTokens[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Pivot:
                    if (!ParseAliasedItem(out ThreePartNode2 pivot))
                        return false;
                    pivot.Source = source;
                    // The wrapper reuses the range of the source it wraps. The EndOffset set after
                    // the loop extends it over the operator.
                    var pivoted = new TableSourceNode(source.TextRange);
                    pivoted.SetSourceType(TableSourceType.Pivot);
                    pivoted.HintClause = pivot;
                    source = pivoted;
                    break;
                case TokenId.Unpivot:
                    if (!ParseNamedAlias(out var unpivot))
                        return false;
                    unpivot.First = source;
                    var unpivoted = new TableSourceNode(source.TextRange);
                    unpivoted.SetSourceType(TableSourceType.Unpivot);
                    unpivoted.ForClause = unpivot;
                    source = unpivoted;
                    break;
                default:
                    // A token that is marked as a continuation but cannot start a join ends the
                    // whole parse with false.
                    if (JoinFirstTokens[(int)LookAheadToken.Id] == 0)
                        return false;
                    if (!ParseJoinClause(out TableJoinNode2 join))
                        return false;
                    // The right operand is parsed by a recursive call, which runs this same loop.
                    // Any operators that the loop accepts after the right operand therefore attach
                    // to it before the outer join reads its condition.
                    if (!ParseTableSource(out var right))
                        return false;

                    // ON search_condition
                    SqlExpression condition = null;
                    var joinType = join.GetJoinType();
                    if (joinType == TableJoinType.InnerJoin
                        || joinType == TableJoinType.LeftOuterJoin
                        || joinType == TableJoinType.FullOuterJoin
                        || joinType == TableJoinType.RightOuterJoin)
                    {
                        if (!TryConsumeToken(TokenId.On))
                            return false;
                        if (!ParseScalarExpression(out condition))
                            return false;
                    }

                    // The joined node spans from the start of the left source to the end of the
                    // right source.
                    var joined = new TableSourceNode(source.TextRange.MergeWith(right.TextRange));
                    joined.SetSourceType(TableSourceType.JoinedTable);
                    joined.JoinedTable = new ContextMergeNode(source.TextRange)
                    {
                        Left = source,
                        Right = right,
                        Modifier = join,
                        Target = condition,
                    };
                    source = joined;
                    break;
            }
        }

        source.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>Parses a comma separated list of arguments after the leading token</summary>
    private bool ParseItemList(out EntryListNode3 list)
    {
        // The first Advance skips the leading token without checking it. At least one argument is
        // required after it, and no closing token is consumed here.
        list = new EntryListNode3(LookAheadToken.TextRange);
        Advance();

        if (!ParseExecuteArguments(out var first))
            return false;
        list.Entries.Add(first);

        // Each comma must be followed by another argument. A trailing comma makes the whole list
        // fail.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseExecuteArguments(out var next))
                return false;
            list.Entries.Add(next);
        }

        list.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>Consumes the next token as a simple name</summary>
    private bool ParseIdentifier(out SimpleName identifier)
    {
        // Consumes whatever token comes next, without checking its kind, and always succeeds.
        // Callers must check the lookahead first, as ParseTableNameWithAlias does for a TempVar.
        Advance();
        // After Advance, Token and TokenText refer to the token just consumed, so the name has
        // that token's text and range.
        identifier = new SimpleName(TokenText, Token.TextRange);
        identifier.EndOffset = Token.EndOffset;
        return true;
    }
    #endregion Table Source
}
