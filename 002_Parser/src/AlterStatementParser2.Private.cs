/*
 * Turns tokens into syntax nodes for the table side of statements: foreign key clauses, table and
 * join hints, join operators, named tables, table samples, warehouse table options and full table
 * sources. Most methods build their node from the lookahead range first, so the out value exists
 * even on failure. They consume tokens with Advance or TryConsumeToken, return false at the first
 * unexpected token, and on success set EndOffset from the last consumed token.
 * ParseJoinedTableSource is the hub: it picks a source kind, calls the narrower parsers, recurses
 * for parenthesized and right-hand operands, and wraps results in pivot and join nodes.
 */
using Base = Parser.TSQL.Base;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    /// <summary>
    /// Parses FOREIGN KEY (cols) REFERENCES table [(cols)], then any number of ON DELETE or ON
    /// UPDATE actions and an optional NOT FOR REPLICATION. For FOREIGN KEY (a, b) REFERENCES dbo.T
    /// (x, y) ON DELETE CASCADE NOT FOR REPLICATION the node gets Columns [a, b], ReferencedTable
    /// dbo.T, ReferencedColumns [x, y], delete action Cascade and the replication flag set. The two
    /// column lists are not compared in length here.
    /// </summary>
    private bool ParseForeignKeyConstraint(out ForeignKeyConstraint a)
    {
        Base.TokenId id;

        // The node is created before any token is checked, so the caller always receives a node,
        // only partly filled when false is returned, starting at the FOREIGN token's range.
        var lt = LookAheadToken;
        a = new ForeignKeyConstraint(lt.TextRange);

        if (!TryConsumeToken(Base.TokenId.Foreign)) { return false; }
        if (!TryConsumeToken(Base.TokenId.Key)) { return false; }
        if (!TryConsumeToken(Base.TokenId.OpenParen)) { return false; }
        SimpleName first;
        if (!ParseIdentifierOrVariable(out first)) { return false; }
        a.Columns.Add(first);
        // Each comma must be followed by another column; a trailing comma before the close paren
        // makes ParseIdentifierOrVariable fail.
        while (GetLookAheadTokenKind() == Base.TokenId.Comma)
        {
            if (!TryConsumeToken(Base.TokenId.Comma)) { return false; }
            SimpleName temp;
            if (!ParseIdentifierOrVariable(out temp)) { return false; }
            a.Columns.Add(temp);
        }
        if (!TryConsumeToken(Base.TokenId.CloseParen)) { return false; }
        if (!TryConsumeToken(Base.TokenId.References)) { return false; }
        FullyQualifiedNameNode table;
        if (!ParseMultiPartIdentifier(out table)) { return false; }
        a.ReferencedTable = table;
        // The referenced column list is optional; when it is absent ReferencedColumns stays empty.
        if (GetLookAheadTokenKind() == Base.TokenId.OpenParen)
        {
            if (!TryConsumeToken(Base.TokenId.OpenParen)) { return false; }
            SimpleName referenced;
            if (!ParseIdentifierOrVariable(out referenced)) { return false; }
            a.ReferencedColumns.Add(referenced);
            while (GetLookAheadTokenKind() == Base.TokenId.Comma)
            {
                if (!TryConsumeToken(Base.TokenId.Comma)) { return false; }
                SimpleName temp;
                if (!ParseIdentifierOrVariable(out temp)) { return false; }
                a.ReferencedColumns.Add(temp);
            }
            if (!TryConsumeToken(Base.TokenId.CloseParen)) { return false; }
        }
        // ON clauses repeat until a non-ON token, so ON DELETE and ON UPDATE may both appear in
        // either order, and repeating one calls its setter again. An ON followed by anything other
        // than DELETE or UPDATE fails the whole constraint.
        while (GetLookAheadTokenKind() == Base.TokenId.On)
        {
            if (!TryConsumeToken(Base.TokenId.On)) { return false; }
            id = GetLookAheadTokenKind();
            if (id == Base.TokenId.Delete)
            {
                Advance();
                // After DELETE exactly one action must follow: CASCADE, SET DEFAULT, SET NULL or
                // NO ACTION; SET and NO each need their second word or the parse fails.
                id = GetLookAheadTokenKind();
                if (id == Base.TokenId.Cascade)
                {
                    Advance();
                    a.SetDeleteAction(Base.ForeignKeyAction.Cascade);
                }
                else if (id == Base.TokenId.Set)
                {
                    Advance();
                    id = GetLookAheadTokenKind();
                    if (id == Base.TokenId.Default)
                    {
                        Advance();
                        a.SetDeleteAction(Base.ForeignKeyAction.SetDefault);
                    }
                    else if (id == Base.TokenId.Null)
                    {
                        Advance();
                        a.SetDeleteAction(Base.ForeignKeyAction.SetNull);
                    }
                    else
                    {
                        return false;
                    }
                }
                else if (id == Base.TokenId.No)
                {
                    Advance();
                    if (!TryConsumeToken(Base.TokenId.Action)) { return false; }
                    a.SetDeleteAction(Base.ForeignKeyAction.NoAction);
                }
                else
                {
                    return false;
                }
            }
            else if (id == Base.TokenId.Update)
            {
                Advance();
                // Accepts the same four actions as the DELETE branch, recorded through
                // SetUpdateAction instead.
                id = GetLookAheadTokenKind();
                if (id == Base.TokenId.Cascade)
                {
                    Advance();
                    a.SetUpdateAction(Base.ForeignKeyAction.Cascade);
                }
                else if (id == Base.TokenId.Set)
                {
                    Advance();
                    id = GetLookAheadTokenKind();
                    if (id == Base.TokenId.Default)
                    {
                        Advance();
                        a.SetUpdateAction(Base.ForeignKeyAction.SetDefault);
                    }
                    else if (id == Base.TokenId.Null)
                    {
                        Advance();
                        a.SetUpdateAction(Base.ForeignKeyAction.SetNull);
                    }
                    else
                    {
                        return false;
                    }
                }
                else if (id == Base.TokenId.No)
                {
                    Advance();
                    if (!TryConsumeToken(Base.TokenId.Action)) { return false; }
                    a.SetUpdateAction(Base.ForeignKeyAction.NoAction);
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }
        // NOT must be followed by FOR REPLICATION; tokens are consumed one at a time, so a failure
        // after NOT leaves the earlier ones consumed.
        if (GetLookAheadTokenKind() == Base.TokenId.Not)
        {
            if (!TryConsumeToken(Base.TokenId.Not)) { return false; }
            if (!TryConsumeToken(Base.TokenId.For)) { return false; }
            if (!TryConsumeToken(Base.TokenId.Replication)) { return false; }
            a.SetNotForReplication(true);
        }
        // Token is the last consumed token, so the node ends at the final keyword or close paren
        // actually read.
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Maps one hint keyword to its limited hint type, consuming exactly one token. Any other token
    /// returns false without consuming anything.
    /// </summary>
    private bool ParseTableHint(out TableHintNode a)
    {
        a = new TableHintNode(LookAheadToken.TextRange);

        var id = GetLookAheadTokenKind();
        switch (id)
        {
            case Base.TokenId.Keepidentity:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.KeepIdentity);
                break;
            case Base.TokenId.Keepdefaults:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.KeepDefaults);
                break;
            case Base.TokenId.Fastfirstrow:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.FastFirstRow);
                break;
            case Base.TokenId.Holdlock:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.HoldLock);
                break;
            case Base.TokenId.Ignore_Constraints:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.IgnoreConstraints);
                break;
            case Base.TokenId.Ignore_Triggers:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.IgnoreTriggers);
                break;
            case Base.TokenId.Noexpand:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.NoExpand);
                break;
            case Base.TokenId.Nowait:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.NoWait);
                break;
            case Base.TokenId.Paglock:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.PagLock);
                break;
            case Base.TokenId.Readcommitted:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.ReadCommitted);
                break;
            case Base.TokenId.Readcommittedlock:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.ReadCommittedLock);
                break;
            case Base.TokenId.Readpast:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.ReadPast);
                break;
            case Base.TokenId.Repeatableread:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.RepeatableRead);
                break;
            case Base.TokenId.Rowlock:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.RowLock);
                break;
            case Base.TokenId.Serializable:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.Serializable);
                break;
            case Base.TokenId.Tablock:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.TabLock);
                break;
            case Base.TokenId.Tablockx:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.TabLockX);
                break;
            case Base.TokenId.Updlock:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.UpdLock);
                break;
            case Base.TokenId.Xlock:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.XLock);
                break;
            case Base.TokenId.Nolock:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.NoLock);
                break;
            case Base.TokenId.Snapshot:
                Advance();
                a.SetHintType(Base.TableHintLimitedType.Snapshot);
                break;
            default:
                return false;
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips the leading keyword, then parses a parenthesized list of table hint clauses with
    /// optional commas between them, so (A B) and (A, B) give the same Elements. The leading token
    /// is skipped without a kind check, so its kind must be verified before calling. At least one
    /// clause is required.
    /// </summary>
    private bool ParseWithTableHints(out WithOptions a)
    {
        var lt = LookAheadToken;
        a = new WithOptions(lt.TextRange);
        Advance();

        if (!TryConsumeToken(Base.TokenId.OpenParen)) { return false; }
        TableHintClause temp;
        if (!ParseTableHintOption(out temp)) { return false; }
        a.Elements.Add(temp);
        // The loop runs while TableHintClauseStartTokens marks the lookahead; because that test
        // comes before the comma check, a comma-separated list continues only if the table also
        // marks Comma.
        while (TableHintClauseStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (GetLookAheadTokenKind() == Base.TokenId.Comma)
            {
                Advance();
            }
            if (!ParseTableHintOption(out temp)) { return false; }
            a.Elements.Add(temp);
        }
        if (!TryConsumeToken(Base.TokenId.CloseParen)) { return false; }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Same shape as ParseWithTableHints but collects single-keyword hints from ParseTableHint into
    /// Items; for (NOLOCK, ROWLOCK) Items holds two nodes of types NoLock and RowLock.
    /// </summary>
    private bool ParseTableHintList(out ElementListNode a)
    {
        var lt = LookAheadToken;
        a = new ElementListNode(lt.TextRange);
        Advance();

        if (!TryConsumeToken(Base.TokenId.OpenParen)) { return false; }
        TableHintNode temp;
        if (!ParseTableHint(out temp)) { return false; }
        a.Items.Add(temp);
        // Same loop rule: the start table decides whether another hint follows, and only then is a
        // comma skipped if present.
        while (TableHintStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (GetLookAheadTokenKind() == Base.TokenId.Comma)
            {
                Advance();
            }
            if (!ParseTableHint(out temp)) { return false; }
            a.Items.Add(temp);
        }
        if (!TryConsumeToken(Base.TokenId.CloseParen)) { return false; }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Unlike ParseWithTableHints the WITH keyword is optional, so both WITH (...) and a bare
    /// parenthesized hint list are accepted; ParseNamedTableReference calls this when it sees
    /// either WITH ( or an open paren.
    /// </summary>
    private bool ParseOptionalWithTableHints(out WithOptions a)
    {
        var lt = LookAheadToken;
        a = new WithOptions(lt.TextRange);
        if (GetLookAheadTokenKind() == Base.TokenId.With)
        {
            Advance();
        }
        if (!TryConsumeToken(Base.TokenId.OpenParen)) { return false; }
        TableHintClause temp;
        if (!ParseTableHintOption(out temp)) { return false; }
        a.Elements.Add(temp);
        while (TableHintClauseStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (GetLookAheadTokenKind() == Base.TokenId.Comma)
            {
                Advance();
            }
            if (!ParseTableHintOption(out temp)) { return false; }
            a.Elements.Add(temp);
        }
        if (!TryConsumeToken(Base.TokenId.CloseParen)) { return false; }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Reads a join keyword sequence and records the join type and optional join hint. The first
    /// token picks one of three forms: CROSS [hint] JOIN or APPLY; LEFT, RIGHT or FULL [OUTER]
    /// [hint] JOIN; or INNER [hint] JOIN, bare JOIN, OUTER APPLY. For LEFT OUTER HASH JOIN the node
    /// gets LeftOuterJoin and hint Hash. A bare JOIN takes no hint and becomes InnerJoin.
    /// </summary>
    private bool ParseJoinOperator(out TableJoinNode2 a)
    {
        var lt = LookAheadToken;
        a = new TableJoinNode2(lt.TextRange);

        if (GetLookAheadTokenKind() == Base.TokenId.Cross)
        {
            Advance();

            // The hint, when present, sits between CROSS and JOIN or APPLY, so it is read before
            // the join word.
            if (JoinHintFirstTokens[(int)LookAheadToken.Id] != 0)
            {
                Base.TableJoinHintType? h;
                if (!ParseJoinHint(out h)) { return false; }
                a.SetJoinHintType(h);
            }
            var id = GetLookAheadTokenKind();
            if (id == Base.TokenId.Join)
            {
                Advance();
                a.SetJoinType(Base.TableJoinType.CrossJoin);
            }
            else if (id == Base.TokenId.Apply)
            {
                Advance();
                a.SetJoinType(Base.TableJoinType.CrossApply);
            }
            else
            {
                return false;
            }
        }
        else if (OuterJoinFirstTokens[(int)LookAheadToken.Id] != 0)
        {
            // Entry depends on OuterJoinFirstTokens, but a type is set only for LEFT, RIGHT and
            // FULL; any other token that table marks fails here.
            var id = GetLookAheadTokenKind();
            if (id == Base.TokenId.Left)
            {
                Advance();
                a.SetJoinType(Base.TableJoinType.LeftOuterJoin);
            }
            else if (id == Base.TokenId.Right)
            {
                Advance();
                a.SetJoinType(Base.TableJoinType.RightOuterJoin);
            }
            else if (id == Base.TokenId.Full)
            {
                Advance();
                a.SetJoinType(Base.TableJoinType.FullOuterJoin);
            }
            else
            {
                return false;
            }
            // OUTER is optional here; the type is already set and does not change with it.
            if (GetLookAheadTokenKind() == Base.TokenId.Outer)
            {
                Advance();
            }
            if (JoinHintFirstTokens[(int)LookAheadToken.Id] != 0)
            {
                Base.TableJoinHintType? h;
                if (!ParseJoinHint(out h)) { return false; }
                a.SetJoinHintType(h);
            }
            if (!TryConsumeToken(Base.TokenId.Join)) { return false; }
        }
        else
        {
            // Without CROSS or an outer join start, OUTER only begins OUTER APPLY; an OUTER not
            // followed by APPLY fails.
            var id = GetLookAheadTokenKind();
            if (id == Base.TokenId.Inner)
            {
                Advance();
                if (JoinHintFirstTokens[(int)LookAheadToken.Id] != 0)
                {
                    Base.TableJoinHintType? h;
                    if (!ParseJoinHint(out h)) { return false; }
                    a.SetJoinHintType(h);
                }
                if (!TryConsumeToken(Base.TokenId.Join)) { return false; }
                a.SetJoinType(Base.TableJoinType.InnerJoin);
            }
            else if (id == Base.TokenId.Join)
            {
                Advance();
                a.SetJoinType(Base.TableJoinType.InnerJoin);
            }
            else if (id == Base.TokenId.Outer)
            {
                Advance();
                if (!TryConsumeToken(Base.TokenId.Apply)) { return false; }
                a.SetJoinType(Base.TableJoinType.OuterApply);
            }
            else
            {
                return false;
            }
        }
        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Maps one join hint keyword to its enum value. The out value is set to null first, so on the
    /// false path the caller sees null and nothing has been consumed.
    /// </summary>
    private bool ParseJoinHint(out Base.TableJoinHintType? a)
    {
        a = null;

        var id = GetLookAheadTokenKind();
        if (id == Base.TokenId.Merge)
        {
            Advance();
            a = Base.TableJoinHintType.Merge;
        }
        else if (id == Base.TokenId.Reduce)
        {
            Advance();
            a = Base.TableJoinHintType.Reduce;
        }
        else if (id == Base.TokenId.Loop)
        {
            Advance();
            a = Base.TableJoinHintType.Loop;
        }
        else if (id == Base.TokenId.Hash)
        {
            Advance();
            a = Base.TableJoinHintType.Hash;
        }
        else if (id == Base.TokenId.Remote)
        {
            Advance();
            a = Base.TableJoinHintType.Remote;
        }
        else if (id == Base.TokenId.Replicate)
        {
            Advance();
            a = Base.TableJoinHintType.Replicate;
        }
        else if (id == Base.TokenId.Redistribute)
        {
            Advance();
            a = Base.TableJoinHintType.Redistribute;
        }
        else
        {
            return false;
        }
        return true;
    }

    /// <summary>
    /// Parses a table name followed, in this order, by an optional FOR SYSTEM_TIME period, optional
    /// hints, an optional alias, an optional TABLESAMPLE and a second optional hint list. For dbo.T
    /// AS x TABLESAMPLE (5 PERCENT) WITH (NOLOCK) it fills Name, Alias, Owner and Database, the
    /// properties used below.
    /// </summary>
    private bool ParseNamedTableReference(out NamedObjectReference a)
    {
        Base.TokenId id;
        bool condition;

        var lt = LookAheadToken;
        a = new NamedObjectReference(lt.TextRange);

        FullyQualifiedNameNode temp;
        if (!ParseMultiPartIdentifier(out temp)) { return false; }
        a.Name = temp;
        // Both FOR and SYSTEM_TIME are checked before anything is consumed, so a FOR that starts
        // some other clause is left in place.
        if (AheadIsTokenSequence(Base.TokenId.For, Base.TokenId.System_Time))
        {
            Advance();
            if (!TryConsumeToken(Base.TokenId.System_Time)) { return false; }
            SystemTimePeriod temp3;
            if (!ParseSystemTimeClause(out temp3)) { return false; }
            a.Schema = temp3;
        }
        id = GetLookAheadTokenKind();
        // Hints may come before the alias; an open paren counts as their start even without WITH.
        if (id == Base.TokenId.OpenParen || AheadIsTokenSequence(Base.TokenId.With, Base.TokenId.OpenParen)) { condition = true; } else { condition = false; }
        if (condition)
        {
            WithOptions temp2;
            if (!ParseOptionalWithTableHints(out temp2)) { return false; }
            a.Database = temp2;
        }
        id = GetLookAheadTokenKind();
        if (id == Base.TokenId.TempVar || id == Base.TokenId.As ||
            AheadIsIdentifier())
        {
            // No alias is read when the lookahead is OUTPUT, so an OUTPUT clause after the table
            // is not taken as its alias.
            if (!AheadIsTokenSequence(Base.TokenId.Output))
            {
                if (GetLookAheadTokenKind() == Base.TokenId.As)
                {
                    Advance();
                }
                // After an optional AS the alias must be an identifier or a temp variable name; AS
                // followed by anything else fails.
                if (AheadIsIdentifier())
                {
                    SimpleName temp2;
                    if (!ParseIdentifier(out temp2)) { return false; }
                    a.Alias = temp2;
                }
                else if (GetLookAheadTokenKind() == Base.TokenId.TempVar)
                {
                    SimpleName temp2;
                    if (!ParseTempVariableName(out temp2)) { return false; }
                    a.Alias = temp2;
                }
                else
                {
                    return false;
                }
            }
        }
        if (GetLookAheadTokenKind() == Base.TokenId.Tablesample)
        {
            TableSampleNode temp2;
            if (!ParseTableSample(out temp2)) { return false; }
            a.Owner = temp2;
        }
        id = GetLookAheadTokenKind();
        // Hints after the alias and sample are parsed again and written to the same Database
        // property as the earlier position.
        if (id == Base.TokenId.OpenParen || AheadIsTokenSequence(Base.TokenId.With, Base.TokenId.OpenParen)) { condition = true; } else { condition = false; }
        if (condition)
        {
            WithOptions temp2;
            if (!ParseOptionalWithTableHints(out temp2)) { return false; }
            a.Database = temp2;
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one cloud warehouse table option: a clustering option, DISTRIBUTION, PARTITION or
    /// LOCATION. Each branch stores its node in a different property and sets a matching option
    /// type, so a consumer should switch on the type to know which property is filled. Clustering
    /// is tested first through its start table, before the keyword checks.
    /// </summary>
    private bool ParseWarehouseTableOption(out WarehouseTableOptions a)
    {
        a = new WarehouseTableOptions(LookAheadToken.TextRange);

        if (ClusteringOptionStartTokens[(int)LookAheadToken.Id] != 0)
        {
            ClusteringOptionsNode temp;
            if (!ParseClusteringOptions(out temp)) { return false; }
            a.Storage = temp;
            a.SetTableOptionType(Parser.TSQL.FabricWarehouse.TableOptionType.Clustering);
        }
        else
        {
            var id = GetLookAheadTokenKind();
            if (id == Base.TokenId.Distribution)
            {
                DistributionNode2 temp;
                if (!ParseDistribution(out temp)) { return false; }
                a.Partition = temp;
                a.SetTableOptionType(Parser.TSQL.FabricWarehouse.TableOptionType.Distribution);
            }
            else if (id == Base.TokenId.Partition)
            {
                PartitionRangeNode2 temp;
                if (!ParsePartitionRange(out temp)) { return false; }
                a.Distribution = temp;
                a.SetTableOptionType(Parser.TSQL.FabricWarehouse.TableOptionType.Partition);
            }
            else if (id == Base.TokenId.Location)
            {
                PlaceholderNode2 temp;
                if (!ParseLocation(out temp)) { return false; }
                a.Index = temp;
                a.SetTableOptionType(Parser.TSQL.FabricWarehouse.TableOptionType.Location);
            }
            else
            {
                return false;
            }
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses TABLESAMPLE [SYSTEM] (size [PERCENT or ROWS]) [REPEATABLE (seed)], skipping the
    /// leading token unchecked. The type starts as Percent and changes only when ROWS follows the
    /// size, so TABLESAMPLE (10) and TABLESAMPLE (10 PERCENT) both give Percent, while TABLESAMPLE
    /// (10 ROWS) REPEATABLE (42) gives Rows with size 10 and seed 42.
    /// </summary>
    private bool ParseTableSample(out TableSampleNode a)
    {
        var lt = LookAheadToken;
        a = new TableSampleNode(lt.TextRange);
        Advance();
        a.SetSampleType(Base.TableSampleType.Percent);
        if (GetLookAheadTokenKind() == Base.TokenId.System)
        {
            // The SYSTEM keyword sets the repeatable flag; the REPEATABLE clause below only fills
            // SeedNode.
            Advance();
            a.SetIsRepeatable(true);
        }
        if (!TryConsumeToken(Base.TokenId.OpenParen)) { return false; }
        SqlExpression temp;
        // Size and seed are parsed as OR-level expressions, so variables and arithmetic are
        // accepted, not only literals.
        if (!ParseOrExpression(out temp)) { return false; }
        a.SizeNode = temp;
        var id = GetLookAheadTokenKind();
        if (id == Base.TokenId.Percent || id == Base.TokenId.Rows)
        {
            id = GetLookAheadTokenKind();
            if (id == Base.TokenId.Percent)
            {
                Advance();
            }
            else if (id == Base.TokenId.Rows)
            {
                Advance();
                a.SetSampleType(Base.TableSampleType.Rows);
            }
            else
            {
                return false;
            }
        }
        if (!TryConsumeToken(Base.TokenId.CloseParen)) { return false; }
        if (GetLookAheadTokenKind() == Base.TokenId.Repeatable)
        {
            Advance();
            if (!TryConsumeToken(Base.TokenId.OpenParen)) { return false; }
            SqlExpression temp2;
            if (!ParseOrExpression(out temp2)) { return false; }
            a.SeedNode = temp2;
            if (!TryConsumeToken(Base.TokenId.CloseParen)) { return false; }
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Parses one table source and then any chain of PIVOT, UNPIVOT and joins that follows,
    /// returning the outermost node. The first token picks the kind: open paren, OPENXML, a
    /// variable, function-style sources when AheadIsTableWithHints is false, or otherwise a plain
    /// table name. Each kind stores its child in its own property and sets the source type that
    /// tells which one is filled.
    /// </summary>
    private bool ParseJoinedTableSource(out TableSourceNode a)
    {
        bool condition;
        Base.TokenId id;

        var lt = LookAheadToken;
        a = new TableSourceNode(lt.TextRange);

        TableSourceNode t = null;
        TableSourceNode t2 = null;
        ThreePartNode2 t3 = null;
        UnpivotClause2 t4 = null;
        TableJoinNode2 t5 = null;
        Base.TableSourceType sourceType;
        Base.TableJoinType joinType;
        SqlExpression t8 = null;

        id = GetLookAheadTokenKind();
        // With an open paren a derived table is tried first from a saved offset; if it fails,
        // GoToOffset rewinds to the paren so the same tokens can be read as a parenthesized join.
        if (id == Base.TokenId.OpenParen)
        {
            int pos = Offset;
            DerivedTableNode temp;
            if (ParseDerivedTable(out temp))
            {
                a.SampleClause = temp;
                a.SetSourceType(Base.TableSourceType.DerivedTable);
            }
            else
            {
                GoToOffset(pos);
            }
            // The fallback consumes the paren and recurses; the inner source must be a joined or
            // parenthesized joined table, so parentheses around a plain table fail here. The inner
            // node's join becomes OperandTable.
            if (a.GetSourceType() != Base.TableSourceType.DerivedTable)
            {
                Advance();
                if (!ParseJoinedTableSource(out t)) { return false; }
                sourceType = t.GetSourceType();
                if (sourceType == Base.TableSourceType.JoinedTable || sourceType == Base.TableSourceType.ParenthesizedJoinedTable) { condition = true; } else { condition = false; }
                if (!condition) { return false; }
                a.SetSourceType(Base.TableSourceType.ParenthesizedJoinedTable);
                if (sourceType == Base.TableSourceType.ParenthesizedJoinedTable) { a.OperandTable = t.OperandTable; } else { a.OperandTable = t.JoinedTable; }
                if (!TryConsumeToken(Base.TokenId.CloseParen)) { return false; }
            }
        }
        else if (id == Base.TokenId.Openxml)
        {
            MultiPartNode temp;
            if (!ParseOpenXmlSource(out temp)) { return false; }
            a.UnpivotClause = temp;
            a.SetSourceType(Base.TableSourceType.OpenXml);
        }
        else if (AheadIsTokenSequence(Base.TokenId.Variable, Base.TokenId.Dot))
        {
            // A variable followed by a dot is tested before the bare variable case, since the
            // single-token test below would match the same start.
            ColumnSetNode temp;
            if (!ParseCorrelatedTable(out temp)) { return false; }
            a.WithClause = temp;
            a.SetSourceType(Base.TableSourceType.VariableFunctionCall);
        }
        else if (AheadIsTokenSequence(Base.TokenId.Variable))
        {
            if (!ParseTableSource(out var temp)) { return false; }
            a.WhereClause = temp;
            a.SetSourceType(Base.TableSourceType.Variable);
        }
        else if (!AheadIsTableWithHints())
        {
            // Function-style sources: specific keywords are tested first, and the final test
            // accepts a table function start token, a server identifier pair, a double colon form,
            // any identifier, or a data type name followed by an open paren.
            if (id == Base.TokenId.Containstable || id == Base.TokenId.Freetexttable)
            {
                FullTextSearchNode temp;
                if (!ParseFullTextTable(out temp)) { return false; }
                a.JoinHints = temp;
                a.SetSourceType(Base.TableSourceType.FullTextSearchFunction);
            }
            else if (RowsetFunctionStartTokens[(int)LookAheadToken.Id] != 0)
            {
                CompoundNode temp;
                if (!ParseRowsetTableSource(out temp)) { return false; }
                a.OptionClause = temp;
                a.SetSourceType(Base.TableSourceType.Rowset);
            }
            else if (id == Base.TokenId.Generate_Series)
            {
                TripleChildNode temp;
                if (!ParseThreeArgumentFunction(out temp)) { return false; }
                a.OrderClause = temp;
                a.SetSourceType(Base.TableSourceType.GenerateSeries);
            }
            else if (id == Base.TokenId.Openjson)
            {
                TableOptionsNode5 temp;
                if (!ParseOpenXml(out temp)) { return false; }
                a.TailClause = temp;
                a.SetSourceType(Base.TableSourceType.OpenJson);
            }
            else if (id == Base.TokenId.Predict)
            {
                QuadPartNode temp;
                if (!ParsePredict(out temp)) { return false; }
                a.LockClause = temp;
                a.SetSourceType(Base.TableSourceType.Predict);
            }
            else if (id == Base.TokenId.String_Split)
            {
                AssignmentNode3 temp;
                if (!ParseTableFunctionWithAlias(out temp)) { return false; }
                a.AnnotationNode = temp;
                a.SetSourceType(Base.TableSourceType.StringSplit);
            }
            else if (TableFunctionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsTokenSequence(Base.TokenId.Identifier, Base.TokenId.Identifier) || AheadIsTokenSequence(Base.TokenId.Colon, Base.TokenId.Colon, Base.TokenId.Identifier) ||
                AheadIsIdentifier() || (AheadIsDataTypeName() && AheadTwoIs(Base.TokenId.OpenParen)))
            {
                // A data type name counts only when an open paren follows it, so a type-named call
                // is read as a user-defined function.
                TripleOperandNode temp;
                if (!ParseTableSourceAlias(out temp)) { return false; }
                a.PivotClause = temp;
                a.SetSourceType(Base.TableSourceType.UserDefinedFunction);
            }
            else
            {
                return false;
            }
        }
        else if (TableNameFirstTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            // Only when the lookahead looks like a table with hints does a plain name become a
            // NamedObjectReference with its alias, hints and sample.
            NamedObjectReference temp;
            if (!ParseNamedTableReference(out temp)) { return false; }
            a.TableReference = temp;
            a.SetSourceType(Base.TableSourceType.TableNameAlias);
        }
        else
        {
            return false;
        }
        // Each pass wraps the current result in a new node and makes that the new result, so the
        // tree grows leftward; for A PIVOT (...) the result is a Pivot node whose clause's Source
        // is the original A node. A token marked by the continuation table that is not PIVOT,
        // UNPIVOT or a join start fails.
        while (TableSourceContinuationTokens[(int)LookAheadToken.Id] != 0)
        {
            id = GetLookAheadTokenKind();
            if (id == Base.TokenId.Pivot)
            {
                // The pivot clause is parsed first and then given the current source; the wrapper
                // reuses that source's text range, and EndOffset is fixed only after the loop.
                if (!ParseAliasedSource(out t3)) { return false; }
                t3.Source = a;
                t2 = new TableSourceNode(a.TextRange);
                t2.SetSourceType(Base.TableSourceType.Pivot);
                t2.HintClause = t3;
                a = t2;
            }
            else if (id == Base.TokenId.Unpivot)
            {
                if (!ParseTableAlias(out t4)) { return false; }
                t4.First = a;
                t2 = new TableSourceNode(a.TextRange);
                t2.SetSourceType(Base.TableSourceType.Unpivot);
                t2.ForClause = t4;
                a = t2;
            }
            else if (JoinFirstTokens[(int)LookAheadToken.Id] != 0)
            {
                // The condition is cleared on every pass so a condition from an earlier join in
                // the chain is not carried into a CROSS JOIN or APPLY that has none.
                t8 = null;
                if (!ParseJoinOperator(out t5)) { return false; }
                // The right operand is parsed by a recursive call with its own continuation loop,
                // so any PIVOT, UNPIVOT or join directly after it attaches to the right operand,
                // not to the accumulated left side.
                if (!ParseJoinedTableSource(out t2)) { return false; }
                joinType = t5.GetJoinType();
                if (joinType == Base.TableJoinType.InnerJoin || joinType == Base.TableJoinType.LeftOuterJoin || joinType == Base.TableJoinType.FullOuterJoin || joinType == Base.TableJoinType.RightOuterJoin) { condition = true; } else { condition = false; }
                // Inner and outer joins take a condition: ON must follow the right operand, then a
                // scalar expression is read. CROSS JOIN, CROSS APPLY and
                // OUTER APPLY leave Target null.
                if (condition)
                {
                    if (!TryConsumeToken(Base.TokenId.On)) { return false; }
                    if (!ParseScalarExpression(out t8)) { return false; }
                }
                // The joined node spans from the start of the left side to the end of the right
                // one; the inner ContextMergeNode keeps only the left side's range, with Modifier
                // holding the operator and Target the condition.
                TableSourceNode t7 = new TableSourceNode(a.TextRange.MergeWith(t2.TextRange));
                t7.SetSourceType(Base.TableSourceType.JoinedTable);
                t7.JoinedTable = new ContextMergeNode(a.TextRange) { Left = a, Right = t2, Modifier = t5, Target = t8 };
                a = t7;
            }
            else
            {
                return false;
            }
        }
        // EndOffset is set on the outermost node only, after all wrapping is done.
        TableSourceNode t9 = a;
        t9.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Skips the leading token unchecked, then reads one or more expression lists separated by
    /// commas into Entries. No closing token is required, so the list ends at the first token after
    /// a list that is not a comma.
    /// </summary>
    private bool ParseEntryList(out EntryListNode3 a)
    {
        var lt = LookAheadToken;
        a = new EntryListNode3(lt.TextRange);
        Advance();

        OwnedEntriesNode temp;

        if (!ParseExpressionList(out temp)) { return false; }
        a.Entries.Add(temp);
        while (GetLookAheadTokenKind() == Base.TokenId.Comma)
        {
            Advance();
            if (!ParseExpressionList(out temp)) { return false; }
            a.Entries.Add(temp);
        }

        a.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes the current token without checking its kind and builds the name from its text and
    /// range, so a TempVar token must have been seen before calling. It always returns true.
    /// </summary>
    private bool ParseTempVariableName(out SimpleName a)
    {
        a = null;

        Advance();
        a = new SimpleName(TokenText, Token.TextRange);

        a.EndOffset = Token.EndOffset;

        return true;
    }
}
