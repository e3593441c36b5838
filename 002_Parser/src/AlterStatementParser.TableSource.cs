//****************************************************************************************************************************************************
//! @file   Query/Get.cs
//! @brief  The methods used to parse Syntax to create the TSQL Abstract Syntax Tree (AST). (Nested classes of the Query part of the TSQL Parser)
//****************************************************************************************************************************************************
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.SqlServer;

//***********************************************************
//* The class construct allows constructing parsing methods. 
//***********************************************************

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    //**************************************************************
    //* Private methods used to parse the Syntax.                  *
    //* Support methods used to parse the Language constructs.     *
    //* Support methods used to parse the Query constructs.        *
    //**************************************************************

    //****************************************************
    //*                                                  *
    //*  Support methods used to parse Query constructs  *
    //*                                                  *
    //****************************************************

    #region Query

#pragma warning disable IDE1006 // Naming Styles
    
    //*******************************************************
    //|  Syntax
    //|      <table_hint_limited> ::=
    //|                    KEEPIDENTITY
    //|                  | KEEPDEFAULTS
    //|                  | FASTFIRSTROW
    //|                  | HOLDLOCK
    //|                  | IGNORE_CONSTRAINTS
    //|                  | IGNORE_TRIGGERS
    //|                  | NOEXPAND
    //|                  | NOWAIT
    //|                  | PAGLOCK
    //|                  | READCOMMITTED
    //|                  | READCOMMITTEDLOCK
    //|                  | READPAST
    //|                  | REPEATABLEREAD
    //|                  | ROWLOCK
    //|                  | SERIALIZABLE
    //|                  | TABLOCK
    //|                  | TABLOCKX
    //|                  | UPDLOCK
    //|                  | XLOCK
    //|                  | NOLOCK
    //|                  | SNAPSHOT
    //|
    //|  Arguments
    //|      KEEPIDENTITY        Specifies that the identity value or values in the imported data file are to be used for the identity column. If
    //|                          KEEPIDENTITY is not specified in a bulk-import operation, the identity values for this column are verified but not
    //|                          imported, and SQL Server automatically assigns unique values based on the seed and increment values specified during
    //|                          table creation.
    //|      KEEPDEFAULTS        Specifies that missing columns should use the column's default, not NULL.
    //|      FASTFIRSTROW        Is equivalent to specifying the FAST_FORWARD cursor option in a cursor definition. Is optimized for specifying the
    //|                          first row quickly and then returning the rest of the rows in a cursor as efficiently as possible. FASTFIRSTROW is
    //|                          supported only for compatibility with earlier versions of SQL Server. Only the FAST_FORWARD cursor option is
    //|                          supported and is recommended instead of specifying FASTFIRSTROW.
    //|      HOLDLOCK            Causes a shared lock to be held until the transaction is completed instead of being released as soon as the
    //|                          required table, row, or data page is no longer needed. You cannot use HOLDLOCK in a SELECT statement that
    //|                          includes the FOR BROWSE option. HOLDLOCK is equivalent to SERIALIZABLE.
    //|      IGNORE_CONSTRAINTS  Specifies that the check or foreign key constraints of the target table on which the insert bulk operation is performed
    //|                          are to be ignored. This table hint can be specified only for an insert bulk operation.
    //|      IGNORE_TRIGGERS     Specifies that triggers associated with the target table on which the insert bulk operation is performed are to be
    //|                          ignored. This table hint can be specified only for an insert bulk operation.
    //|      NOEXPAND            Specifies that any indexed views are not expanded to access underlying tables when the query optimizer processes a
    //|                          query. The view is treated like a table with clustered index. NOEXPAND can be specified only for an indexed view.
    //|      NOWAIT              Instructs the database engine to return a message as soon as a lock is encountered on the table.
    //|      PAGLOCK             Takes page locks where table locks are normally taken.
    //|      READCOMMITTED       Performs a scan with the same locking semantics as a transaction running at the READ COMMITTED isolation level. By
    //|                          default, the SQL Server Database Engine operates at this isolation level.
    //|      READCOMMITTEDLOCK   Causes bits used by row versioning in the tempdb to be ignored in queries running with the read committed isolation
    //|                          level and using row versioning. The READCOMMITTEDLOCK hint can be specified to guarantee locking behavior.
    //|      READPAST            Specifies that the Database Engine not read rows that are locked by other transactions. When READPAST is specified,
    //|                          row-level locks are skipped. That is, the Database Engine skips past the rows instead of blocking the current
    //|                          transaction until the locks are released. For example, assume table T1 contains a single integer column with the
    //|                          values of 1, 2, 3, 4, 5. If transaction A updates the value of 3 to 8 but does not commit, a SELECT * FROM
    //|                          T1 (READPAST) yields values 1, 2, 4, 5.
    //|                          For more information, see Locking in the Database Engine.
    //|      REPEATABLEREAD      Performs a scan with the same locking semantics as a transaction running at the REPEATABLE READ isolation level.
    //|      ROWLOCK             Use row-level locks instead of the coarser-grained page- and table-level locks.
    //|      SERIALIZABLE        Performs a scan with the same locking semantics as a transaction running at the SERIALIZABLE isolation level.
    //|                          Is equivalent to HOLDLOCK. For more information, see SET TRANSACTION ISOLATION LEVEL (Transact-SQL).
    //|      TABLOCK             Specifies that the acquired lock is applied at the table level. The type of lock that is acquired depends on the
    //|                          statement being executed. For example, a SELECT statement may acquire a shared lock. By specifying TABLOCK,
    //|                          the shared lock is applied to the entire table instead of at the row or page level. If HOLDLOCK is also specified,
    //|                          the table lock is held until the end of the transaction.
    //|      TABLOCKX            Specifies that an exclusive lock is taken on a table. This lock prevents any other transaction from acquiring any
    //|                          type of lock on the table, until the end of the statement or, if You also specify HOLDLOCK, until the end of the
    //|                          transaction.
    //|      UPDLOCK             Specifies that update locks are to be taken and held until the transaction completes. UPDLOCK takes update locks
    //|                          for row (or page) read operations instead of shared locks; otherwise, it behaves like READCOMMITTED. Using
    //|                          UPDLOCK allows you to read data (without blocking other readers) and update it later with the assurance that the
    //|                          data has not changed since you last read it.
    //|      XLOCK               Specifies that exclusive locks are to be taken and held until the transaction completes. If specified with ROWLOCK,
    //|                          PAGLOCK, or TABLOCK, the exclusive locks apply to the appropriate level of granularity.
    //|      NOLOCK              Is equivalent to READUNCOMMITTED.
    //|      SNAPSHOT            Memory-optimized tables only. SNAPSHOT memory-optimized table hint has the same semantics as the REPEATABLEREAD and
    //|                          SERIALIZABLE hints.
    //*******************************************************

    private bool ParseLimitedTableHint(out TableHintNode ar)
    {
        // Builds a TableHintNode for one keyword from the <table_hint_limited> list. The node
        // starts at the lookahead token's range and, on success, ends at the keyword it consumed.
        // Each case consumes exactly one token and records the matching TableHintLimitedType. For
        // example, the input ROWLOCK advances once and stores RowLock.
        ar = new TableHintNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Keepidentity:
                Advance();
                ar.SetHintType(TableHintLimitedType.KeepIdentity);
                break;

            case TokenId.Keepdefaults:
                Advance();
                ar.SetHintType(TableHintLimitedType.KeepDefaults);
                break;

            case TokenId.Fastfirstrow:
                Advance();
                ar.SetHintType(TableHintLimitedType.FastFirstRow);
                break;

            case TokenId.Holdlock:
                Advance();
                ar.SetHintType(TableHintLimitedType.HoldLock);
                break;

            case TokenId.Ignore_Constraints:
                Advance();
                ar.SetHintType(TableHintLimitedType.IgnoreConstraints);
                break;

            case TokenId.Ignore_Triggers:
                Advance();
                ar.SetHintType(TableHintLimitedType.IgnoreTriggers);
                break;

            case TokenId.Noexpand:
                Advance();
                ar.SetHintType(TableHintLimitedType.NoExpand);
                break;

            case TokenId.Nowait:
                Advance();
                ar.SetHintType(TableHintLimitedType.NoWait);
                break;

            case TokenId.Paglock:
                Advance();
                ar.SetHintType(TableHintLimitedType.PagLock);
                break;

            case TokenId.Readcommitted:
                Advance();
                ar.SetHintType(TableHintLimitedType.ReadCommitted);
                break;

            case TokenId.Readcommittedlock:
                Advance();
                ar.SetHintType(TableHintLimitedType.ReadCommittedLock);
                break;

            case TokenId.Readpast:
                Advance();
                ar.SetHintType(TableHintLimitedType.ReadPast);
                break;

            case TokenId.Repeatableread:
                Advance();
                ar.SetHintType(TableHintLimitedType.RepeatableRead);
                break;

            case TokenId.Rowlock:
                Advance();
                ar.SetHintType(TableHintLimitedType.RowLock);
                break;

            case TokenId.Serializable:
                Advance();
                ar.SetHintType(TableHintLimitedType.Serializable);
                break;

            case TokenId.Tablock:
                Advance();
                ar.SetHintType(TableHintLimitedType.TabLock);
                break;

            case TokenId.Tablockx:
                Advance();
                ar.SetHintType(TableHintLimitedType.TabLockX);
                break;

            case TokenId.Updlock:
                Advance();
                ar.SetHintType(TableHintLimitedType.UpdLock);
                break;

            case TokenId.Xlock:
                Advance();
                ar.SetHintType(TableHintLimitedType.XLock);
                break;

            case TokenId.Nolock:
                Advance();
                ar.SetHintType(TableHintLimitedType.NoLock);
                break;

            case TokenId.Snapshot:
                Advance();
                ar.SetHintType(TableHintLimitedType.Snapshot);
                break;

            // Any other token is rejected before anything is consumed, so the parser position is
            // unchanged for the caller. ar is still assigned but carries no hint type.
            default:
                return false;
        }

        // Token is now the keyword just consumed, so the node spans exactly that one word.
        ar.EndOffset = Token.EndOffset;
        return true;
    }

    //****************************************************************
    //  Syntax
    //      <keyword> ( table_hint [ [ , ] ...n ] )
    //****************************************************************
    private bool ParseParenthesizedOptionList(out WithOptions ar)
    {
        // Parses a keyword followed by a parenthesized, non-empty list of full table hints into a
        // WithOptions node. The leading keyword is consumed by the Advance below without being
        // checked, so the caller must already have matched it.
        Token t = LookAheadToken;
        ar = new WithOptions(t.TextRange);

        Advance();

        // The opening parenthesis is mandatory. Without it the method fails with the keyword
        // already consumed and does not rewind.
        if (TryConsumeToken(TokenId.OpenParen) == false)
        {
            return false;
        }

        // At least one hint is required, so an empty list such as () fails on this call.
        if (ParseTableHint(out TableHintClause o) == false)
        {
            return false;
        }

        ar.Elements.Add(o);

        // TableHintTokens is indexed by token id, and a nonzero entry keeps the loop going. The
        // loop ends at the first unmarked token, which must then be the closing parenthesis.
        while (TableHintTokens[(int)LookAheadToken.Id] != 0)
        {
            // A separating comma is optional and is consumed only when present, following the [ ,
            // ] in the grammar above.
            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
            }

            if (ParseTableHint(out TableHintClause o1) == false)
            {
                return false;
            }

            ar.Elements.Add(o1);
        }

        // The list must close with a parenthesis. The end offset is then taken from that consumed
        // token, so the node covers everything from the keyword through the closing parenthesis.
        if (TryConsumeToken(TokenId.CloseParen) == false)
        {
            return false;
        }

        WithOptions x = ar;
        t = Token;
        x.EndOffset = t.EndOffset;
        return true;
    }

    //****************************************************************
    //  Syntax
    //      <keyword> ( <table_hint_limited> [ [ , ] ...n ] )
    //****************************************************************
    private bool ParseTableHintWithList(out ElementListNode ar)
    {
        // Works like ParseParenthesizedOptionList, but every element must be a limited hint read
        // by ParseLimitedTableHint and stored as a TableHintNode in an ElementListNode. The
        // leading keyword is consumed without being checked.
        Token t = LookAheadToken;
        ar = new ElementListNode(t.TextRange);

        Advance();

        if (TryConsumeToken(TokenId.OpenParen) == false)
        {
            return false;
        }

        // The first limited hint is required. A token that ParseLimitedTableHint does not accept
        // makes the whole list fail here.
        if (ParseLimitedTableHint(out TableHintNode o) == false)
        {
            return false;
        }

        ar.Items.Add(o);

        // The loop continues while the lookahead is marked in LimitedTableHintTokens. After an
        // optional comma, ParseLimitedTableHint must succeed or the whole list fails.
        while (LimitedTableHintTokens[(int)LookAheadToken.Id] != 0)
        {
            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
            }

            if (ParseLimitedTableHint(out TableHintNode o1) == false)
            {
                return false;
            }

            ar.Items.Add(o1);
        }

        if (TryConsumeToken(TokenId.CloseParen) == false)
        {
            return false;
        }

        ElementListNode x = ar;
        t = Token;
        x.EndOffset = t.EndOffset;
        return true;
    }

    //****************************************************************
    //  Syntax
    //      [ WITH ] ( table_hint [ [ , ] ...n ] )
    //****************************************************************
    private bool ParseWithOptionList(out WithOptions ar)
    {
        // Unlike ParseParenthesizedOptionList, the keyword here is optional, so both WITH (NOLOCK)
        // and the bare (NOLOCK) form are accepted. ParseTableReference relies on this when it sees
        // either WITH or an opening parenthesis after a table name.
        Token t = LookAheadToken;
        ar = new WithOptions(t.TextRange);

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
        }

        // After an optional WITH the parenthesis is required. WITH followed by anything else
        // fails, with WITH already consumed.
        if (TryConsumeToken(TokenId.OpenParen) == false)
        {
            return false;
        }

        if (ParseTableHint(out TableHintClause o) == false)
        {
            return false;
        }

        ar.Elements.Add(o);

        // Hints are gathered while the lookahead is marked in TableHintTokens, and Elements keeps
        // them in source order.
        while (TableHintTokens[(int)LookAheadToken.Id] != 0)
        {
            if (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
            }

            if (ParseTableHint(out TableHintClause o1) == false)
            {
                return false;
            }

            ar.Elements.Add(o1);
        }

        if (TryConsumeToken(TokenId.CloseParen) == false)
        {
            return false;
        }

        WithOptions x = ar;
        t = Token;
        x.EndOffset = t.EndOffset;
        return true;
    }

    //*******************************************************
    //*                                                  *
    //*  Support methods used to parse other constructs  *
    //*                                                  *
    //****************************************************

    private bool ParseJoin(out TableJoinNode2 ar)
    {
        // Parses only the join operator between two table sources and records its TableJoinType
        // plus an optional join hint. The right operand and any ON condition are parsed afterwards
        // by ParseTableSource. The node starts at the first join keyword and ends at the last
        // consumed token, such as JOIN or APPLY.
        Token t = LookAheadToken;
        ar = new TableJoinNode2(t.TextRange);

        switch (GetLookAheadTokenKind())
        {
            // CROSS may be followed by a join hint and then must be followed by JOIN or APPLY,
            // giving CrossJoin or CrossApply. For example, CROSS APPLY yields CrossApply with no
            // hint set.
            case TokenId.Cross:
                Advance();

                // A hint is attempted only when the lookahead is marked in JoinHintTokens. When no
                // hint is written, the node's hint type is left untouched instead of the parse
                // failing.
                if (JoinHintTokens[(int)LookAheadToken.Id] != 0)
                {
                    if (ParseJoinHint(out TableJoinHintType? jhType) == false)
                        return false;
                    ar.SetJoinHintType(jhType);
                }

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Join:
                        Advance();
                        ar.SetJoinType(TableJoinType.CrossJoin);
                        break;

                    case TokenId.Apply:
                        Advance();
                        ar.SetJoinType(TableJoinType.CrossApply);
                        break;

                    // CROSS followed by anything other than JOIN or APPLY fails, with CROSS
                    // already consumed.
                    default:
                        return false;
                }

                break;

            default:
                // LEFT, RIGHT and FULL take the outer-join path: the side keyword, an optional
                // OUTER, an optional hint and then a required JOIN. For example, LEFT OUTER JOIN
                // and LEFT JOIN both give LeftOuterJoin. The join type is set from the side
                // keyword before JOIN is checked.
                if (OuterJoinTokens[(int)LookAheadToken.Id] != 0)
                {
                    switch (GetLookAheadTokenKind())
                    {
                        case TokenId.Left:
                            Advance();
                            ar.SetJoinType(TableJoinType.LeftOuterJoin);
                            break;

                        case TokenId.Right:
                            Advance();
                            ar.SetJoinType(TableJoinType.RightOuterJoin);
                            break;

                        case TokenId.Full:
                            Advance();
                            ar.SetJoinType(TableJoinType.FullOuterJoin);
                            break;

                        default:
                            return false;
                    }

                    // OUTER is optional after the side keyword and is consumed only when present.
                    if (GetLookAheadTokenKind() == TokenId.Outer)
                    {
                        Advance();
                    }

                    if (JoinHintTokens[(int)LookAheadToken.Id] != 0)
                    {
                        if (ParseJoinHint(out TableJoinHintType? jhType) == false)
                        {
                            return false;
                        }
                        ar.SetJoinHintType(jhType);
                    }

                    // JOIN is required to end an outer join, so an input such as LEFT APPLY fails
                    // here.
                    if (TryConsumeToken(TokenId.Join) == false)
                    {
                        return false;
                    }

                }
                else if (GetLookAheadTokenKind() == TokenId.Inner)
                {
                    // INNER takes the same optional hint and required JOIN as the outer forms. Its
                    // type is set only after JOIN has been consumed.
                    Advance();

                    if (JoinHintTokens[(int)LookAheadToken.Id] != 0)
                    {
                        if (ParseJoinHint(out TableJoinHintType? jhType) == false)
                        {
                            return false;
                        }
                        ar.SetJoinHintType(jhType);
                    }

                    if (TryConsumeToken(TokenId.Join) == false)
                    {
                        return false;
                    }

                    ar.SetJoinType(TableJoinType.InnerJoin);
                }
                else if (GetLookAheadTokenKind() == TokenId.Join)
                {
                    // A bare JOIN with no qualifier is recorded as an inner join, the same as
                    // INNER JOIN.
                    Advance();
                    ar.SetJoinType(TableJoinType.InnerJoin);
                }
                else if (GetLookAheadTokenKind() == TokenId.Outer)
                {
                    // OUTER at the start, not after LEFT, RIGHT or FULL, is only valid as OUTER
                    // APPLY. OUTER followed by JOIN fails at the APPLY check.
                    Advance();
                    if (TryConsumeToken(TokenId.Apply) == false)
                    {
                        return false;
                    }
                    ar.SetJoinType(TableJoinType.OuterApply);
                }
                else
                {
                    // Any other token is not a join operator, and the method fails without
                    // consuming it.
                    return false;
                }

                break;
        }

        TableJoinNode2 x = ar;
        t = Token;
        x.EndOffset = t.EndOffset;
        return true;
    }

    /// <summary>
    /// Maps one join hint keyword to its TableJoinHintType. The out value is set to null first so
    /// it is defined on every path. An unknown token returns false with ar still null and nothing
    /// consumed. For example, the input LOOP advances once and yields Loop.
    /// </summary>
    private bool ParseJoinHint(out TableJoinHintType? ar)
    {
        ar = null;

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Merge:
                Advance();
                ar = TableJoinHintType.Merge;
                break;

            case TokenId.Reduce:
                Advance();
                ar = TableJoinHintType.Reduce;
                break;

            case TokenId.Loop:
                Advance();
                ar = TableJoinHintType.Loop;
                break;

            case TokenId.Hash:
                Advance();
                ar = TableJoinHintType.Hash;
                break;

            case TokenId.Remote:
                Advance();
                ar = TableJoinHintType.Remote;
                break;

            case TokenId.Replicate:
                Advance();
                ar = TableJoinHintType.Replicate;
                break;

            case TokenId.Redistribute:
                Advance();
                ar = TableJoinHintType.Redistribute;
                break;

            default:
                return false;
        }

        return true;
    }

    //*****************************************************************************************************
    // Syntax
    //          table_name [ FOR SYSTEM_TIME <system_time> ] [ WITH ( table_hint [ [ , ]...n ] ) ]
    //              [ [ AS ] table_alias ] [ <tablesample> ]
    //              [ WITH ( table_hint [ [ , ]...n ] ) ]
    //*****************************************************************************************************    

    private bool ParseTableReference(out NamedObjectReference ar)
    {
        // Parses a named table with its optional parts in the grammar order above: the multi-part
        // name, FOR SYSTEM_TIME, a hint list, an alias, TABLESAMPLE and a trailing hint list. Each
        // part is stored on a property of the NamedObjectReference as named here: the period on
        // Schema, the hint lists on Database and the sample on Owner.
        Token st = LookAheadToken;
        ar = new NamedObjectReference(st.TextRange);

        if (ParseMultiPartIdentifier(out FullyQualifiedNameNode name) == false)
        {
            return false;
        }

        ar.Name = name;

        // Both FOR and SYSTEM_TIME must be ahead before anything is consumed. A FOR that begins
        // some other clause is left for the caller.
        if (AheadIsTokenSequence(TokenId.For, TokenId.System_Time))
        {
            // This Advance consumes FOR. SYSTEM_TIME is then consumed explicitly, and
            // ParseSystemTimeClause reads the period specification that follows it.
            Advance();

            if (TryConsumeToken(TokenId.System_Time) == false)
            {
                return false;
            }

            if (ParseSystemTimeClause(out SystemTimePeriod period) == false)
            {
                return false;
            }

            ar.Schema = period;
        }

        // A hint list directly after the name is recognised by either WITH ( or an opening
        // parenthesis, because ParseWithOptionList accepts both forms.
        TokenId kind = GetLookAheadTokenKind();
        if ((kind == TokenId.OpenParen) || AheadIsTokenSequence(TokenId.With, TokenId.OpenParen))
        {
            if (ParseWithOptionList(out WithOptions o1) == false)
            {
                return false;
            }
            ar.Database = o1;
        }

        kind = GetLookAheadTokenKind();
        // An alias is considered only when the next token is a TempVar token, AS, or an
        // identifier.
        if ((kind == TokenId.TempVar) || (kind == TokenId.As) || AheadIsIdentifier())
        {
            // When the lookahead is WINDOW it is not taken as an alias, so the WINDOW keyword
            // stays in the input for whatever clause follows.
            if (AheadIsTokenSequence(TokenId.Window) == false)
            {
                // AS is optional. Once it is consumed, an identifier or a TempVar token must
                // follow, or the reference fails.
                if (GetLookAheadTokenKind() == TokenId.As)
                {
                    Advance();
                }

                if (AheadIsIdentifier())
                {
                    // For example, "Orders AS o" and "Orders o" both store o as the alias.
                    if (ParseIdentifier2(out SimpleName alias) == false)
                    {
                        return false;
                    }
                    ar.Alias = alias;
                }
                else if (GetLookAheadTokenKind() == TokenId.TempVar)
                {
                    // A TempVar alias is taken as raw token text through ParseIdentifier3, which
                    // consumes one token without further checks.
                    if (ParseIdentifier3(out SimpleName tempAlias) == false)
                    {
                        return false;
                    }
                    ar.Alias = tempAlias;
                }
                else
                {
                    return false;
                }
            }
        }

        // TABLESAMPLE is accepted only after the alias, matching the grammar order.
        // ParseTableSample consumes the keyword itself.
        if (GetLookAheadTokenKind() == TokenId.Tablesample)
        {
            if (ParseTableSample(out TableSampleNode o2) == false)
            {
                return false;
            }

            ar.Owner = o2;
        }

        // A hint list is accepted again after the alias and sample, in either the WITH (...) form
        // or the bare (...) form.
        kind = GetLookAheadTokenKind();
        if ((kind == TokenId.OpenParen) || AheadIsTokenSequence(TokenId.With, TokenId.OpenParen))
        {
            if (ParseWithOptionList(out WithOptions o3) == false)
            {
                return false;
            }
            ar.Database = o3;
        }

        // The end offset comes from the last token consumed by whichever optional part came last,
        // so the range covers the name through that part.
        ar.EndOffset = Token.EndOffset;
        return true;
    }

    //*****************************************************************************************************
    //  Syntax
    //      <table_option> ::=
    //            DATA_COMPRESSION = ...
    //          | FILETABLE_DIRECTORY = ...
    //          | FILETABLE_COLLATE_FILENAME = ...
    //          | FILETABLE_PRIMARY_KEY_CONSTRAINT_NAME = ...
    //          | FILETABLE_STREAMID_UNIQUE_CONSTRAINT_NAME = ...
    //          | FILETABLE_FULLPATH_UNIQUE_CONSTRAINT_NAME = ...
    //          | SYSTEM_VERSIONING = ...
    //          | REMOTE_DATA_ARCHIVE = ...
    //          | DATA_DELETION = ...
    //          | LEDGER = ...
    //          | <memory_optimized_option>
    //*****************************************************************************************************
    private bool ParseTableOption(out TableOptionsNode4 ar)
    {
        // Parses one table option by dispatching on its leading keyword. The keyword is not
        // consumed here, so each sub-parser starts at it. Every branch stores its result on one
        // property of TableOptionsNode4 and calls SetOptionsKind, and that kind is what tells a
        // reader which property holds the value. For example, LEDGER fills TextImage and sets the
        // kind to Ledger.
        ar = new TableOptionsNode4(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Data_Compression:
            {
                if (ParseDataCompressionOption(out DataCompressionNode o) == false)
                {
                    return false;
                }
                ar.Durability = o;
                ar.SetOptionsKind(TableOptionType.DataCompression);
                break;
            }

            case TokenId.Filetable_Directory:
            {
                if (ParseNameSetting(out SingleExpressionNode3 o) == false)
                {
                    return false;
                }
                ar.FileGroup = o;
                ar.SetOptionsKind(TableOptionType.FileTableDirectory);
                break;
            }

            case TokenId.Filetable_Collate_Filename:
            {
                if (ParseIdentifierSetting(out SingleExpressionNode o) == false)
                {
                    return false;
                }
                ar.FillFactor = o;
                ar.SetOptionsKind(TableOptionType.FileTableCollateFilename);
                break;
            }

            case TokenId.Filetable_Primary_Key_Constraint_Name:
            {
                if (ParseTargetSetting(out AssignedIdentifierOption o) == false)
                {
                    return false;
                }
                ar.IndexOption = o;
                ar.SetOptionsKind(TableOptionType.FileTablePrimaryKeyConstraintName);
                break;
            }

            case TokenId.Filetable_Streamid_Unique_Constraint_Name:
            {
                if (ParseSchemaSetting(out ExpressionHolderNode o) == false)
                {
                    return false;
                }
                ar.LockEscalation = o;
                ar.SetOptionsKind(TableOptionType.FileTableStreamIdUniqueConstraintName);
                break;
            }

            case TokenId.Filetable_Fullpath_Unique_Constraint_Name:
            {
                if (ParseOwnerSetting(out WrapperNode5 o) == false)
                {
                    return false;
                }
                ar.MemoryOptimized = o;
                ar.SetOptionsKind(TableOptionType.FileTableFullPathUniqueConstraintName);
                break;
            }

            case TokenId.System_Versioning:
            {
                if (ParseSystemVersioning(out ItemListNode7 o) == false)
                {
                    return false;
                }
                ar.PartitionScheme = o;
                ar.SetOptionsKind(TableOptionType.SystemVersioning);
                break;
            }

            case TokenId.Remote_Data_Archive:
            {
                if (ParseRemoteDataArchiveOption(out OnOffOptionsNode o) == false)
                {
                    return false;
                }
                ar.Rebuild = o;
                ar.SetOptionsKind(TableOptionType.RemoteDataArchive);
                break;
            }

            case TokenId.Data_Deletion:
            {
                if (ParseDataDeletionOption(out TemporalRetentionClause o) == false)
                {
                    return false;
                }
                ar.SystemVersioning = o;
                ar.SetOptionsKind(TableOptionType.DataDeletion);
                break;
            }

            case TokenId.Ledger:
            {
                if (ParseLedgerOption(out ItemListNode13 o) == false)
                {
                    return false;
                }
                ar.TextImage = o;
                ar.SetOptionsKind(TableOptionType.Ledger);
                break;
            }

            default:
            {
                // Memory-optimized options have no single leading keyword, so they are recognised
                // through the MemoryOptionTokens table. Any other token fails without being
                // consumed.
                if (MemoryOptionTokens[(int)LookAheadToken.Id] != 0)
                {
                    if (ParseMemoryTableOption(out MemoryOptionNode o) == false)
                    {
                        return false;
                    }
                    ar.Compression = o;
                    ar.SetOptionsKind(TableOptionType.Memory);
                }
                else
                {
                    return false;
                }
                break;
            }
        }

        // On success the range ends at the last token of the option that the sub-parser read.
        ar.EndOffset = Token.EndOffset;
        return true;
    }

    //*****************************************************************************************************
    //  Syntax
    //      <tablesample>::=
    //          TABLESAMPLE [SYSTEM] ( sample_number [ PERCENT | ROWS ] )
    //          [REPEATABLE (seed_of_sample) ]
    //*****************************************************************************************************
    private bool ParseTableSample(out TableSampleNode ar)
    {
        // sn receives the sample size and rs the optional repeat seed. Both are parsed as OR-level
        // expressions.
        SqlExpression sn;
        SqlExpression rs;

        // The node starts at TABLESAMPLE, which the next Advance consumes unchecked. Callers must
        // already have seen TABLESAMPLE ahead, as ParseTableReference does.
        ar = new TableSampleNode(LookAheadToken.TextRange);

        Advance();

        // The sample type defaults to Percent and changes only when ROWS follows the size. For
        // example, TABLESAMPLE (10) and TABLESAMPLE (10 PERCENT) both give Percent with SizeNode
        // 10, while TABLESAMPLE (500 ROWS) gives Rows.
        ar.SetSampleType(TableSampleType.Percent);

        if (GetLookAheadTokenKind() == TokenId.System)
        {
            Advance();
            ar.SetIsRepeatable(true);
        }

        // The sample size must be enclosed in parentheses. A missing opening parenthesis fails the
        // call after TABLESAMPLE has been consumed.
        if (TryConsumeToken(TokenId.OpenParen) == false)
        {
            return false;
        }

        if (ParseOrExpression(out sn) == false)
        {
            return false;
        }

        ar.SizeNode = sn;

        if ((GetLookAheadTokenKind() == TokenId.Percent) || (GetLookAheadTokenKind() == TokenId.Rows))
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Percent:
                    Advance();
                    break;

                case TokenId.Rows:
                    Advance();
                    ar.SetSampleType(TableSampleType.Rows);
                    break;

                default:
                    return false;
            }
        }

        // The closing parenthesis is required after the size and its optional unit keyword.
        if (TryConsumeToken(TokenId.CloseParen) == false)
        {
            return false;
        }

        // REPEATABLE is optional. When present, it must be followed by a parenthesized seed
        // expression, which is stored in SeedNode. For example, REPEATABLE (7) sets SeedNode to
        // the literal 7.
        if (GetLookAheadTokenKind() == TokenId.Repeatable)
        {
            Advance();

            if (TryConsumeToken(TokenId.OpenParen) == false)
            {
                return false;
            }

            if (ParseOrExpression(out rs) == false)
            {
                return false;
            }

            ar.SeedNode = rs;

            if (TryConsumeToken(TokenId.CloseParen) == false)
            {
                return false;
            }
        }

        ar.EndOffset = Token.EndOffset;
        return true;
    }

    //*****************************************************************************************************
    //  Syntax
    //      <table_source> ::=
    //            table_name [ [ AS ] table_alias ] [ <tablesample> ] [ WITH ( table_hint [ [ , ]...n ] ) ]
    //          | derived_table | ( <joined_table> ) | OPENXML ...
    //          | @variable.function_call ( ... ) | @variable [ [ AS ] table_alias ]
    //          | CONTAINSTABLE ... | FREETEXTTABLE ... | <rowset_function>
    //          | GENERATE_SERIES ( ... ) | OPENJSON ( ... ) | PREDICT ( ... ) | STRING_SPLIT ( ... )
    //          | user_defined_function
    //      followed by any number of
    //            <pivoted_table> | <unpivoted_table>
    //          | <joined_type> <table_source> [ ON <search_condition> ]
    //*****************************************************************************************************
    private bool ParseTableSource(out TableSourceNode ar)
    {
        // Parses one table source and then folds any following PIVOT, UNPIVOT and join clauses
        // onto it. The returned node may therefore be a Pivot, Unpivot or JoinedTable node that
        // wraps the first source. Each kind of source is stored on its own TableSourceNode
        // property as named here, and SetSourceType records the kind. Consumers must read the
        // property that matches GetSourceType().
        Token t = LookAheadToken;
        ar = new TableSourceNode(t.TextRange);

        TokenId kind = GetLookAheadTokenKind();

        // An opening parenthesis can start either a derived table or a parenthesized join. The
        // derived-table parse is tried first, and the position saved in offset is restored if that
        // attempt fails.
        if (kind == TokenId.OpenParen)
        {
            int offset = Offset;

            if (ParseDerivedTable(out DerivedTableNode derived))
            {
                ar.SampleClause = derived;
                ar.SetSourceType(TableSourceType.DerivedTable);
            }
            else
            {
                // Rewinding is needed because ParseDerivedTable may have consumed tokens before
                // failing. Without it, the join attempt below would start partway through the
                // input.
                GoToOffset(offset);
            }

            // When no derived table was found, the parenthesis is consumed and its contents must
            // parse as a JoinedTable or ParenthesizedJoinedTable. A lone table name inside the
            // parentheses fails this check.
            if (ar.GetSourceType() != TableSourceType.DerivedTable)
            {
                Advance();

                if (ParseTableSource(out TableSourceNode inner) == false)
                {
                    return false;
                }

                TableSourceType innerType = inner.GetSourceType();
                if ((innerType != TableSourceType.JoinedTable) && (innerType != TableSourceType.ParenthesizedJoinedTable))
                {
                    return false;
                }

                ar.SetSourceType(TableSourceType.ParenthesizedJoinedTable);
                // The inner node's join is kept on OperandTable, and the closing
                // parenthesis must follow.
                ar.OperandTable = inner.JoinedTable ?? inner.OperandTable;

                if (TryConsumeToken(TokenId.CloseParen) == false)
                {
                    return false;
                }
            }
        }
        else if (kind == TokenId.Openxml)
        {
            // OPENXML is parsed by ParseOpenRowsetSource and stored on UnpivotClause.
            if (ParseOpenRowsetSource(out MultiPartNode openXml) == false)
            {
                return false;
            }
            ar.UnpivotClause = openXml;
            ar.SetSourceType(TableSourceType.OpenXml);
        }
        else if (AheadIsTokenSequence(TokenId.LocalVar, TokenId.Dot))
        {
            // The two-token test for a local variable followed by a dot runs before the
            // single-variable test. The single test would also match @v.func(...) and leave the
            // dot unparsed.
            if (ParseOpenRowsetSource(out ColumnSetNode call) == false)
            {
                return false;
            }
            ar.WithClause = call;
            ar.SetSourceType(TableSourceType.VariableFunctionCall);
        }
        else if (AheadIsTokenSequence(TokenId.LocalVar))
        {
            // A plain table variable, with its optional alias, is parsed by
            // ParseAliasedTableSource and stored on WhereClause.
            if (ParseAliasedTableSource(out BinaryOperandNode variable) == false)
            {
                return false;
            }
            ar.WhereClause = variable;
            ar.SetSourceType(TableSourceType.Variable);
        }
        else if (AheadIsTableWithHints() == false)
        {
            // When AheadIsTableWithHints reports false, the source is tried as a function-like
            // form: full-text functions, rowset functions, the named built-ins below and finally a
            // user-defined function. When it reports true, the table-name branch further down is
            // used instead.
            kind = GetLookAheadTokenKind();

            if ((kind == TokenId.Containstable) || (kind == TokenId.Freetexttable))
            {
                if (ParseFullTextTableFunction(out FullTextSearchNode fullText) == false)
                {
                    return false;
                }
                ar.JoinHints = fullText;
                ar.SetSourceType(TableSourceType.FullTextSearchFunction);
            }
            else if (RowsetFunctionTokens[(int)LookAheadToken.Id] != 0)
            {
                // Rowset functions are recognised through the RowsetFunctionTokens table rather
                // than by single keywords.
                if (ParseRowsetTableSource(out CompoundNode rowset) == false)
                {
                    return false;
                }
                ar.OptionClause = rowset;
                ar.SetSourceType(TableSourceType.Rowset);
            }
            else
            {
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Generate_Series:
                    {
                        if (ParseTwoArgumentFunction(out TripleChildNode series) == false)
                        {
                            return false;
                        }
                        ar.OrderClause = series;
                        ar.SetSourceType(TableSourceType.GenerateSeries);
                        break;
                    }

                    case TokenId.Openjson:
                    {
                        if (ParseOpenRowsetClause(out TableOptionsNode5 openJson) == false)
                        {
                            return false;
                        }
                        ar.TailClause = openJson;
                        ar.SetSourceType(TableSourceType.OpenJson);
                        break;
                    }

                    case TokenId.Predict:
                    {
                        if (ParsePredictFunction(out QuadPartNode predict) == false)
                        {
                            return false;
                        }
                        ar.LockClause = predict;
                        ar.SetSourceType(TableSourceType.Predict);
                        break;
                    }

                    case TokenId.String_Split:
                    {
                        if (ParseFullTextTableReference(out AssignmentNode3 split) == false)
                        {
                            return false;
                        }
                        ar.AnnotationNode = split;
                        ar.SetSourceType(TableSourceType.StringSplit);
                        break;
                    }

                    default:
                    {
                        // The user-defined function test accepts a token marked in
                        // FunctionNameTokens, a leading double colon, a quoted identifier followed
                        // by a colon, a plain identifier, or a data type name immediately followed
                        // by an opening parenthesis. That last check looks two tokens ahead.
                        if ((FunctionNameTokens[(int)LookAheadToken.Id] != 0)
                            || AheadIsTokenSequence(TokenId.Colon, TokenId.Colon)
                            || AheadIsTokenSequence(TokenId.BracketedIdentifier, TokenId.Colon)
                            || AheadIsIdentifier()
                            || (AheadIsDataTypeName() && AheadTwoIs(TokenId.OpenParen)))
                        {
                            if (ParseTableSourceWithColumns(out TripleOperandNode function) == false)
                            {
                                return false;
                            }
                            ar.PivotClause = function;
                            ar.SetSourceType(TableSourceType.UserDefinedFunction);
                            break;
                        }

                        // A token that matches none of these forms fails without being consumed.
                        return false;
                    }
                }
            }
        }
        else if ((TableNameTokens[(int)LookAheadToken.Id] != 0) || AheadIsIdentifier())
        {
            // Reached only when AheadIsTableWithHints reports true, and the lookahead must also be
            // a table-name token or an identifier. An input such as "dbo.Orders AS o WITH
            // (NOLOCK)" is read as a whole by ParseTableReference.
            if (ParseTableReference(out NamedObjectReference table) == false)
            {
                return false;
            }
            ar.TableReference = table;
            ar.SetSourceType(TableSourceType.TableNameAlias);
        }
        else
        {
            return false;
        }

        // Continuation clauses are applied one at a time while the lookahead is marked in
        // TableSourceContinuationTokens. Each clause replaces ar with a new node that wraps the
        // previous ar, so clauses handled by this loop nest to the left in source order.
        while (TableSourceContinuationTokens[(int)LookAheadToken.Id] != 0)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Pivot:
                {
                    if (ParseAliasedPrincipal(out ThreePartNode2 pivot) == false)
                    {
                        return false;
                    }

                    // The source parsed so far becomes the pivot's Source, and a new Pivot node
                    // created with the old node's range takes its place. For example, T PIVOT
                    // (...) AS p yields a Pivot node whose HintClause.Source is T.
                    pivot.Source = ar;

                    TableSourceNode pivoted = new TableSourceNode(ar.TextRange);
                    pivoted.SetSourceType(TableSourceType.Pivot);
                    pivoted.HintClause = pivot;
                    ar = pivoted;
                    break;
                }

                case TokenId.Unpivot:
                {
                    if (ParseAliasedExpression(out UnpivotClause2 unpivot) == false)
                    {
                        return false;
                    }

                    // UNPIVOT is wrapped the same way, with the previous node stored on First and
                    // the clause on ForClause.
                    unpivot.First = ar;

                    TableSourceNode unpivoted = new TableSourceNode(ar.TextRange);
                    unpivoted.SetSourceType(TableSourceType.Unpivot);
                    unpivoted.ForClause = unpivot;
                    ar = unpivoted;
                    break;
                }

                default:
                {
                    // A marked continuation token that is not PIVOT, UNPIVOT or a token in
                    // JoinTokens fails here instead of ending the loop.
                    if (JoinTokens[(int)LookAheadToken.Id] == 0)
                    {
                        return false;
                    }

                    if (ParseJoin(out TableJoinNode2 join) == false)
                    {
                        return false;
                    }

                    // The right operand is parsed by a full recursive call, which runs its own
                    // continuation loop. A join that directly follows the right operand is
                    // therefore absorbed into it, so A CROSS JOIN B CROSS JOIN C groups as A
                    // joined with (B CROSS JOIN C).
                    if (ParseTableSource(out TableSourceNode right) == false)
                    {
                        return false;
                    }

                    SqlExpression condition = null;
                    TableJoinType joinType = join.GetJoinType();

                    // Only inner and outer joins carry a search condition. Cross joins and both
                    // APPLY forms leave condition null, so their Target is null.
                    if ((joinType == TableJoinType.InnerJoin)
                        || (joinType == TableJoinType.LeftOuterJoin)
                        || (joinType == TableJoinType.FullOuterJoin)
                        || (joinType == TableJoinType.RightOuterJoin))
                    {
                        // ON is required before the search condition, and ParseExpression then
                        // reads the condition itself.
                        if (TryConsumeToken(TokenId.On) == false)
                        {
                            return false;
                        }

                        if (ParseExpression(out condition) == false)
                        {
                            return false;
                        }
                    }

                    // The joined node's range merges the left and right ranges, while the
                    // ContextMergeNode keeps only the left range. Left, Right, Modifier and Target
                    // hold the left source, the right source, the join operator and the condition.
                    TableSourceNode joined = new TableSourceNode(ar.TextRange.MergeWith(right.TextRange));
                    joined.SetSourceType(TableSourceType.JoinedTable);
                    joined.JoinedTable = new ContextMergeNode(ar.TextRange)
                    {
                        Left = ar,
                        Right = right,
                        Modifier = join,
                        Target = condition
                    };
                    ar = joined;
                    break;
                }
            }
        }

        // Only the outermost node gets its end offset here. Wrapped nodes keep the range they were
        // created with.
        TableSourceNode x = ar;
        t = Token;
        x.EndOffset = t.EndOffset;
        return true;
    }

    //********************************************************************
    // Syntax
    //      <keyword> value_list [ , value_list ...n ]
    //********************************************************************
    private bool ParseExpressionList(out EntryListNode3 ar)
    {
        // Parses a keyword followed by one or more comma-separated value lists. The keyword is
        // consumed unchecked, and each ParseValueList result is appended to Entries in order. For
        // example, two lists separated by one comma give two entries.
        ar = new EntryListNode3(LookAheadToken.TextRange);

        Advance();

        if (ParseValueList(out OwnedEntriesNode o) == false)
        {
            return false;
        }

        ar.Entries.Add(o);

        // The loop stops at the first token that is not a comma. A trailing comma without a valid
        // value list after it makes the whole list fail.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            if (ParseValueList(out OwnedEntriesNode o1) == false)
            {
                return false;
            }

            ar.Entries.Add(o1);
        }

        ar.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// Consumes exactly one token and wraps its text and range in a SimpleName. It never fails and
    /// does not check the token kind, so callers must confirm the kind first, as
    /// ParseTableReference does for TempVar.
    /// </summary>
    private bool ParseIdentifier3(out SimpleName ar)
    {
        Advance();

        ar = new SimpleName(TokenText, Token.TextRange);
        ar.EndOffset = Token.EndOffset;
        return true;
    }

    //********************************************************************
    // Syntax
    //      <keyword> { PRIMARY | identifier }
    //********************************************************************
    private bool ParseConstraintReference(out WrappedNode4 ar)
    {
        // Parses a keyword followed by either PRIMARY or an identifier. The keyword is consumed
        // unchecked, and the result is stored on Inner.
        ar = new WrappedNode4(LookAheadToken.TextRange);

        Advance();

        if (GetLookAheadTokenKind() == TokenId.Primary)
        {
            // PRIMARY is kept as a SimpleName built from the consumed token's own text and range,
            // so later stages see it in the same shape as a name.
            Advance();
            ar.Inner = new SimpleName(TokenText, Token.TextRange);
        }
        else if (AheadIsIdentifier())
        {
            if (ParseIdentifier2(out SimpleName o) == false)
            {
                return false;
            }
            ar.Inner = o;
        }
        else
        {
            // Any other token fails, with the keyword already consumed.
            return false;
        }

        ar.EndOffset = Token.EndOffset;
        return true;
    }

    //********************************************************************
    // Syntax
    //      <keyword> [ { expression | @variable } , { @variable | 'string' } , { expression | @variable } ]
    //********************************************************************
    private bool ParseThrowStatement(out DelimitedStatement ar)
    {
        // Parses a keyword with an optional three-part argument group. If the token after the
        // keyword is not marked in KeyValueTokens, the method succeeds with only the keyword
        // consumed and leaves Open, Body and Close unset.
        ar = new DelimitedStatement(LookAheadToken.TextRange);

        Advance();

        if (KeyValueTokens[(int)LookAheadToken.Id] != 0)
        {
            // For the first and third parts, SignedExpressionTokens is tested before LocalVar, so
            // any token marked there takes the expression path.
            if (SignedExpressionTokens[(int)LookAheadToken.Id] != 0)
            {
                if (ParseSignedExpression(out SqlExpression o1) == false)
                {
                    return false;
                }
                ar.Open = o1;
            }
            else if (GetLookAheadTokenKind() == TokenId.LocalVar)
            {
                if (ParseTextKeyword(out SimpleName o2) == false)
                {
                    return false;
                }
                ar.Open = o2;
            }
            else
            {
                return false;
            }

            // The three parts must be separated by exactly two commas, and a missing comma fails
            // the call.
            if (TryConsumeToken(TokenId.Comma) == false)
            {
                return false;
            }

            // The middle part allows only a local variable or a string literal, not a general
            // expression.
            switch (GetLookAheadTokenKind())
            {
                case TokenId.LocalVar:
                {
                    if (ParseTextKeyword(out SimpleName o3) == false)
                    {
                        return false;
                    }
                    ar.Body = o3;
                    break;
                }

                case TokenId.StringLiteral:
                {
                    if (ParseStringLiteral(out QuotedStringLiteral o4) == false)
                    {
                        return false;
                    }
                    ar.Body = o4;
                    break;
                }

                default:
                    return false;
            }

            if (TryConsumeToken(TokenId.Comma) == false)
            {
                return false;
            }

            // The third part follows the same rule as the first: a signed expression or a local
            // variable, stored on Close.
            if (SignedExpressionTokens[(int)LookAheadToken.Id] != 0)
            {
                if (ParseSignedExpression(out SqlExpression o5) == false)
                {
                    return false;
                }
                ar.Close = o5;
            }
            else if (GetLookAheadTokenKind() == TokenId.LocalVar)
            {
                if (ParseTextKeyword(out SimpleName o6) == false)
                {
                    return false;
                }
                ar.Close = o6;
            }
            else
            {
                return false;
            }
        }

        ar.EndOffset = Token.EndOffset;
        return true;
    }

    //********************************************************************
    // Syntax
    //      TOP ( expression ) [ PERCENT ]
    //********************************************************************
    private bool ParseTopExpression(out ToggleOptionNode ar)
    {
        // Parses TOP with a mandatory parenthesized count. The TOP keyword is consumed unchecked,
        // and the count is read with ParseOrExpression into Condition.
        ar = new ToggleOptionNode(LookAheadToken.TextRange);

        Advance();

        if (TryConsumeToken(TokenId.OpenParen) == false)
        {
            return false;
        }

        if (ParseOrExpression(out SqlExpression o) == false)
        {
            return false;
        }

        ar.Condition = o;

        if (TryConsumeToken(TokenId.CloseParen) == false)
        {
            return false;
        }

        // A following PERCENT is recorded through SetEnabled(true). For example, TOP (10) PERCENT
        // sets Condition to 10 and turns Enabled on, while TOP (10) leaves Enabled unchanged.
        if (GetLookAheadTokenKind() == TokenId.Percent)
        {
            Advance();
            ar.SetEnabled(true);
        }

        ar.EndOffset = Token.EndOffset;
        return true;
    }

    //********************************************************************
    // Syntax
    //      TOP { ( expression ) | literal } [ PERCENT ] [ WITH TIES ]
    //********************************************************************
    private bool ParseTopClause(out ToggleOptionNode ar)
    {
        // Parses TOP where the count may be parenthesized or a bare literal, followed by an
        // optional PERCENT and an optional WITH TIES. For example, TOP 10 PERCENT WITH TIES stores
        // the literal 10 in Condition and sets both Enabled and Forced.
        ar = new ToggleOptionNode(LookAheadToken.TextRange);

        Advance();

        // A parenthesized count can be any OR-level expression. Without parentheses, only tokens
        // marked in TopLiteralTokens are allowed, and they are read as a literal.
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();

            if (ParseOrExpression(out SqlExpression o1) == false)
            {
                return false;
            }

            ar.Condition = o1;

            if (TryConsumeToken(TokenId.CloseParen) == false)
            {
                return false;
            }
        }
        else if (TopLiteralTokens[(int)LookAheadToken.Id] != 0)
        {
            if (ParseLiteralExpression(out NamedNode o2) == false)
            {
                return false;
            }

            ar.Condition = o2;
        }
        else
        {
            // Any other token after TOP fails, with TOP already consumed.
            return false;
        }

        if (GetLookAheadTokenKind() == TokenId.Percent)
        {
            Advance();
            ar.SetEnabled(true);
        }

        // Any WITH directly after the count and optional PERCENT is taken as the start of WITH
        // TIES. WITH followed by anything other than TIES fails the call.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();

            if (TryConsumeToken(TokenId.Ties) == false)
            {
                return false;
            }

            ar.SetForced(true);
        }

        // The range ends at the last token consumed, which is the count, PERCENT or TIES depending
        // on which parts were written.
        ar.EndOffset = Token.EndOffset;
        return true;
    }

    #endregion // Query

#pragma warning restore IDE1006 // Naming Styles
}
