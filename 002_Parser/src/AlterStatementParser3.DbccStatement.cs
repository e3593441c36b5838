/*
 * Turns T-SQL token sequences into syntax nodes for DBCC commands, DECLARE, DELETE, derived
 * tables, ENABLE or DISABLE TRIGGER, aggregate calls and a distribution table option, by recursive
 * descent. Every routine follows one shape: it creates its node starting at the lookahead token's
 * range, consumes tokens with Advance or TryConsumeToken, and hands nested constructs to other
 * Parse methods. On success it sets EndOffset to the end of the last consumed token. Any failure
 * returns false at once, leaving the out node partly filled and the tokens consumed so far not
 * rewound. ParseDbccStatement dispatches to the DBCC sub-parsers, and ParseDerivedTable reuses
 * ParseDeleteStatement for a nested DELETE.
 */
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    // DBCC <command>
    private bool ParseDbccStatement(out DbccStatement2 result)
    {
        // The node starts at the DBCC keyword, and Advance then steps past it so the switch sees
        // the command keyword. The shown trace, update-usage and user-options sub-parsers each
        // advance past that command keyword themselves, so it must still be the lookahead when
        // they are called.
        result = new DbccStatement2(LookAheadToken.TextRange);

        // Advance token after dbcc id
        Advance();

        // Each case stores the sub-parser's node in its own property and records the command kind
        // with SetDbccType; a failing sub-parser fails the whole statement. Example: DBCC TRACEON
        // (3604) reaches the Traceon case, its node goes into SecurityPredicate and the type
        // becomes TraceOn.
        switch (GetLookAheadTokenKind())
        {
        case TokenId.Checkalloc:
            if (!ParseCheckAllocation(out SingleChildNode checkAlloc))
                return false;
            result.Argument = checkAlloc;
            result.SetDbccType(DbccType.CheckAlloc);
            break;
        case TokenId.Checkcatalog:
            if (!ParseCheckCatalog(out ValueNode checkCatalog))
                return false;
            result.Option = new ChildAndListNode(checkCatalog.TextRange) { Single = checkCatalog.Value };
            result.SetDbccType(DbccType.CheckCatalog);
            break;
        case TokenId.Checkconstraints:
            if (!ParseCheckConstraints(out CheckConstraintsStatement checkConstraints))
                return false;
            result.Command = checkConstraints;
            result.SetDbccType(DbccType.CheckConstraints);
            break;
        case TokenId.Checkdb:
            if (!ParseCheckDb(out ChildAndListNode checkDb))
                return false;
            result.Target = checkDb;
            result.SetDbccType(DbccType.CheckDb);
            break;
        case TokenId.Checkfilegroup:
            if (!ParseCheckFileGroup(out ListedNode checkFileGroup))
                return false;
            result.Parameter = checkFileGroup;
            result.SetDbccType(DbccType.CheckFileGroup);
            break;
        case TokenId.Checkident:
            if (!ParseCheckIdent(out RangeNode3 checkIdent))
                return false;
            result.Setting = checkIdent;
            result.SetDbccType(DbccType.CheckIdent);
            break;
        case TokenId.Checktable:
            if (!ParseCheckTable(out ColumnListClause checkTable))
                return false;
            result.Flag = checkTable;
            result.SetDbccType(DbccType.CheckTable);
            break;
        case TokenId.Cleantable:
            if (!ParseDbccCleanTable(out TriplePartNode cleanTable))
                return false;
            result.Table = cleanTable;
            result.SetDbccType(DbccType.CleanTable);
            break;
        case TokenId.Clonedatabase:
            if (!ParseDbccCloneDatabase(out RangeClause cloneDatabase))
                return false;
            result.SecondaryIndex = cloneDatabase;
            result.SetDbccType(DbccType.CloneDatabase);
            break;
        case TokenId.Dbreindex:
            if (!ParseDbccDbReindex(out ThreeChildNode dbReindex))
                return false;
            result.Column = dbReindex;
            result.SetDbccType(DbccType.DbReindex);
            break;
        case TokenId.Dropcleanbuffers:
            if (!ParseDbccDropCleanBuffers(out PlaceholderNode8 dropCleanBuffers))
                return false;
            result.Result = dropCleanBuffers;
            result.SetDbccType(DbccType.DropCleanBuffers);
            break;
        case TokenId.Freeproccache:
            if (!ParseFreeProcCache(out WrapperNode2 freeProcCache))
                return false;
            result.Trace = freeProcCache;
            result.SetDbccType(DbccType.FreeProcCache);
            break;
        case TokenId.Freesessioncache:
            if (!ParseDbccFreeSessionCache(out EmptyNode5 freeSessionCache))
                return false;
            result.Row = freeSessionCache;
            result.SetDbccType(DbccType.FreeSessionCache);
            break;
        case TokenId.Freesystemcache:
            if (!ParseDbccFreeSystemCache(out CommonTableBlock freeSystemCache))
                return false;
            result.Schema = freeSystemCache;
            result.SetDbccType(DbccType.FreeSystemCache);
            break;
        case TokenId.Help:
            if (!ParseDbccHelp(out ListWrapperNode help))
                return false;
            result.Database = help;
            result.SetDbccType(DbccType.Help);
            break;
        case TokenId.Indexdefrag:
            if (!ParseDbccIndexDefrag(out FourPartNode2 indexDefrag))
                return false;
            result.Check = indexDefrag;
            result.SetDbccType(DbccType.IndexDefrag);
            break;
        case TokenId.Inputbuffer:
            if (!ParseDbccInputBuffer(out PairNode9 inputBuffer))
                return false;
            result.Repair = inputBuffer;
            result.SetDbccType(DbccType.IndexBuffer);
            break;
        case TokenId.Opentran:
            if (!ParseDbccOpenTran(out ChildWrapperNode2 openTran))
                return false;
            result.Report = openTran;
            result.SetDbccType(DbccType.OpenTran);
            break;
        case TokenId.Outputbuffer:
            if (!ParseDbccOutputBuffer(out ConditionPairNode outputBuffer))
                return false;
            result.Summary = outputBuffer;
            result.SetDbccType(DbccType.OutputBuffer);
            break;
        case TokenId.Proccache:
            if (!ParseDbccProcCache(out EmptyNode7 procCache))
                return false;
            result.Limit = procCache;
            result.SetDbccType(DbccType.ProcCache);
            break;
        case TokenId.Show_Statistics:
            if (!ParseDbccShowStatistics(out OperandPairNode2 showStatistics))
                return false;
            result.Filter = showStatistics;
            result.SetDbccType(DbccType.ShowStatistics);
            break;
        case TokenId.Showcontig:
            if (!ParseDbccShowContig(out ArgumentListNode showContig))
                return false;
            result.Sort = showContig;
            result.SetDbccType(DbccType.ShowContig);
            break;
        case TokenId.Shrinkdatabase:
            if (!ParseDbccShrinkDatabase(out PairedListNode shrinkDatabase))
                return false;
            result.Group = shrinkDatabase;
            result.SetDbccType(DbccType.ShrinkDatabase);
            break;
        case TokenId.Shrinkfile:
            if (!ParseDbccShrinkFile(out BinaryExpressionNode shrinkFile))
                return false;
            result.SecurityTarget = shrinkFile;
            result.SetDbccType(DbccType.ShrinkFile);
            break;
        case TokenId.Sqlperf:
            if (!ParseSqlPerf(out WrapperNode7 sqlPerf))
                return false;
            result.SecurityFilter = sqlPerf;
            result.SetDbccType(DbccType.SqlPerf);
            break;
        case TokenId.Traceoff:
            if (!ParseDbccTraceOffStatement(out ExpressionListNode8 traceOff))
                return false;
            result.SecurityRole = traceOff;
            result.SetDbccType(DbccType.TraceOff);
            break;
        case TokenId.Traceon:
            if (!ParseDbccTraceOnStatement(out ArgumentListNode3 traceOn))
                return false;
            result.SecurityPredicate = traceOn;
            result.SetDbccType(DbccType.TraceOn);
            break;
        case TokenId.Tracestatus:
            if (!ParseDbccTraceStatusStatement(out ChildListNode3 traceStatus))
                return false;
            result.SecurityAction = traceStatus;
            result.SetDbccType(DbccType.TraceStatus);
            break;
        case TokenId.Updateusage:
            if (!ParseDbccUpdateUsageStatement(out ConditionalListNode updateUsage))
                return false;
            result.SecurityPolicy = updateUsage;
            result.SetDbccType(DbccType.UpdateUsage);
            break;
        case TokenId.Useroptions:
            if (!ParseDbccUserOptionsStatement(out EmptyNode4 userOptions))
                return false;
            result.SecurityOptions = userOptions;
            result.SetDbccType(DbccType.UserOptions);
            break;
        default:
            // dllname ( FREE )
            if (AheadIsIdentifier())
            {
                // Any token not listed above is accepted only when it can be an identifier, and is
                // then read as the dll-name ( FREE ) form; a keyword that is neither listed nor an
                // identifier rejects the statement.
                if (!ParseDbccDllNameFree(out DbccDllNameFreeOption dllNameFree))
                    return false;
                result.Status = dllNameFree;
                result.SetDbccType(DbccType.DllNameFree);
            }
            else
            {
                return false;
            }
            break;
        }

        // This runs only after a case succeeded, so the DBCC node ends where the chosen command's
        // last token ends, including any WITH option that command consumed.
        result.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Parses TRACEOFF ( expr [ , expr ... ] ) [ WITH NO_INFOMSGS ] into the Items list of its
    /// node. The first ParseBooleanExpression runs unconditionally, so at least one flag is
    /// required and empty parentheses fail. Example: TRACEOFF (1204, 1222) WITH NO_INFOMSGS yields
    /// two items and ends at NO_INFOMSGS; the WITH option is checked but not stored on the node.
    /// </summary>
    private bool ParseDbccTraceOffStatement(out ExpressionListNode8 result)
    {
        result = new ExpressionListNode8(LookAheadToken.TextRange);

        // Advance token after traceoff id
        Advance();

        // Parse '('
        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        // Parse first expression
        if (!ParseBooleanExpression(out SqlExpression expression))
            return false;

        result.Items.Add(expression);
        // The loop continues while a comma follows an expression; a trailing comma before ')'
        // makes the next expression parse fail.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseBooleanExpression(out SqlExpression expression2))
                return false;

            result.Items.Add(expression2);
        }

        // Parse ')'
        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        // Parse OptionDbcc
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            // After WITH only NO_INFOMSGS is accepted; any other word fails the statement rather
            // than being left for the caller.
            if (!TryConsumeToken(TokenId.No_Infomsgs))
                return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Same grammar and behavior as ParseDbccTraceOffStatement, building an ArgumentListNode3; the
    /// flag list must be non-empty here too.
    /// </summary>
    private bool ParseDbccTraceOnStatement(out ArgumentListNode3 result)
    {
        result = new ArgumentListNode3(LookAheadToken.TextRange);

        // Advance token after traceon id
        Advance();

        // Parse '('
        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        // Parse first expression
        if (!ParseBooleanExpression(out SqlExpression expression1))
            return false;

        result.Items.Add(expression1);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseBooleanExpression(out SqlExpression expression2))
                return false;

            result.Items.Add(expression2);
        }

        // Parse ')'
        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        // Parse OptionDbcc
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.No_Infomsgs))
                return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Unlike TRACEON and TRACEOFF, the expression list inside the parentheses is optional here, so
    /// TRACESTATUS () produces a node with no items.
    /// </summary>
    private bool ParseDbccTraceStatusStatement(out ChildListNode3 result)
    {
        result = new ChildListNode3(LookAheadToken.TextRange);

        // Advance token after tracestatus id
        Advance();

        // Parse '('
        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        // Parse optional expression list
        if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 ||
            AheadIsIdentifier() ||
            AheadIsTableFunctionCall() ||
            AheadIsExpressionStart() ||
            AheadIsStatementKeyword() ||
            AheadIsRankingFunctionCall())
        {
            // The test above decides whether the token after '(' can begin an expression: a
            // nonzero entry in ExpressionStartTokens for its token id, or any of the lookahead
            // predicates. If none holds, the list is skipped and ')' must follow directly; for
            // example TRACESTATUS (-1) enters here, TRACESTATUS () does not.
            if (!ParseBooleanExpression(out SqlExpression expression1))
                return false;

            result.Items.Add(expression1);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseBooleanExpression(out SqlExpression expression2))
                    return false;

                result.Items.Add(expression2);
            }
        }

        // Parse ')'
        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        // Parse OptionDbcc
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.No_Infomsgs))
                return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Parses UPDATEUSAGE ( a [ , b [ , c ] ] ) [ WITH option [ , ... ] ]. Up to three positional
    /// arguments fill Operand, Condition and ElseValue in that order. Unlike the trace commands,
    /// WITH here takes a comma-separated list of options read by ParseDbccStatisticsOption and kept
    /// in Items.
    /// </summary>
    private bool ParseDbccUpdateUsageStatement(out ConditionalListNode result)
    {
        result = new ConditionalListNode(LookAheadToken.TextRange);

        // Advance token after updateusage id
        Advance();

        // Parse '('
        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        if (!ParseBooleanExpression(out SqlExpression operand))
            return false;

        result.Operand = operand;

        // Each further argument needs its own comma, so position decides the property: two
        // arguments set Operand and Condition and leave ElseValue null. A fourth argument leaves a
        // comma ahead of ')', and the TryConsumeToken below then fails.
        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseBooleanExpression(out SqlExpression condition))
                return false;

            result.Condition = condition;
        }

        if (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseBooleanExpression(out SqlExpression elseValue))
                return false;

            result.ElseValue = elseValue;
        }

        // Parse ')'
        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        // WITH option [ , ... ]
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            // At least one option must follow WITH. Example: WITH COUNT_ROWS, NO_INFOMSGS adds two
            // option nodes to Items.
            if (!ParseDbccStatisticsOption(out PlainNode option))
                return false;

            result.Items.Add(option);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseDbccStatisticsOption(out PlainNode option2))
                    return false;

                result.Items.Add(option2);
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }


    // COUNT_ROWS | NO_INFOMSGS
    private bool ParseDbccStatisticsOption(out PlainNode result)
    {
        // The node records only the option's source span; which of the two keywords was seen is
        // not stored, so two options differ only by their spans.
        result = new PlainNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
        case TokenId.Count_Rows:
            Advance();
            break;
        case TokenId.No_Infomsgs:
            Advance();
            break;
        default:
            // Any other token fails without being consumed.
            return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// USEROPTIONS takes no argument list; only the optional WITH NO_INFOMSGS may follow, so the
    /// node spans from the keyword to NO_INFOMSGS when it is present.
    /// </summary>
    private bool ParseDbccUserOptionsStatement(out EmptyNode4 result)
    {
        result = new EmptyNode4(LookAheadToken.TextRange);

        // Advance token after useroptions id
        Advance();

        // Parse OptionDbcc
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.No_Infomsgs))
                return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Skips one leading token that this method does not check, then reads an optional GLOBAL and a
    /// name. GLOBAL is recorded with SetNegated(true). Identifiers and TempVar tokens become Left,
    /// while a LocalVar token is read by ParseRawTokenText into Right, so on success exactly one
    /// side is set.
    /// </summary>
    private bool ParseDeallocateStatement(out ComparisonStatement result)
    {
        result = new ComparisonStatement(LookAheadToken.TextRange);

        Advance();

        // GLOBAL
        if (GetLookAheadTokenKind() == TokenId.Global)
        {
            Advance();
            result.SetNegated(true);
        }

        // The identifier test comes first, so a token that counts as an identifier is never routed
        // to the LocalVar or TempVar cases below.
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier2(out SimpleName identifier))
                return false;

            result.Left = identifier;
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
            case TokenId.LocalVar:
                if (!ParseRawTokenText(out SimpleName localVariable))
                    return false;

                result.Right = localVariable;
                break;
            case TokenId.TempVar:
                Advance();
                // The TempVar token is consumed first so that Token, and with it TokenText and the
                // range, refer to that token when the name is built.
                result.Left = new SimpleName(TokenText, Token.TextRange);
                break;
            default:
                return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }


    // <declare_variable>
    private bool ParseDeclareStatement(out DeclareVariableStatement result)
    {
        // The node starts at the DECLARE keyword, which Advance then skips. The token after it
        // selects the form: a LocalVar starts a variable list, while a TempVar or identifier
        // starts a cursor declaration.
        result = new DeclareVariableStatement(LookAheadToken.TextRange);

        Advance();

        // Variable declarations
        if (GetLookAheadTokenKind() == TokenId.LocalVar)
        {
            // Each declaration is read by ParseMergeUsingClause into a DeclaredTypeNode; the loop
            // reuses the same out variable because each node is added to Declarations before the
            // next parse. Example: two comma-separated variables yield two entries.
            if (!ParseMergeUsingClause(out DeclaredTypeNode variableDeclaration))
                return false;

            result.Declarations.Add(variableDeclaration);
            result.SetDeclareType(DeclareType.Variables);

            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseMergeUsingClause(out variableDeclaration))
                    return false;
                result.Declarations.Add(variableDeclaration);
            }
        }
        //Declare Cursor
        else if (GetLookAheadTokenKind() == TokenId.LocalVar ||
            GetLookAheadTokenKind() == TokenId.TempVar ||
            AheadIsIdentifier())
        {
            // Cursor form: the name, an optional AS, then the cursor definition from
            // ParseDeclareCursor. AS is skipped without being recorded, so both spellings give the
            // same node.
            if (!ParseVariableReference(out SimpleName variableReference))
                return false;
            result.Target = variableReference;
            result.SetDeclareType(DeclareType.Cursor);

            if (GetLookAheadTokenKind() == TokenId.As)
                Advance();

            if (!ParseDeclareCursor(out StatementBlock6 cursorDeclaration))
                return false;
            result.Value = cursorDeclaration;
        }
        else
        {
            // Any other token after DECLARE fails with only the keyword consumed.
            return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }


    // constant_expression [ WITH VALUES ]
    private bool ParseSetOptionStatement(out NotForReplicationClause result)
    {
        // Skips one leading token, then requires an arithmetic expression stored in Option. A WITH
        // must be followed by VALUES or the method fails; when both are present
        // SetIsNotForReplication(true) records it, and without WITH the flag is left unset.
        result = new NotForReplicationClause(LookAheadToken.TextRange);

        Advance();

        if (!ParseArithmeticExpression(out SqlExpression expression))
            return false;

        result.Option = expression;

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Values))
                return false;

            result.SetIsNotForReplication(true);
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }


    private bool ParseNullStatement(out SimpleNode result)
    {
        // Assigning null satisfies the out parameter before Advance runs; the node is then built
        // from the consumed token's range, so it starts and ends on that single token, and the
        // method always returns true.
        result = null;

        Advance();

        result = new SimpleNode(Token.TextRange);
        result.EndOffset = Token.EndOffset;
        return true;
    }


    // DELETE [ TOP ] [ FROM ] target [ WITH hints ] [ OUTPUT ] [ FROM ] [ WHERE ] [ FOR ] [ OPTION ]
    private bool ParseDeleteStatement(out DeleteStatement result)
    {
        // Clauses are tested in the fixed order TOP, FROM, target, WITH, OUTPUT, FROM, WHERE, FOR,
        // OPTION, each at most once; a clause written out of this order is not consumed here and
        // stays ahead for the caller. Only the target is mandatory.
        result = new DeleteStatement(LookAheadToken.TextRange);

        Advance();

        // TOP
        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            if (!ParseTopClause(out ToggleOptionNode topClause))
                return false;

            result.WithClause = topClause;
        }

        // FROM
        if (GetLookAheadTokenKind() == TokenId.From)
            Advance();

        // Target object or rowset function
        if (QualifiedNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            // Any first FROM was skipped without a trace, so DELETE FROM t and DELETE t give the
            // same node. The target is a multipart name when the token can start one, otherwise a
            // rowset function; anything else fails the statement.
            if (!ParseMultipartName(out FullyQualifiedNameNode targetName))
                return false;

            result.FromClause = targetName;
        }
        else if (RowsetFunctionStartTokens[(int)LookAheadToken.Id] != 0)
        {
            if (!ParseRowsetFunction(out RowsetFunctionNode rowsetFunction))
                return false;

            result.OutputClause = rowsetFunction;
        }
        else
        {
            return false;
        }

        // WITH table hints
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            // WITH is not consumed here, so ParseTableHintList receives it as its lookahead; the
            // OUTPUT, FROM, WHERE, FOR and OPTION clauses below are handed over the same way.
            if (!ParseTableHintList(out ElementListNode tableHints))
                return false;

            result.WhereClause = tableHints;
        }

        // OUTPUT
        if (GetLookAheadTokenKind() == TokenId.Output)
        {
            if (!ParseIntoTargetList(out MultiListNode outputList))
                return false;

            result.WhereCurrentOf = outputList;
        }

        // FROM
        if (GetLookAheadTokenKind() == TokenId.From)
        {
            // This second FROM supplies the joined sources. Example: DELETE FROM t FROM t JOIN u
            // ON ... skips the first FROM, parses t as the target, and hands the second FROM to
            // ParseReferenceList.
            if (!ParseReferenceList(out TableSourceList tableSources))
                return false;

            result.OutputIntoClause = tableSources;
        }

        // WHERE
        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            if (!ParseWhereClause(out WhereClause2 whereClause))
                return false;

            result.ReturningClause = whereClause;
        }

        // FOR
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            if (!ParseForClause(out ForClauseNode forClause))
                return false;

            result.TableHints = forClause;
        }

        // OPTION
        if (GetLookAheadTokenKind() == TokenId.Option)
        {
            if (!ParseOptionClause(out Parser.TSQL.Base.Ast.OptionClause optionClause))
                return false;

            result.QueryOptions = optionClause;
        }

        // The statement ends at the last clause that was parsed, or at the target when no clause
        // follows.
        result.EndOffset = Token.EndOffset;
        return true;
    }


    // ( subquery | VALUES | MERGE | UPDATE | INSERT | DELETE ) [ [ AS ] alias [ ( column [ ,...n ] ) ] ]
    private bool ParseDerivedTable(out DerivedTableNode result)
    {
        // The derived table's '(' is consumed here, so the node's range starts at it. The body's
        // result is stored in its own Part property with a matching DerivedTableType, and an
        // optional alias with column names may follow the closing ')'.
        result = new DerivedTableNode(LookAheadToken.TextRange);

        // Parse '('
        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        TokenId id = GetLookAheadTokenKind();
        // Checking '(' here routes nested parentheses such as ((SELECT 1)) to ParseQueryExpression
        // instead of the switch, whose default would reject them.
        if (id == TokenId.OpenParen || id == TokenId.Select)
        {
            if (!ParseQueryExpressionClauses(out QueryExpressionNode queryExpression))
                return false;

            result.Part1 = queryExpression;
            result.SetDerivedTableType(DerivedTableType.Subquery);
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
            case TokenId.Values:
                if (!ParseItemList(out EntryListNode3 valuesList))
                    return false;

                result.Part2 = valuesList;
                result.SetDerivedTableType(DerivedTableType.Values);
                break;
            case TokenId.Merge:
                if (!ParseMergeStatement(out MergeStatement8 mergeStatement))
                    return false;

                result.Part3 = mergeStatement;
                result.SetDerivedTableType(DerivedTableType.Merge);
                break;
            case TokenId.Update:
                if (!ParseUpdateStatement(out UpdateStatement2 updateStatement))
                    return false;

                result.Part4 = updateStatement;
                result.SetDerivedTableType(DerivedTableType.Update);
                break;
            case TokenId.Insert:
                if (!ParseInsertStatement(out InsertStatement insertStatement))
                    return false;

                result.Part5 = insertStatement;
                result.SetDerivedTableType(DerivedTableType.Insert);
                break;
            case TokenId.Delete:
                if (!ParseDeleteStatement(out DeleteStatement deleteStatement))
                    return false;

                result.Part6 = deleteStatement;
                result.SetDerivedTableType(DerivedTableType.Delete);
                break;
            default:
                return false;
            }
        }

        // Parse ')'
        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        // Alias
        if (AheadIsAliasName())
        {
            // This runs only when AheadIsAliasName holds. AS is optional, and then a name must
            // follow, either an identifier or a TempVar; otherwise the whole derived table fails
            // even though its body parsed.
            if (GetLookAheadTokenKind() == TokenId.As)
                Advance();

            if (AheadIsIdentifier())
            {
                if (!ParseIdentifier2(out SimpleName alias))
                    return false;

                result.Part7 = alias;
            }
            else if (GetLookAheadTokenKind() == TokenId.TempVar)
            {
                if (!ParseTempVariable(out SimpleName tempAlias))
                    return false;

                result.Part7 = tempAlias;
            }
            else
            {
                return false;
            }

            // Column aliases
            if (GetLookAheadTokenKind() == TokenId.OpenParen)
            {
                // The column alias list needs at least one identifier. Example: (VALUES (1, 2)) AS
                // v (a, b) sets Part2 to the values list, Part7 to v and Items to a and b.
                Advance();

                if (!ParseIdentifier2(out SimpleName column))
                    return false;

                result.Items.Add(column);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    if (!ParseIdentifier2(out SimpleName column2))
                        return false;

                    result.Items.Add(column2);
                }

                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }


    // { ENABLE | DISABLE } TRIGGER { ALL | name [ ,...n ] } ON { object | DATABASE | ALL SERVER }
    private bool ParseDdlTriggerStatement(out TriggerStatement result)
    {
        // The leading ENABLE or DISABLE token is skipped by Advance without being checked here, so
        // the caller must already have matched it; TRIGGER is then mandatory.
        result = new TriggerStatement(LookAheadToken.TextRange);

        Advance();

        // TRIGGER
        if (!TryConsumeToken(TokenId.Trigger))
            return false;

        // ALL is marked with SetEnabled(true) and leaves Statements empty; otherwise one or more
        // comma-separated multipart trigger names fill Statements. Example: DISABLE TRIGGER a,
        // dbo.b ON t adds two names.
        if (GetLookAheadTokenKind() == TokenId.All)
        {
            Advance();
            result.SetEnabled(true);
        }
        else if (QualifiedNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseMultipartName(out FullyQualifiedNameNode triggerName))
                return false;

            result.Statements.Add(triggerName);
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();
                if (!ParseMultipartName(out FullyQualifiedNameNode triggerName2))
                    return false;

                result.Statements.Add(triggerName2);
            }
        }
        else
        {
            return false;
        }

        // ON
        if (!TryConsumeToken(TokenId.On))
            return false;

        // A token that passes the name test yields an object, with Body set, before the switch is
        // reached; otherwise ALL SERVER or DATABASE set only the TriggerOnType and leave Body
        // null.
        if (QualifiedNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
        {
            if (!ParseMultipartName(out FullyQualifiedNameNode objectName))
                return false;

            result.Body = objectName;
            result.SetTriggerOnType(TriggerOnType.Object);
        }
        else
        {
            switch (GetLookAheadTokenKind())
            {
            case TokenId.All:
                Advance();

                // SERVER
                if (!TryConsumeToken(TokenId.Server))
                    return false;

                // ALL must be followed by SERVER; ALL alone fails after ALL has already been
                // consumed.
                result.SetTriggerOnType(TriggerOnType.AllServer);
                break;
            case TokenId.Database:
                Advance();
                result.SetTriggerOnType(TriggerOnType.Database);
                break;
            default:
                return false;
            }
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }


    // aggregate ( [ ALL | DISTINCT ] expression ) [ OVER ( ... ) ]
    private bool ParseAggregateFunctionCall(out ExtendedStatement result)
    {
        // Accepts only the eleven listed aggregate keywords and fails on any other without
        // consuming it; no case sets anything on the node.
        result = new ExtendedStatement(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
        case TokenId.Avg:
            Advance();
            break;
        case TokenId.Checksum_Agg:
            Advance();
            break;
        case TokenId.Count:
            Advance();
            break;
        case TokenId.Count_Big:
            Advance();
            break;
        case TokenId.Max:
            Advance();
            break;
        case TokenId.Min:
            Advance();
            break;
        case TokenId.Stdev:
            Advance();
            break;
        case TokenId.Stdevp:
            Advance();
            break;
        case TokenId.Sum:
            Advance();
            break;
        case TokenId.Var:
            Advance();
            break;
        case TokenId.Varp:
            Advance();
            break;
        default:
            return false;
        }

        // Left is built after the keyword has been consumed, through SimpleName.ReadIdentifier
        // with this parser.
        result.Left = SimpleName.ReadIdentifier(this);

        // '('
        if (!TryConsumeToken(TokenId.OpenParen))
            return false;

        // [ ALL | DISTINCT ]
        TokenId id = GetLookAheadTokenKind();
        // Of the two set quantifiers, only DISTINCT changes the node, through SetIsAll(true); ALL
        // is consumed and leaves the default. Example: COUNT(DISTINCT x) sets the flag, while
        // COUNT(ALL x) and COUNT(x) do not.
        if (id == TokenId.All || id == TokenId.Distinct)
        {
            switch (GetLookAheadTokenKind())
            {
            case TokenId.All:
                Advance();
                break;
            case TokenId.Distinct:
                Advance();
                result.SetIsAll(true);
                break;
            default:
                return false;
            }
        }

        // Exactly one argument expression is read, so a second comma-separated argument leaves a
        // comma ahead and the ')' check fails.
        if (!ParseBooleanExpression(out SqlExpression expression))
            return false;

        result.Right = expression;

        // ')'
        if (!TryConsumeToken(TokenId.CloseParen))
            return false;

        // OVER
        if (GetLookAheadTokenKind() == TokenId.Over)
        {
            // The OVER clause goes into Modifier, and the node then ends where the OVER clause
            // ends.
            if (!ParseOverClause(out FourPartNode overClause))
                return false;

            result.Modifier = overClause;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }


    /// <summary>
    /// Skips the option keyword, requires '=' as TokenId.Equality, then one of three distribution kinds.
    /// Only HASH takes an argument, a single parenthesized column: HASH (id) sets
    /// DistributionTarget to id, while ROUND_ROBIN and REPLICATE leave it null.
    /// </summary>
    private bool ParseDistributionOption(out DistributionNode2 result)
    {
        result = new DistributionNode2(LookAheadToken.TextRange);

        Advance();
        if (!TryConsumeToken(TokenId.Equality))
            return false;

        switch (GetLookAheadTokenKind())
        {
        case TokenId.Hash:
            Advance();
            // The type is set before the column is parsed, so a failure inside the parentheses
            // still leaves the node marked Hash.
            result.SetDistributionType(DistributionTableOptionType.Hash);

            // '('
            if (!TryConsumeToken(TokenId.OpenParen))
                return false;

            if (!ParseIdentifier2(out SimpleName columnName))
                return false;

            result.DistributionTarget = columnName;

            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
            break;
        case TokenId.Round_Robin:
            Advance();
            result.SetDistributionType(DistributionTableOptionType.RoundRobin);
            break;
        case TokenId.Replicate:
            Advance();
            result.SetDistributionType(DistributionTableOptionType.Replicate);
            break;
        default:
            return false;
        }

        // EndOffset falls after ')' for HASH and after the keyword for the other two kinds.
        result.EndOffset = Token.EndOffset;
        return true;
    }
}
