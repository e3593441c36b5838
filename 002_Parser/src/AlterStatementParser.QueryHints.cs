/*
 * Turns token sequences for pieces of T-SQL statements into syntax tree nodes by recursive descent
 * over the shared token cursor inherited from TSqlSemanticLookahead. Each method reads the
 * upcoming token through LookAheadToken or GetLookAheadTokenKind to pick a branch. It then
 * consumes tokens with Advance or TryConsumeToken and fills a node whose start is the first
 * lookahead token's range; EndOffset is taken from Token once the last token has been consumed.
 * Every method returns false on the first token that does not fit. Tokens already consumed are not
 * rewound here, and the partly filled node is still handed back through the out parameter.
 * QueryOption hands hint keywords to ParseQueryHint, ColumnDefinitionList and
 * ParseResultSetsDefinition both build columns through ColumnDefinition, and
 * RaiseErrorLegacyStatement collects its WITH options through ParseRaisErrorOption.
 */
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    // ===== Query Hints =====
    private bool ParseQueryHint(out QueryOptionsNode2 result)
    {
        // Builds a single query hint from the cursor's current position, so the caller must not
        // have consumed the hint's first word. The node starts at that word's range whether or not
        // parsing succeeds.
        result = new QueryOptionsNode2(LookAheadToken.TextRange);
        var clauseId = GetLookAheadTokenKind();

        // Each case consumes the leading word and then checks the words that must follow it. A
        // multi-word hint whose second word is missing or wrong returns false after its first word
        // has already been consumed.
        switch (clauseId)
        {
            case TokenId.Order:
                Advance();
                if (!TryConsumeToken(TokenId.Group))
                    return false;
                result.SetHintType(QueryHintType.OrderGroup);
                break;
            case TokenId.Concat:
                Advance();
                if (!TryConsumeToken(TokenId.Union))
                    return false;
                result.SetHintType(QueryHintType.ConcatUnion);
                break;
            // HASH, MERGE, FORCE, DISABLE, PARAMETERIZATION and USE each pick the hint type from
            // the second word. For example, HASH JOIN gives HashJoin and HASH UNION gives
            // HashUnion, while HASH followed by anything else fails with HASH already consumed.
            case TokenId.Hash:
                Advance();
                var hashToken = GetLookAheadTokenKind();
                switch (hashToken)
                {
                    case TokenId.Group:
                        Advance();
                        result.SetHintType(QueryHintType.HashGroup);
                        break;
                    case TokenId.Join:
                        Advance();
                        result.SetHintType(QueryHintType.HashJoin);
                        break;
                    case TokenId.Union:
                        Advance();
                        result.SetHintType(QueryHintType.HashUnion);
                        break;
                    default:
                        return false;
                }
                break;
            case TokenId.Merge:
                Advance();
                var mergeToken = GetLookAheadTokenKind();
                switch (mergeToken)
                {
                    case TokenId.Union:
                        Advance();
                        result.SetHintType(QueryHintType.MergeUnion);
                        break;
                    case TokenId.Join:
                        Advance();
                        result.SetHintType(QueryHintType.MergeJoin);
                        break;
                    default:
                        return false;
                }
                break;
            case TokenId.Loop:
                Advance();
                if (!TryConsumeToken(TokenId.Join))
                    return false;
                result.SetHintType(QueryHintType.LoopJoin);
                break;
            case TokenId.Disable_Optimized_Plan_Forcing:
                Advance();
                result.SetHintType(QueryHintType.DisableOptimizedPlanForcing);
                break;
            case TokenId.Expand:
                Advance();
                if (!TryConsumeToken(TokenId.Views))
                    return false;
                result.SetHintType(QueryHintType.ExpandViews);
                break;
            // The FAST row count comes straight after the keyword with no equals sign, and the
            // NumericLiteral from ParseKeyword is stored in Cost. The hint type is set before the
            // number is read, so a failed parse still leaves the type as Fast.
            case TokenId.Fast:
                Advance();
                result.SetHintType(QueryHintType.Fast);
                NumericLiteral fastRows;
                if (!ParseKeyword(out fastRows))
                    return false;
                result.Cost = fastRows;
                break;
            case TokenId.Force:
                Advance();
                var forceToken = GetLookAheadTokenKind();
                switch (forceToken)
                {
                    case TokenId.Order:
                        Advance();
                        result.SetHintType(QueryHintType.ForceOrder);
                        break;
                    case TokenId.Externalpushdown:
                        Advance();
                        result.SetHintType(QueryHintType.ForceExternalPushdown);
                        break;
                    case TokenId.Scaleoutexecution:
                        Advance();
                        result.SetHintType(QueryHintType.ForceScaleoutExecution);
                        break;
                    default:
                        return false;
                }
                break;
            case TokenId.Disable:
                Advance();
                var disableToken = GetLookAheadTokenKind();
                switch (disableToken)
                {
                    case TokenId.Externalpushdown:
                        Advance();
                        result.SetHintType(QueryHintType.DisableExternalPushdown);
                        break;
                    case TokenId.Scaleoutexecution:
                        Advance();
                        result.SetHintType(QueryHintType.DisableScaleoutExecution);
                        break;
                    default:
                        return false;
                }
                break;
            case TokenId.Ignore_Nonclustered_Columnstore_Index:
                Advance();
                result.SetHintType(QueryHintType.IgnoreNonclusteredColumnStoreIndex);
                break;
            case TokenId.Keep:
                Advance();
                if (!TryConsumeToken(TokenId.Plan))
                    return false;
                result.SetHintType(QueryHintType.KeepPlan);
                break;
            case TokenId.Keepfixed:
                Advance();
                if (!TryConsumeToken(TokenId.Plan))
                    return false;
                result.SetHintType(QueryHintType.KeepFixedPlan);
                break;
            // MAX_GRANT_PERCENT needs '=' followed by a full expression, and that expression is
            // stored in Offset. MIN_GRANT_PERCENT below has the same shape but stores its
            // expression in Limit, so readers must check the hint type to know which slot holds
            // the value.
            case TokenId.Max_Grant_Percent:
                Advance();
                result.SetHintType(QueryHintType.MaxGrantPercent);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                SqlExpression maxGrantPercent;
                if (!ParseOrExpression(out maxGrantPercent))
                    return false;
                result.Offset = maxGrantPercent;
                break;
            case TokenId.Min_Grant_Percent:
                Advance();
                result.SetHintType(QueryHintType.MinGrantPercent);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                SqlExpression minGrantPercent;
                if (!ParseOrExpression(out minGrantPercent))
                    return false;
                result.Limit = minGrantPercent;
                break;
            // MAXDOP takes a numeric literal with no '=' and stores it in Rows, while MAXRECURSION
            // below stores its literal in Budget. This differs from the resumable-index MAXDOP
            // option further down, which does require '='.
            case TokenId.Maxdop:
                Advance();
                result.SetHintType(QueryHintType.MaxDop);
                NumericLiteral maxDop;
                if (!ParseKeyword(out maxDop))
                    return false;
                result.Rows = maxDop;
                break;
            case TokenId.Maxrecursion:
                Advance();
                result.SetHintType(QueryHintType.MaxRecursion);
                NumericLiteral maxRecursion;
                if (!ParseKeyword(out maxRecursion))
                    return false;
                result.Budget = maxRecursion;
                break;
            case TokenId.No_Performance_Spool:
                Advance();
                result.SetHintType(QueryHintType.NoPerformanceSpool);
                break;
            // OPTIMIZE must be followed by FOR. The hint type is set to Optimize before FOR is
            // checked, and then either UNKNOWN or a parenthesised list decides the optimize type.
            case TokenId.Optimize:
                Advance();
                result.SetHintType(QueryHintType.Optimize);
                if (!TryConsumeToken(TokenId.For))
                    return false;
                var optimizeForToken = GetLookAheadTokenKind();
                switch (optimizeForToken)
                {
                    case TokenId.Unknown:
                        Advance();
                        result.SetOptimizeType(OptimizeForType.Unknown);
                        break;
                    // The list needs at least one assignment, and further ones are separated by
                    // commas. For example, (@a = 1, @b = 2) adds two AssignmentNode6 entries to
                    // Hints in source order, and a missing ')' fails after those entries have been
                    // added.
                    case TokenId.OpenParen:
                        Advance();
                        result.SetOptimizeType(OptimizeForType.Variables);
                        AssignmentNode6 firstVariable;
                        if (!ParseAssignment(out firstVariable))
                            return false;
                        result.Hints.Add(firstVariable);
                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();
                            AssignmentNode6 nextVariable;
                            if (!ParseAssignment(out nextVariable))
                                return false;
                            result.Hints.Add(nextVariable);
                        }
                        if (!TryConsumeToken(TokenId.CloseParen))
                            return false;
                        break;
                    default:
                        return false;
                }
                break;
            case TokenId.Parameterization:
                Advance();
                var parameterizationToken = GetLookAheadTokenKind();
                switch (parameterizationToken)
                {
                    case TokenId.Forced:
                        Advance();
                        result.SetHintType(QueryHintType.ParameterizationForced);
                        break;
                    case TokenId.Simple:
                        Advance();
                        result.SetHintType(QueryHintType.ParameterizationSimple);
                        break;
                    default:
                        return false;
                }
                break;
            // QUERYTRACEON reads a bare expression with no '=' and stores it in Fetch.
            case TokenId.Querytraceon:
                Advance();
                result.SetHintType(QueryHintType.QueryTraceOn);
                SqlExpression traceFlag;
                if (!ParseOrExpression(out traceFlag))
                    return false;
                result.Fetch = traceFlag;
                break;
            case TokenId.Recompile:
                Advance();
                result.SetHintType(QueryHintType.Recompile);
                break;
            case TokenId.Robust:
                Advance();
                if (!TryConsumeToken(TokenId.Plan))
                    return false;
                result.SetHintType(QueryHintType.RobustPlan);
                break;
            // USE HINT needs a parenthesised, comma-separated list of one or more string literals,
            // which are collected in SelectItems. USE PLAN takes a single string literal with no
            // parentheses and stores it in Target.
            case TokenId.Use:
                Advance();
                var useHintToken = GetLookAheadTokenKind();
                switch (useHintToken)
                {
                    case TokenId.Hint:
                        Advance();
                        result.SetHintType(QueryHintType.UseHint);
                        if (!TryConsumeToken(TokenId.OpenParen))
                            return false;
                        QuotedStringLiteral firstHintName;
                        if (!ParseStringLiteral(out firstHintName))
                            return false;
                        result.SelectItems.Add(firstHintName);
                        while (GetLookAheadTokenKind() == TokenId.Comma)
                        {
                            Advance();
                            QuotedStringLiteral nextHintName;
                            if (!ParseStringLiteral(out nextHintName))
                                return false;
                            result.SelectItems.Add(nextHintName);
                        }
                        if (!TryConsumeToken(TokenId.CloseParen))
                            return false;
                        break;
                    case TokenId.Plan:
                        Advance();
                        result.SetHintType(QueryHintType.UsePlan);
                        QuotedStringLiteral planText;
                        if (!ParseStringLiteral(out planText))
                            return false;
                        result.Target = planText;
                        break;
                    default:
                        return false;
                }
                break;
            // TABLE HINT needs the object name inside the parentheses, and that name is stored in
            // Qualifier. A table hint clause is only read after a comma, so TABLE HINT(t) succeeds
            // with an empty Arguments list.
            case TokenId.Table:
                Advance();
                if (!TryConsumeToken(TokenId.Hint))
                    return false;
                result.SetHintType(QueryHintType.TableHint);
                if (!TryConsumeToken(TokenId.OpenParen))
                    return false;
                FullyQualifiedNameNode tableName;
                if (!ParseMultiPartIdentifier(out tableName))
                    return false;
                result.Qualifier = tableName;
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    TableHintClause firstTableHint;
                    if (!ParseTableHint(out firstTableHint))
                        return false;
                    result.Arguments.Add(firstTableHint);
                    // Each further comma must be followed by another table or index hint clause. A
                    // trailing comma before ')' fails in TableHintWithOrIndexHint.
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        TableHintClause nextTableHint;
                        if (!ParseTableHint(out nextTableHint))
                            return false;
                        result.Arguments.Add(nextTableHint);
                    }
                }
                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;
                break;
            default:
                return false;
        }

        // Reached only after every branch has finished, so the end offset covers the last token
        // consumed, such as the closing parenthesis of a list.
        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool QueryOption(out QueryOptionNode result)
    {
        // Accepts either a LABEL = 'string' option or any query hint. The option type records
        // which of FirstChild or SecondChild holds the value.
        result = new QueryOptionNode(LookAheadToken.TextRange);
        if (GetLookAheadTokenKind() == TokenId.Label)
        {
            Advance();
            result.SetOptionType(QueryOptionType.Label);
            if (!TryConsumeToken(TokenId.Equality))
                return false;
            QuotedStringLiteral labelValue;
            if (!ParseStringLiteral(out labelValue))
                return false;
            result.FirstChild = labelValue;
        }
        else if (QueryHintBitmap[(int)LookAheadToken.Id] != 0)
        {
            QueryOptionsNode2 hint;
            if (!ParseQueryHint(out hint))
                return false;
            result.SecondChild = hint;
            result.SetOptionType(QueryOptionType.Hint);
        }
        else
        {
            return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    // ===== Remaining Clauses =====
    private bool RemoteDataArchiveOverrideClause(out ParenthesizedNode3 result)
    {
        // Consumes the leading keyword without checking what it is, then requires '=' and one
        // expression, which is stored in Inner.
        result = new ParenthesizedNode3(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Equality))
            return false;
        SqlExpression value;
        if (!ParseOrExpression(out value))
            return false;
        result.Inner = value;
        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool SelectSpecification(out QuerySpecification result)
    {
        NodeListNode selectList;
        var token = LookAheadToken;
        // Parses one SELECT specification with its optional clauses in a fixed order: quantifier,
        // TOP, select list, INTO, FROM, WHERE, GROUP, HAVING, WINDOW. Each optional clause is
        // tested once, in turn, so a clause written out of this order is not consumed and is left
        // for the caller.
        result = new QuerySpecification(token.TextRange);
        Advance(); // SELECT
        var distinctOrAll = GetLookAheadTokenKind();
        bool hasQuantifier;
        // The first check only decides whether a quantifier is present. The switch below then
        // consumes it.
        if (distinctOrAll == TokenId.All || distinctOrAll == TokenId.Distinct)
            hasQuantifier = true;
        else
            hasQuantifier = false;
        if (hasQuantifier)
        {
            distinctOrAll = GetLookAheadTokenKind();
            switch (distinctOrAll)
            {
                // ALL is consumed but changes nothing, so SELECT ALL and a plain SELECT produce
                // the same node. Only DISTINCT sets the distinct flag.
                case TokenId.All:
                    Advance();
                    break;
                case TokenId.Distinct:
                    Advance();
                    result.SetDistinct(true);
                    break;
                default:
                    return false;
            }
        }
        // The TOP token is not consumed here, since ParseTopClause reads it itself. The TOP clause
        // is stored in the FromClause slot.
        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            ToggleOptionNode topClause;
            if (!ParseTopClause(out topClause))
                return false;
            result.FromClause = topClause;
        }
        // The select list is required, and its node goes into SelectClause. Each optional clause
        // after it is stored in a slot with a different name, as the assignments below show, and
        // readers of QuerySpecification must use these slots.
        if (!ParseSelectList(out selectList))
            return false;
        result.SelectClause = selectList;
        // INTO is consumed here and only the target name is parsed. That name is stored in
        // WhereClause.
        if (GetLookAheadTokenKind() == TokenId.Into)
        {
            Advance();
            FullyQualifiedNameNode intoTable;
            if (!ParseMultiPartIdentifier(out intoTable))
                return false;
            result.WhereClause = intoTable;
        }
        // The FROM token is left for ParseSearchKeyList to read, and the table sources are stored
        // in GroupByClause. The WHERE and GROUP keywords below are likewise left for their
        // parsers, and their results go into HavingClause and OrderByClause.
        if (GetLookAheadTokenKind() == TokenId.From)
        {
            TableSourceList fromSources;
            if (!ParseSearchKeyList(out fromSources))
                return false;
            result.GroupByClause = fromSources;
        }
        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            WhereClause2 whereClause;
            if (!ParseWhereClause(out whereClause))
                return false;
            result.HavingClause = whereClause;
        }
        if (GetLookAheadTokenKind() == TokenId.Group)
        {
            GroupByClause2 groupByClause;
            if (!ParseGroupByClause(out groupByClause))
                return false;
            result.OrderByClause = groupByClause;
        }
        // HAVING is consumed here, unlike the clauses above, and its condition is parsed as a bare
        // expression stored in ComputeClause.
        if (GetLookAheadTokenKind() == TokenId.Having)
        {
            Advance();
            SqlExpression havingCondition;
            if (!ParseOrExpression(out havingCondition))
                return false;
            result.ComputeClause = havingCondition;
        }
        // The WINDOW token is left for ParseItemList, and its result is stored in ForClause.
        if (GetLookAheadTokenKind() == TokenId.Window)
        {
            EntryListNode2 windowClause;
            if (!ParseItemList(out windowClause))
                return false;
            result.ForClause = windowClause;
        }
        var specification = result;
        token = Token;
        specification.EndOffset = token.EndOffset;
        return true;
    }

    // ===== Service Broker =====
    private bool ActivationSetting(out QueueSettingActivationNode result)
    {
        // Parses one activation setting for a queue. The activation item type is set as soon as
        // the keyword is recognised, so it can be set even when the value after it fails to parse.
        result = new QueueSettingActivationNode(LookAheadToken.TextRange);
        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
            case TokenId.Drop:
                Advance();
                result.SetActivationItemType(QueueSettingActivationItemType.Drop);
                break;
            // EXECUTE must be followed by AS and then SELF, OWNER or a string literal. Only the
            // string form stores a value, in FourthOperand, while the other two forms record just
            // the execute-as type.
            case TokenId.Execute:
                Advance();
                if (!TryConsumeToken(TokenId.As))
                    return false;
                result.SetActivationItemType(QueueSettingActivationItemType.ExecuteAs);
                var execAsType = GetLookAheadTokenKind();
                switch (execAsType)
                {
                    case TokenId.Self:
                        Advance();
                        result.SetExecuteAsType(QueueSettingActivationItemExecuteAsType.Self);
                        break;
                    // The string literal is not advanced past here, because ParseStringLiteral
                    // reads it itself.
                    case TokenId.StringLiteral:
                        QuotedStringLiteral executeAs;
                        if (!ParseStringLiteral(out executeAs))
                            return false;
                        result.FourthOperand = executeAs;
                        result.SetExecuteAsType(QueueSettingActivationItemExecuteAsType.Value);
                        break;
                    case TokenId.Owner:
                        Advance();
                        result.SetExecuteAsType(QueueSettingActivationItemExecuteAsType.Owner);
                        break;
                    default:
                        return false;
                }
                break;
            // MAX_QUEUE_READERS, PROCEDURE_NAME and STATUS each require '='. Their values go into
            // FirstOperand, ThirdOperand and SecondOperand respectively.
            case TokenId.Max_Queue_Readers:
                Advance();
                result.SetActivationItemType(QueueSettingActivationItemType.MaxQueueReaders);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                SqlExpression maxQueueReaders;
                if (!ParseOrExpression(out maxQueueReaders))
                    return false;
                result.FirstOperand = maxQueueReaders;
                break;
            case TokenId.Procedure_Name:
                Advance();
                result.SetActivationItemType(QueueSettingActivationItemType.ProcedureName);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                FullyQualifiedNameNode procedureName;
                if (!ParseMultiPartIdentifier(out procedureName))
                    return false;
                result.ThirdOperand = procedureName;
                break;
            case TokenId.Status:
                Advance();
                result.SetActivationItemType(QueueSettingActivationItemType.Status);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                OnOffOptionNode statusOption;
                if (!ParseOnOffOption(out statusOption))
                    return false;
                result.SecondOperand = statusOption;
                break;
            default:
                return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool RaiseErrorLegacyStatement(out RaiseErrorStatement result)
    {
        // Handles two layouts: a parenthesised argument list with optional WITH options, and a
        // form that starts with an integer literal with no parentheses. Anything else after the
        // first keyword fails.
        result = new RaiseErrorStatement(LookAheadToken.TextRange);
        Advance(); // raiserror
        switch (GetLookAheadTokenKind())
        {
            // In the parenthesised form, a first comma after the message commits to two positional
            // values separated by a second comma. For example, ('x', 16, 1, @p) puts 'x' in
            // Message, 16 in State, 1 in Argument and @p in Arguments.
            case TokenId.OpenParen:
                Advance();
                SqlExpression message;
                if (!ParseOrExpression(out message))
                    return false;
                result.Message = message;
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    // SignedValueBitmap is checked before the local-variable test, so any token it
                    // marks is parsed as a signed expression. For the first value, a local
                    // variable goes into Code instead of State.
                    if (SignedValueBitmap[(int)LookAheadToken.Id] != 0)
                    {
                        SqlExpression stateValue;
                        if (!ParseSignedExpression(out stateValue))
                            return false;
                        result.State = stateValue;
                    }
                    else if (GetLookAheadTokenKind() == TokenId.LocalVar)
                    {
                        SimpleName codeVariable;
                        if (!ParseTextKeyword(out codeVariable))
                            return false;
                        result.Code = codeVariable;
                    }
                    else
                    {
                        return false;
                    }
                    // Once the first value is read, the comma and second value are required. The
                    // second value goes into Argument, or into Detail when it is a local variable.
                    if (!TryConsumeToken(TokenId.Comma))
                        return false;
                    if (SignedValueBitmap[(int)LookAheadToken.Id] != 0)
                    {
                        SqlExpression argumentValue;
                        if (!ParseSignedExpression(out argumentValue))
                            return false;
                        result.Argument = argumentValue;
                    }
                    else if (GetLookAheadTokenKind() == TokenId.LocalVar)
                    {
                        SimpleName detailVariable;
                        if (!ParseTextKeyword(out detailVariable))
                            return false;
                        result.Detail = detailVariable;
                    }
                    else
                    {
                        return false;
                    }
                }
                // Any further comma-separated expressions are collected in Arguments. This step is
                // also reached when no positional values were given, so ('x') alone is accepted.
                if (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    SqlExpression firstArgument;
                    if (!ParseOrExpression(out firstArgument))
                        return false;
                    result.Arguments.Add(firstArgument);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        SqlExpression nextArgument;
                        if (!ParseOrExpression(out nextArgument))
                            return false;
                        result.Arguments.Add(nextArgument);
                    }
                }
                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;
                // WITH must be followed by one or more options separated by commas. A word that is
                // not a recognised option fails the whole statement.
                if (GetLookAheadTokenKind() == TokenId.With)
                {
                    Advance();
                    RaisErrorOption firstOption;
                    if (!ParseRaisErrorOption(out firstOption))
                        return false;
                    result.RaiseOptions.Add(firstOption);
                    while (GetLookAheadTokenKind() == TokenId.Comma)
                    {
                        Advance();
                        RaisErrorOption nextOption;
                        if (!ParseRaisErrorOption(out nextOption))
                            return false;
                        result.RaiseOptions.Add(nextOption);
                    }
                }
                break;
            // In the literal form, the integer literal goes into Severity and the flag is set to
            // true. The message is then parsed with no comma between the two values.
            case TokenId.IntegerLiteral:
                NumericLiteral errorNumber;
                if (!ParseKeyword(out errorNumber))
                    return false;
                result.Severity = errorNumber;
                result.SetFlag(true);
                SqlExpression legacyMessage;
                if (!ParseOrExpression(out legacyMessage))
                    return false;
                result.Message = legacyMessage;
                break;
            default:
                return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseRaisErrorOption(out RaisErrorOption result)
    {
        // Starts as Invalid so that callers get a defined value on failure. The option word is
        // consumed only when it is recognised.
        result = RaisErrorOption.Invalid;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Log:
                Advance();
                result = RaisErrorOption.Log;
                break;
            case TokenId.Nowait:
                Advance();
                result = RaisErrorOption.NoWait;
                break;
            case TokenId.Seterror:
                Advance();
                result = RaisErrorOption.SetError;
                break;
            default:
                return false;
        }

        return true;
    }

    private bool RequestMaxQueueMemory(out PairNode11 result)
    {
        // Reads one expression, or two separated by TO. Second stays unset when TO is absent, so a
        // single value gives a node with only First filled.
        result = new PairNode11(LookAheadToken.TextRange);
        SqlExpression fromValue;
        if (!ParseOrExpression(out fromValue))
            return false;
        result.First = fromValue;
        if (GetLookAheadTokenKind() == TokenId.To)
        {
            Advance();
            SqlExpression toValue;
            if (!ParseOrExpression(out toValue))
                return false;
            result.Second = toValue;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ResultOffsetClause(out SingleChildNode5 result)
    {
        // Consumes the leading keyword without checking it, then requires '=' and a variable,
        // which is stored in Operand.
        result = new SingleChildNode5(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.Equality))
            return false;
        SimpleName variable;
        if (!ParseVariable(out variable))
            return false;
        result.Operand = variable;
        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseTextToken(out RealLiteral2 result)
    {
        // Consumes whichever token is next, with no kind check, and wraps its text and range in a
        // RealLiteral2. For that reason this method always returns true.
        Advance();
        result = new RealLiteral2(TokenText, Token.TextRange);
        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseReceiveStatement(out ForStatement result)
    {
        // Parses the message-receiving shape: an unchecked leading keyword, an optional TOP
        // (expr), one or more select elements, FROM and a queue name, then an optional INTO
        // variable and an optional WHERE clause.
        result = new ForStatement(LookAheadToken.TextRange);
        Advance();
        // The TOP count must be enclosed in parentheses, and the expression is stored in Source. A
        // bare TOP 5 fails at the missing '('.
        if (GetLookAheadTokenKind() == TokenId.Top)
        {
            Advance();
            if (!TryConsumeToken(TokenId.OpenParen))
                return false;
            SqlExpression topCount;
            if (!ParseOrExpression(out topCount))
                return false;
            result.Source = topCount;
            if (!TryConsumeToken(TokenId.CloseParen))
                return false;
        }
        AssignmentNode2 firstItem;
        if (!ParseSelectElement(out firstItem))
            return false;
        result.Items.Add(firstItem);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            AssignmentNode2 nextItem;
            if (!ParseSelectElement(out nextItem))
                return false;
            result.Items.Add(nextItem);
        }
        // FROM and the queue name are required, and the name is stored in Target. The INTO
        // variable then goes into Filter and the WHERE clause into Alias.
        if (!TryConsumeToken(TokenId.From))
            return false;
        FullyQualifiedNameNode queueName;
        if (!ParseMultiPartIdentifier(out queueName))
            return false;
        result.Target = queueName;
        if (GetLookAheadTokenKind() == TokenId.Into)
        {
            Advance();
            SimpleName intoVariable;
            if (!ParseTextKeyword(out intoVariable))
                return false;
            result.Filter = intoVariable;
        }
        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            WhereClause2 whereClause;
            if (!ParseWhereClause(out whereClause))
                return false;
            result.Alias = whereClause;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ShutdownStatement(out FlaggedStatement4 result)
    {
        // Consumes the leading keyword, and the flag records whether WITH NOWAIT follows. WITH
        // followed by any other word fails.
        result = new FlaggedStatement4(LookAheadToken.TextRange);
        Advance();
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();
            if (!TryConsumeToken(TokenId.Nowait))
                return false;
            result.SetEnabled(true);
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ReorganizeIndexOption(out ReorganizeIndexOptionNode result)
    {
        var token = LookAheadToken;
        // Only the two option names below are accepted, each followed by '=' and an ON or OFF
        // value. The type is set before '=' is checked.
        result = new ReorganizeIndexOptionNode(token.TextRange);
        var optionName = GetLookAheadTokenKind();
        switch (optionName)
        {
            case TokenId.Compress_All_Row_Groups:
                Advance();
                result.SetOptionType(ReorganizeIndexOptionType.CompressAllRowGroups);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                OnOffOptionNode compressAllRowGroups;
                if (!ParseOnOffOption(out compressAllRowGroups))
                    return false;
                result.PrimaryValue = compressAllRowGroups;
                break;
            // LOB_COMPACTION stores its value in SecondaryValue, while COMPRESS_ALL_ROW_GROUPS
            // uses PrimaryValue, so only one of the two slots is filled per node.
            case TokenId.Lob_Compaction:
                Advance();
                result.SetOptionType(ReorganizeIndexOptionType.LobCompaction);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                OnOffOptionNode lobCompaction;
                if (!ParseOnOffOption(out lobCompaction))
                    return false;
                result.SecondaryValue = lobCompaction;
                break;
            default:
                return false;
        }

        var option = result;
        token = Token;
        option.EndOffset = token.EndOffset;
        return true;
    }

    private bool ColumnDefinitionList(out ColumnListNode2 result)
    {
        // Reads one or more column definitions separated by commas, without surrounding
        // parentheses, and keeps them in source order in Columns.
        result = new ColumnListNode2(LookAheadToken.TextRange);
        JoinNode firstColumn;
        if (!ColumnDefinition(out firstColumn))
            return false;
        result.Columns.Add(firstColumn);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            JoinNode nextColumn;
            if (!ColumnDefinition(out nextColumn))
                return false;
            result.Columns.Add(nextColumn);
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ColumnDefinition(out JoinNode result)
    {
        var token = LookAheadToken;
        // Builds a column from a name and a data type, followed by an optional COLLATE name and
        // optional nullability. The name goes into Left, the type into Alias and the collation
        // into Right.
        result = new JoinNode(token.TextRange);
        SimpleName columnName;
        if (!ParseIdentifier2(out columnName))
            return false;
        result.Left = columnName;
        DataTypeSpecifier dataType;
        if (!ParseDataType(out dataType))
            return false;
        result.Alias = dataType;
        if (GetLookAheadTokenKind() == TokenId.Collate)
        {
            Advance();
            SimpleName collation;
            if (!ParseIdentifier2(out collation))
                return false;
            result.Right = collation;
        }
        var nullOrNot = GetLookAheadTokenKind();
        bool hasNullability;
        // NULL calls SetSnapshot(false) and NOT NULL calls SetSnapshot(true). When neither word is
        // present, SetSnapshot is never called. NOT without a following NULL fails after NOT has
        // been consumed.
        if (nullOrNot == TokenId.Not || nullOrNot == TokenId.Null)
            hasNullability = true;
        else
            hasNullability = false;
        if (hasNullability)
        {
            nullOrNot = GetLookAheadTokenKind();
            switch (nullOrNot)
            {
                case TokenId.Null:
                    Advance();
                    result.SetSnapshot(false);
                    break;
                case TokenId.Not:
                    Advance();
                    if (!TryConsumeToken(TokenId.Null))
                        return false;
                    result.SetSnapshot(true);
                    break;
                default:
                    return false;
            }
        }
        var column = result;
        token = Token;
        column.EndOffset = token.EndOffset;
        return true;
    }

    private bool ParseResultSetsDefinition(out ResultSetsDefinition result)
    {
        // Accepts either a parenthesised list of one or more column definitions or one of three AS
        // forms. The definition type is set to Columns only after the first column parses.
        result = new ResultSetsDefinition(LookAheadToken.TextRange);
        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
            case TokenId.OpenParen:
                Advance();
                JoinNode firstColumn;
                if (!ColumnDefinition(out firstColumn))
                    return false;
                result.Columns.Add(firstColumn);
                result.SetResultSetsDefinitionType(ResultSetsDefinitionType.Columns);
                while (GetLookAheadTokenKind() == TokenId.Comma)
                {
                    Advance();
                    JoinNode nextColumn;
                    if (!ColumnDefinition(out nextColumn))
                        return false;
                    result.Columns.Add(nextColumn);
                }
                if (!TryConsumeToken(TokenId.CloseParen))
                    return false;
                break;
            // AS TYPE stores its name in SecondBody and AS OBJECT stores its name in FirstBody. AS
            // FOR needs the XML identifier and stores nothing beyond the definition type.
            case TokenId.As:
                Advance();
                var kind2 = GetLookAheadTokenKind();
                switch (kind2)
                {
                    case TokenId.Type:
                        Advance();
                        result.SetResultSetsDefinitionType(ResultSetsDefinitionType.AsType);
                        FullyQualifiedNameNode typeName;
                        if (!ParseMultiPartIdentifier(out typeName))
                            return false;
                        result.SecondBody = typeName;
                        break;
                    case TokenId.For:
                        Advance();
                        if (!TryConsumeToken(TokenId.Xml))
                            return false;
                        result.SetResultSetsDefinitionType(ResultSetsDefinitionType.AsForXml);
                        break;
                    case TokenId.Object:
                        Advance();
                        result.SetResultSetsDefinitionType(ResultSetsDefinitionType.AsObject);
                        FullyQualifiedNameNode objectName;
                        if (!ParseMultiPartIdentifier(out objectName))
                            return false;
                        result.FirstBody = objectName;
                        break;
                    default:
                        return false;
                }
                break;
            default:
                return false;
        }

        var definition = result;
        var token = Token;
        definition.EndOffset = token.EndOffset;
        return true;
    }

    private bool ResumableIndexOption(out ResumableIndexOptionNode result)
    {
        // Parses one resumable index option. MAX_DURATION and MAXDOP require '=', and their values
        // go into Body and Options respectively.
        result = new ResumableIndexOptionNode(LookAheadToken.TextRange);
        var optionName = GetLookAheadTokenKind();
        switch (optionName)
        {
            case TokenId.Max_Duration:
                Advance();
                result.SetResumableOption(ResumableIndexOptionType.MaxDuration);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                SqlExpression maxDuration;
                if (!ParseOrExpression(out maxDuration))
                    return false;
                result.Body = maxDuration;
                // A MINUTES word after the duration is consumed when present but not recorded, so
                // 60 and 60 MINUTES give the same node.
                if (GetLookAheadTokenKind() == TokenId.Minutes)
                    Advance();
                break;
            case TokenId.Maxdop:
                Advance();
                result.SetResumableOption(ResumableIndexOptionType.MaxDop);
                if (!TryConsumeToken(TokenId.Equality))
                    return false;
                NumericLiteral maxDop;
                if (!ParseKeyword(out maxDop))
                    return false;
                result.Options = maxDop;
                break;
            // This case does not advance, so the option word is left for WaitAtLowPriority to
            // read. Its result is stored in Name.
            case TokenId.Wait_At_Low_Priority:
                AbortAfterWaitStatement waitOption;
                if (!ParseWaitAtLowPriority(out waitOption))
                    return false;
                result.Name = waitOption;
                result.SetResumableOption(ResumableIndexOptionType.Wait);
                break;
            default:
                return false;
        }

        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool RecompileOption(out SingleExpressionStatement result)
    {
        var token = LookAheadToken;
        // Consumes the leading keyword and then attaches at most one optional expression. The node
        // is returned successfully whether or not an expression follows.
        result = new SingleExpressionStatement(token.TextRange);
        Advance();
        // An expression is attempted only when input remains, the next token is not reserved, and
        // it is not ';' or END. For example, a keyword followed by ';' gives a node with no
        // Expression.
        var hasExpression = !IsAtEnd && !IsReservedTokenAhead();
        if (hasExpression)
        {
            var tokenType = GetLookAheadTokenKind();
            bool isTerminator;
            if (tokenType == TokenId.Semicolon || tokenType == TokenId.End)
                isTerminator = true;
            else
                isTerminator = false;
            hasExpression = !isTerminator;
        }
        // A name followed by a colon is also left alone, so that pair stays for the caller instead
        // of being read as this statement's expression.
        if (hasExpression && !AheadIsNameAndColon())
        {
            SqlExpression expression;
            if (!ParseOrExpression(out expression))
                return false;
            result.Expression = expression;
        }
        var statement = result;
        token = Token;
        statement.EndOffset = token.EndOffset;
        return true;
    }

    private bool ParseRevertStatement(out EmptyStatementNode result)
    {
        // Consumes exactly one token and returns a node with no children, so its range covers only
        // that token.
        result = new EmptyStatementNode(LookAheadToken.TextRange);
        Advance();
        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseRightFunction(out BinaryOperatorNode result)
    {
        // Consumes the leading keyword without checking it, then requires '(' expr ',' expr ')'.
        // The two expressions are stored in LeftOperand and RightOperand in order.
        result = new BinaryOperatorNode(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen))
            return false;
        SqlExpression leftOperand;
        if (!ParseOrExpression(out leftOperand))
            return false;
        result.LeftOperand = leftOperand;
        if (!TryConsumeToken(TokenId.Comma))
            return false;
        SqlExpression rightOperand;
        if (!ParseOrExpression(out rightOperand))
            return false;
        result.RightOperand = rightOperand;
        if (!TryConsumeToken(TokenId.CloseParen))
            return false;
        result.EndOffset = Token.EndOffset;
        return true;
    }

    private bool TransactionStatement(out PrintStatement result)
    {
        var token = LookAheadToken;
        // Consumes the leading keyword and then an optional TRAN or TRANSACTION. A name is looked
        // for only after one of those two words, so a name directly after the first keyword is not
        // consumed here.
        result = new PrintStatement(token.TextRange);
        Advance();
        var transactionKeyword = GetLookAheadTokenKind();
        bool hasTransactionKeyword;
        if (transactionKeyword == TokenId.Tran || transactionKeyword == TokenId.Transaction)
            hasTransactionKeyword = true;
        else
            hasTransactionKeyword = false;
        if (hasTransactionKeyword)
        {
            token = LookAheadToken;
            // TransactionKeywordBitmap is indexed by the token id, and the word is consumed only
            // when its entry is nonzero. Otherwise the method fails without consuming the word.
            if (TransactionKeywordBitmap[(int)token.Id] != 0)
                Advance();
            else
                return false;
            token = LookAheadToken;
            // A name is taken only when NameStartBitmap marks the token and the tokens ahead are
            // not a name followed by a colon. For a leading keyword followed by TRAN t1, t1 is
            // stored in Expression.
            if (NameStartBitmap[(int)token.Id] != 0 && !AheadIsNameAndColon())
            {
                SimpleName transactionName;
                if (!ParseVariable(out transactionName))
                    return false;
                result.Expression = transactionName;
            }
        }
        var statement = result;
        token = Token;
        statement.EndOffset = token.EndOffset;
        return true;
    }
}
