/*
 * Parses the option clauses and bodies that follow the opening keywords of several ALTER
 * statements. Each method handles one clause or statement, builds its node before reading and
 * returns false at the first token that does not fit. Every method starts its node at the current
 * lookahead token's range and consumes tokens through Advance and TryConsumeToken. On success it
 * sets EndOffset from Token, so a node spans from its first token to the last one read. Several
 * methods call Advance first without checking the token, so the caller must already have matched
 * that keyword. Set membership is tested through tables indexed by token id, where a nonzero entry
 * means the token is in the set.
 */
using System;

using Parser.TSQL.Base;

using Token = Parser.Base.Token;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    /// <summary>
    /// Reads one file-spec item, either KEYWORD = value or OFFLINE alone, records the item kind
    /// through SetItemType and puts the value in the property each branch chooses. It returns true
    /// only when both the keyword and its value parsed. A comma or parenthesis after the item is
    /// not consumed and is left for the caller.
    /// </summary>
    private bool ParseDatabaseFileSpec(out DatabaseFileSpecNode? alterDatabaseFileSpec)
    {
        // The node is created before any check, so the out value is non-null even when the method
        // returns false; callers must test the return value, not null, to detect failure.
        alterDatabaseFileSpec = new(LookAheadToken.TextRange);

        // Used only by the MAXSIZE branch, which must peek again after the equals sign to choose
        // between a number and UNLIMITED.
        TokenId lookAhead;

        // In every valued branch the keyword is consumed and the item type is set before the
        // equals sign is checked. A failure after the keyword therefore still leaves the type
        // recorded on the partial node.
        switch (GetLookAheadTokenKind())
        {
            // NEWNAME = 'text': the string literal is stored in Owner.
            case TokenId.Newname:
                Advance(); // Newname

                alterDatabaseFileSpec.SetItemType(AlterDatabaseFileSpecItemType.NewName);

                // The equals sign is required for every valued item; for example NEWNAME 'x'
                // without it fails here after NEWNAME has been consumed.
                if (!TryConsumeToken(TokenId.Equality)) { return false; }

                if (!ParseStringLiteralOperand(out var newName)) { return false; }

                alterDatabaseFileSpec.Owner = newName;

                break;
            // FILENAME = 'path': the path literal is stored in Filegroup.
            case TokenId.Filename:
                Advance(); // Filename

                alterDatabaseFileSpec.SetItemType(AlterDatabaseFileSpecItemType.Filename);

                if (!TryConsumeToken(TokenId.Equality)) { return false; }

                if (!ParseStringLiteralOperand(out var filepath)) { return false; }

                alterDatabaseFileSpec.Filegroup = filepath;

                break;
            // SIZE = n [unit]: the amount is read with ParseNameLiteral and stored in
            // PhysicalName.
            case TokenId.Size:
                Advance(); // Size

                alterDatabaseFileSpec.SetItemType(AlterDatabaseFileSpecItemType.Size);

                if (!TryConsumeToken(TokenId.Equality)) { return false; }

                if (!ParseNameLiteral(out var size)) { return false; }

                alterDatabaseFileSpec.PhysicalName = size;
                // MB is recorded first as the default so that a bare number still has a unit. SIZE
                // = 10 with no unit token after it keeps SizeUnit.MB, while a following unit token
                // replaces it in the block below.
                alterDatabaseFileSpec.SetSize(SizeUnit.MB);

                // A table lookup by token id decides whether a unit follows. When the entry is
                // zero nothing more is consumed and the item ends after the number.
                if (SizeUnitTokens[(int)LookAheadToken.Id] != 0)
                {
                    if (!TryParseSizeUnit(out var unit)) { return false; }

                    alterDatabaseFileSpec.SetSize(unit);
                }

                break;
            // MAXSIZE accepts either an integer with an optional unit or UNLIMITED; any other
            // token after the equals sign makes the item fail.
            case TokenId.Maxsize:
                Advance(); // Maxsize

                alterDatabaseFileSpec.SetItemType(AlterDatabaseFileSpecItemType.MaxSize);

                if (!TryConsumeToken(TokenId.Equality)) { return false; }

                lookAhead = GetLookAheadTokenKind();

                switch (lookAhead)
                {
                    // Only an integer literal token enters this branch, though the value itself is
                    // read with ParseNameLiteral and kept in LogicalName.
                    case TokenId.IntegerLiteral:
                        if (!ParseNameLiteral(out var maxSize)) { return false; }

                        alterDatabaseFileSpec.LogicalName = maxSize;
                        // This follows the same default-then-override rule as SIZE: MB unless a
                        // unit token follows.
                        alterDatabaseFileSpec.SetMaxSize(SizeUnit.MB);

                        if (SizeUnitTokens[(int)LookAheadToken.Id] != 0)
                        {
                            if (!TryParseSizeUnit(out var maxSizeUnit)) { return false; }

                            alterDatabaseFileSpec.SetMaxSize(maxSizeUnit);
                        }

                        break;
                    // UNLIMITED carries no value. It is recorded only through SetOnline(true), and
                    // LogicalName stays unset.
                    case TokenId.Unlimited:
                        Advance(); // Unlimited
                        alterDatabaseFileSpec.SetOnline(true);
                        break;
                    default:
                        return false;
                }

                break;
            // FILEGROWTH = n may be followed by nothing, by a size unit, or by a percent sign.
            case TokenId.Filegrowth:
                Advance(); // Filegrowth

                alterDatabaseFileSpec.SetItemType(AlterDatabaseFileSpecItemType.FileGrowth);

                if (!TryConsumeToken(TokenId.Equality)) { return false; }

                if (!ParseNameLiteral(out var fileGrowth)) { return false; }

                // The growth amount is stored in NewName, and MB is assumed until a suffix
                // replaces it.
                alterDatabaseFileSpec.NewName = fileGrowth;
                alterDatabaseFileSpec.SetFileGrowth(SizeUnit.MB);

                // The outer table decides whether any suffix is present. Inside it, a token the
                // suffix table accepts that is neither a size unit nor a percent sign makes the
                // item fail instead of ending it. For example, FILEGROWTH = 10 % takes the percent
                // branch, and FILEGROWTH = 10 with no suffix keeps MB.
                if (FileGrowthUnitTokens[(int)LookAheadToken.Id] != 0)
                {
                    if (SizeUnitTokens[(int)LookAheadToken.Id] != 0)
                    {
                        if (!TryParseSizeUnit(out var unit)) { return false; }

                        alterDatabaseFileSpec.SetFileGrowth(unit);
                    }
                    else if (GetLookAheadTokenKind() == TokenId.PercentageSign)
                    {
                        // The percent form is recorded as SetOffline(true), and the growth unit
                        // stays at the MB default set above.
                        if (!TryConsumeToken(TokenId.PercentageSign)) { return false; }

                        alterDatabaseFileSpec.SetOffline(true);
                    }
                    else
                    {
                        return false;
                    }
                }

                break;
            // OFFLINE takes no equals sign or value and is recorded with SetDefault(true). This is
            // the only branch that never calls SetItemType.
            case TokenId.Offline:
                Advance();

                alterDatabaseFileSpec.SetDefault(true);

                break;
            default:
                return false;
        }

        // This line is reached only by breaking out of the switch, so EndOffset is the end of the
        // last token of the value or suffix.
        alterDatabaseFileSpec.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads the body of a database-scoped configuration change in one of two forms. The first is
    /// an optional FOR SECONDARY, then SET option = value; the second is CLEAR PROCEDURE_CACHE with
    /// an optional plan handle. Each SET option records its kind through SetOptionType and its
    /// value in its own numbered part, so at most one part is filled per statement.
    /// ParseOnOffOption reads ON/OFF values and ParseOrExpression reads expression values.
    /// </summary>
    private bool ParseScopedConfiguration(
        out AlterScopedConfigurationStatement? sqlStmt)
    {
        // The node's range is taken before Advance, so the node starts at the skipped leading
        // keyword.
        sqlStmt = new(LookAheadToken.TextRange);

        // Skips the leading keyword without checking it; the caller must already have matched it.
        Advance();

        TokenId lookAhead = GetLookAheadTokenKind();

        // FOR or SET opens the SET form and CLEAR opens the other; any other token fails at the
        // final else.
        if (lookAhead == TokenId.For || lookAhead == TokenId.Set)
        {
            // FOR must be followed by SECONDARY, so the accepted openings are FOR SECONDARY SET
            // and plain SET.
            if (GetLookAheadTokenKind() == TokenId.For)
            {
                Advance(); // For

                if (!TryConsumeToken(TokenId.Secondary)) { return false; }
            }

            // SET is required in both openings, so FOR SECONDARY without SET fails here.
            if (!TryConsumeToken(TokenId.Set)) { return false; }

            lookAhead = GetLookAheadTokenKind();

            switch (lookAhead)
            {
                // MAXDOP = value accepts either a general expression or PRIMARY.
                case TokenId.Maxdop:
                    Advance(); // Maxdop

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.MaxDop);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    // A value that any of these tests accepts goes to ParseOrExpression. PRIMARY
                    // is checked only after them, so it is taken as the keyword only when none of
                    // these tests accepts it.
                    if (ScalarStartTokens[(int)LookAheadToken.Id] != 0
                        || AheadIsIdentifier()
                        || AheadIsTableFunctionCall()
                        || AheadIsExpressionStart()
                        || AheadIsStatementKeyword()
                        || AheadIsRankingFunctionCall())
                    {
                        if (!ParseOrExpression(out var maxDop)) { return false; }

                        sqlStmt.FirstPart = maxDop;
                    }
                    else if (GetLookAheadTokenKind() == TokenId.Primary)
                    {
                        if (!TryConsumeToken(TokenId.Primary)) { return false; }

                        // SimpleName.ReadIdentifier is given the parser itself after PRIMARY is
                        // consumed, and its result becomes FirstPart, so this call must stay after
                        // the consume.
                        sqlStmt.FirstPart = SimpleName.ReadIdentifier(this);
                    }
                    else
                    {
                        return false;
                    }

                    break;
                // This option and the next two accept ON, OFF or PRIMARY. ON/OFF goes to a
                // numbered part, while PRIMARY is consumed and leaves that part unset.
                case TokenId.Legacy_Cardinality_Estimation:
                    Advance(); // Legacy_Cardinality_Estimation

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.LegacyCardinalityEstimation);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    lookAhead = GetLookAheadTokenKind();

                    if (lookAhead == TokenId.Off || lookAhead == TokenId.On)
                    {
                        if (!ParseOnOffOption(out var legacyCardinalityEstimation))
                        {
                            return false;
                        }

                        sqlStmt.SixteenthPart = legacyCardinalityEstimation;
                    }
                    else if (GetLookAheadTokenKind() == TokenId.Primary)
                    {
                        // Nothing is stored for PRIMARY, so a consumer sees the option type with
                        // an empty part.
                        if (!TryConsumeToken(TokenId.Primary)) { return false; }
                    }
                    else
                    {
                        return false;
                    }

                    break;
                case TokenId.Parameter_Sniffing:
                    Advance(); // Parameter_Sniffing

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.ParameterSniffing);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    lookAhead = GetLookAheadTokenKind();

                    if (lookAhead == TokenId.Off || lookAhead == TokenId.On)
                    {
                        if (!ParseOnOffOption(out var parameterSniffing)) { return false; }

                        sqlStmt.TwentyThirdPart = parameterSniffing;
                    }
                    else if (GetLookAheadTokenKind() == TokenId.Primary)
                    {
                        if (!TryConsumeToken(TokenId.Primary)) { return false; }
                    }
                    else
                    {
                        return false;
                    }

                    break;
                case TokenId.Query_Optimizer_Hotfixes:
                    Advance(); // Query_Optimizer_Hotfixes

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.QueryOptimizerHotfixes);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    lookAhead = GetLookAheadTokenKind();

                    if (lookAhead == TokenId.Off || lookAhead == TokenId.On)
                    {
                        if (!ParseOnOffOption(out var queryOptimizerHotfixes))
                        {
                            return false;
                        }

                        sqlStmt.TwentyFourthPart = queryOptimizerHotfixes;
                    }
                    else if (GetLookAheadTokenKind() == TokenId.Primary)
                    {
                        if (!TryConsumeToken(TokenId.Primary)) { return false; }
                    }
                    else
                    {
                        return false;
                    }

                    break;
                // From here on, most options accept only what ParseOnOffOption reads, with no
                // PRIMARY alternative; each value lands in the part named in its branch.
                case TokenId.Identity_Cache:
                    Advance(); // Identity_Cache

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.IdentityCache);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    // ParseOnOffOption is called directly with no lookahead check, so any value it
                    // rejects fails the whole statement.
                    if (!ParseOnOffOption(out var identityCache)) { return false; }

                    sqlStmt.TwelfthPart = identityCache;

                    break;
                case TokenId.Interleaved_Execution_Tvf:
                    Advance(); // Interleaved_Execution_Tvf

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.InterleavedExecutionTvf);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var interleavedExecutionTvf)) { return false; }

                    sqlStmt.ThirteenthPart = interleavedExecutionTvf;

                    break;
                case TokenId.Batch_Mode_Memory_Grant_Feedback:
                    Advance(); // Batch_Mode_Memory_Grant_Feedback

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.BatchModeMemoryGrantFeedback);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var batchModeMemoryGrantFeedback))
                    {
                        return false;
                    }

                    sqlStmt.SixthPart = batchModeMemoryGrantFeedback;

                    break;
                case TokenId.Batch_Mode_Adaptive_Joins:
                    Advance(); // Batch_Mode_Adaptive_Joins

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.BatchModeAdaptiveJoins);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var batchModeAdaptiveJoins)) { return false; }

                    sqlStmt.FifthPart = batchModeAdaptiveJoins;

                    break;
                case TokenId.Tsql_Scalar_Udf_Inlining:
                    Advance(); // Tsql_Scalar_Udf_Inlining

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.TsqlScalarUdfInlining);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var tsqlScalarUdfInlining)) { return false; }

                    sqlStmt.TwentySixthPart = tsqlScalarUdfInlining;

                    break;
                // ELEVATE_ONLINE takes OFF, WHEN_SUPPORTED or FAIL_UNSUPPORTED and records the
                // choice through SetElevateType rather than a part; ON is not among the accepted
                // values and fails.
                case TokenId.Elevate_Online:
                    Advance(); // Elevate_Online

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.ElevateOnline);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    lookAhead = GetLookAheadTokenKind();

                    switch (lookAhead)
                    {
                        case TokenId.Off:
                            Advance(); // Off

                            sqlStmt.SetElevateType(ScopedConfigurationElevateType.Off);

                            break;
                        case TokenId.When_Supported:
                            Advance(); // When_Supported

                            sqlStmt.SetElevateType(ScopedConfigurationElevateType.WhenSupported);

                            break;
                        case TokenId.Fail_Unsupported:
                            Advance(); // Fail_Unsupported

                            sqlStmt.SetElevateType(ScopedConfigurationElevateType.FailUnsupported);

                            break;
                        default:
                            return false;
                    }

                    break;
                // Takes the same three values as ELEVATE_ONLINE, but keeps them through
                // SetElevateTypeSecondary, separate from the ELEVATE_ONLINE setting.
                case TokenId.Elevate_Resumable:
                    Advance(); // Elevate_Resumable

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.ElevateResumable);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    lookAhead = GetLookAheadTokenKind();

                    switch (lookAhead)
                    {
                        case TokenId.Off:
                            Advance(); // Off

                            sqlStmt.SetElevateTypeSecondary(ScopedConfigurationElevateType.Off);

                            break;
                        case TokenId.When_Supported:
                            Advance(); // When_Supported

                            sqlStmt.SetElevateTypeSecondary(ScopedConfigurationElevateType.WhenSupported);

                            break;
                        case TokenId.Fail_Unsupported:
                            Advance(); // Fail_Unsupported

                            sqlStmt.SetElevateTypeSecondary(ScopedConfigurationElevateType.FailUnsupported);

                            break;
                        default:
                            return false;
                    }

                    break;
                case TokenId.Optimize_For_Ad_Hoc_Workloads:
                    Advance(); // Optimize_For_Ad_Hoc_Workloads

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.OptimizeForAdHocWorkloads);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var optimizeForAdHocWorkloads)) { return false; }

                    sqlStmt.TwentyFirstPart = optimizeForAdHocWorkloads;

                    break;
                case TokenId.Xtp_Procedure_Execution_Statistics:
                    Advance(); // Xtp_Procedure_Execution_Statistics

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.XtpProcedureExecutionStatistics);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var xtpProcedureExecutionStatistics))
                    {
                        return false;
                    }

                    sqlStmt.TwentyEighthPart = xtpProcedureExecutionStatistics;

                    break;
                case TokenId.Xtp_Query_Execution_Statistics:
                    Advance(); // Xtp_Query_Execution_Statistics

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.XtpQueryExecutionStatistics);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var xtpQueryExecutionStatistics)) { return false; }

                    sqlStmt.TwentyNinthPart = xtpQueryExecutionStatistics;

                    break;
                case TokenId.Row_Mode_Memory_Grant_Feedback:
                    Advance(); // Row_Mode_Memory_Grant_Feedback

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.RowModeMemoryGrantFeedback);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var rowModeMemoryGrantFeedback))
                    {
                        return false;
                    }

                    sqlStmt.TwentyFifthPart = rowModeMemoryGrantFeedback;

                    break;
                case TokenId.Memory_Grant_Feedback_Percentile:
                    Advance(); // Memory_Grant_Feedback_Percentile

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.MemoryGrantFeedbackPercentile);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var memoryGrantFeedbackPercentile))
                    {
                        return false;
                    }

                    sqlStmt.EighteenthPart = memoryGrantFeedbackPercentile;

                    break;
                case TokenId.Memory_Grant_Feedback_Persistence:
                    Advance(); // Memory_Grant_Feedback_Persistence

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.MemoryGrantFeedbackPersistence);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var memoryGrantFeedbackPersistence))
                    {
                        return false;
                    }

                    sqlStmt.NineteenthPart = memoryGrantFeedbackPersistence;

                    break;
                case TokenId.Batch_Mode_On_Rowstore:
                    Advance(); // Batch_Mode_On_Rowstore

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.BatchModeOnRowstore);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var batchModeOnRowstore)) { return false; }

                    sqlStmt.SeventhPart = batchModeOnRowstore;

                    break;
                case TokenId.Deferred_Compilation_Tv:
                    Advance(); // Deferred_Compilation_Tv

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.DeferredCompilationTv);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var deferredCompilationTv)) { return false; }

                    sqlStmt.EighthPart = deferredCompilationTv;

                    break;
                case TokenId.Accelerated_Plan_Forcing:
                    Advance(); // Accelerated_Plan_Forcing

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.AcceleratedPlanForcing);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var acceleratedPlanForcing)) { return false; }

                    sqlStmt.ThirdPart = acceleratedPlanForcing;

                    break;
                case TokenId.Global_Temporary_Table_Auto_Drop:
                    Advance(); // Global_Temporary_Table_Auto_Drop

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.GlobalTemporaryTableAutoDrop);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var globalTemporaryTableAutoDrop))
                    {
                        return false;
                    }

                    sqlStmt.EleventhPart = globalTemporaryTableAutoDrop;

                    break;
                case TokenId.Lightweight_Query_Profiling:
                    Advance(); // Lightweight_Query_Profiling

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.LightweightQueryProfiling);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var lightweightQueryProfiling)) { return false; }

                    sqlStmt.SeventeenthPart = lightweightQueryProfiling;

                    break;
                case TokenId.Verbose_Truncation_Warnings:
                    Advance(); // Verbose_Truncation_Warnings

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.VerboseTruncationWarnings);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var verboseTruncationWarnings)) { return false; }

                    sqlStmt.TwentySeventhPart = verboseTruncationWarnings;

                    break;
                case TokenId.Last_Query_Plan_Stats:
                    Advance(); // Last_Query_Plan_Stats

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.LastQueryPlanStats);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var lastQueryPlanStats)) { return false; }

                    sqlStmt.FifteenthPart = lastQueryPlanStats;

                    break;
                // Unlike the ON/OFF options, this one takes an expression, read with
                // ParseOrExpression and stored in SecondPart.
                case TokenId.Paused_Resumable_Index_Abort_Duration_Minutes:
                    Advance(); // Paused_Resumable_Index_Abort_Duration_Minutes

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.PausedResumableIndexAbortDurationMinutes);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOrExpression(out var pausedResumableIndexAbortDuration))
                    {
                        return false;
                    }

                    sqlStmt.SecondPart
                        = pausedResumableIndexAbortDuration;

                    break;
                case TokenId.Isolate_Security_Policy_Cardinality:
                    Advance(); // Isolate_Security_Policy_Cardinality

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.IsolateSecurityPolicyCardinality);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var isolateSecurityPolicyCardinality))
                    {
                        return false;
                    }

                    sqlStmt.FourteenthPart = isolateSecurityPolicyCardinality;

                    break;
                case TokenId.Exec_Query_Stats_For_Scalar_Functions:
                    Advance(); // Exec_Query_Stats_For_Scalar_Functions

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.ExecQueryStatsForScalarFunctions);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var execQueryStatsForScalarFunctions))
                    {
                        return false;
                    }

                    sqlStmt.TenthPart = execQueryStatsForScalarFunctions;

                    break;
                case TokenId.Async_Stats_Update_Wait_At_Low_Priority:
                    Advance(); // Async_Stats_Update_Wait_At_Low_Priority

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.AsyncStatsUpdateWaitAtLowPriority);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var asyncStatsUpdateWaitAtLowPriority))
                    {
                        return false;
                    }

                    sqlStmt.FourthPart = asyncStatsUpdateWaitAtLowPriority;

                    break;
                case TokenId.Optimized_Plan_Forcing:
                    Advance(); // Optimized_Plan_Forcing

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.OptimizedPlanForcing);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var optimizedPlanForcing)) { return false; }

                    sqlStmt.TwentiethPart = optimizedPlanForcing;

                    break;
                case TokenId.Dop_Feedback:
                    Advance(); // Dop_Feedback

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.DopFeedback);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var dopFeedback)) { return false; }

                    sqlStmt.NinthPart = dopFeedback;

                    break;
                case TokenId.Parameter_Sensitive_Plan_Optimization:
                    Advance(); // Parameter_Sensitive_Plan_Optimization

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.ParameterSensitivePlanOptimization);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    if (!ParseOnOffOption(out var parameterSensitivePlanOptimization))
                    {
                        return false;
                    }

                    sqlStmt.TwentySecondPart = parameterSensitivePlanOptimization;

                    break;
                // Accepts a string literal endpoint, stored in ThirtiethPart, or OFF, which is
                // consumed and leaves that part empty.
                case TokenId.Ledger_Digest_Storage_Endpoint:
                    Advance(); // Ledger_Digest_Storage_Endpoint

                    sqlStmt.SetOptionType(ScopedConfigurationOptionType.LedgerDigestStorageEndpoint);

                    if (!TryConsumeToken(TokenId.Equality)) { return false; }

                    lookAhead = GetLookAheadTokenKind();

                    switch (lookAhead)
                    {
                        case TokenId.StringLiteral:
                            if (!ParseStringLiteralOperand(out var ledgerDigestStorageEndpoint))
                            {
                                return false;
                            }

                            sqlStmt.ThirtiethPart
                                = ledgerDigestStorageEndpoint;

                            break;
                        case TokenId.Off:
                            Advance();

                            break;
                        default:
                            return false;
                    }

                    break;
                // An unknown option name fails the statement after the opening keywords and SET
                // have already been consumed.
                default:
                    return false;
            }
        }
        else if (GetLookAheadTokenKind() == TokenId.Clear)
        {
            // CLEAR must be followed by PROCEDURE_CACHE. A plan handle is read only when the next
            // token is a hex integer literal, so CLEAR PROCEDURE_CACHE alone succeeds with
            // ThirtyFirstPart unset.
            Advance(); // Clear

            if (!TryConsumeToken(TokenId.Procedure_Cache)) { return false; }

            if (GetLookAheadTokenKind() == TokenId.HexIntegerLiteral)
            {
                // ParseLiteral reads the handle into ThirtyFirstPart. Any other token after
                // PROCEDURE_CACHE is left for the caller, and the statement still succeeds.
                if (!ParseLiteral(out NamedNode3 planHandle)) { return false; }

                sqlStmt.ThirtyFirstPart = planHandle;
            }
        }
        else
        {
            return false;
        }

        // All successful paths meet here, including the CLEAR path.
        sqlStmt.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Skips the leading keyword without checking it and reads one identifier as the argument, so
    /// the caller must confirm the keyword first.
    /// </summary>
    private bool ParseOwnerClause(out ArgumentStatement? sqlStmt)
    {
        sqlStmt = new(LookAheadToken.TextRange);

        Advance();

        // The identifier is required; a missing name fails the clause after the keyword has been
        // consumed.
        if (!ParseIdentifier(out var argument)) { return false; }

        sqlStmt.Argument = argument;

        sqlStmt.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads an endpoint body: a name, then optional AUTHORIZATION owner, STATE = value, AS TCP
    /// protocol options and a FOR payload. Each optional clause is tested once, in that fixed
    /// order. A clause written earlier than its slot is not recognised; parsing stops before it and
    /// still returns true, leaving that token for the caller.
    /// </summary>
    private bool ParseEndpointDefinition(
        out BulkLoadNode? sqlStmt)
    {
        // prev only supplies the starting range and is not used again.
        Token prev = LookAheadToken;

        sqlStmt = new(prev.TextRange);

        // The first token is skipped without a check, and the endpoint name must follow; it is
        // stored in SourceNode.
        Advance();

        if (!ParseIdentifier(out var name)) { return false; }

        sqlStmt.SourceNode = name;

        // The AUTHORIZATION owner, when present, is stored in TargetNode.
        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();

            if (!ParseIdentifier(out var authorization)) { return false; }

            sqlStmt.TargetNode = authorization;
        }

        if (GetLookAheadTokenKind() == TokenId.State)
        {
            Advance();

            if (!TryConsumeToken(TokenId.Equality)) { return false; }

            // The state value must be a token whose EndpointStateTokens entry is nonzero. It is
            // consumed but not stored on the node.
            if (EndpointStateTokens[(int)LookAheadToken.Id] != 0)
            {
                Advance();
            }
            else
            {
                return false;
            }
        }

        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();

            // AS must be followed by TCP, since no other protocol keyword is accepted; the
            // protocol options parsed next fill Options.
            if (!TryConsumeToken(TokenId.Tcp)) { return false; }

            if (!ParseProtocolOptions(out var options)) { return false; }

            sqlStmt.Options = options;
        }

        // FOR is the last optional clause, and after it the node is closed whatever follows.
        if (GetLookAheadTokenKind() == TokenId.For)
        {
            Advance(); // For

            var lookAhead = GetLookAheadTokenKind();

            // Service broker options fill Credential and database mirroring options fill Errors.
            // TSQL is consumed with nothing stored, and any other word after FOR fails.
            switch (lookAhead)
            {
                case TokenId.Service_Broker:
                    Advance(); // Service_Broker

                    if (!ParseServiceBrokerOptions(out var broker)) { return false; }

                    sqlStmt.Credential = broker;

                    break;
                case TokenId.Database_Mirroring:
                    Advance(); // Database_Mirroring

                    if (!ParseDatabaseMirroringOptions(out var mirroring))
                    {
                        return false;
                    }

                    sqlStmt.Errors = mirroring;

                    break;
                default:
                    if (lookAhead == TokenId.Tsql)
                    {
                        Advance(); // Tsql
                    }
                    else
                    {
                        return false;
                    }

                    break;
            }
        }

        sqlStmt.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads the rest of an external data source change. It skips the leading keyword, requires
    /// SOURCE, keeps the name in Target, requires SET, then reads a comma-separated list of at
    /// least one option. Each option becomes its own entry in Values in source order. A repeated
    /// option name is not rejected and simply adds another entry.
    /// </summary>
    private bool ParseExternalDataSource(out ValuesStatement? sqlStmt)
    {
        sqlStmt = new(LookAheadToken.TextRange);

        Advance();

        // The keyword after the skipped one must be SOURCE.
        if (!TryConsumeToken(TokenId.Source)) { return false; }

        if (!ParseIdentifier(out var name)) { return false; }

        sqlStmt.Target = name;

        if (!TryConsumeToken(TokenId.Set)) { return false; }

        if (!ParseExternalDataSourceOption(out RangeNode2? option)) { return false; }

        // The null-forgiving operator holds because ParseExternalDataSourceOption creates its node
        // before reading, and only a true return reaches this line.
        sqlStmt.Values.Add(option!);

        // The loop ends at the first token that is not a comma.
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();

            // Each comma must be followed by a valid option. The first failure returns false, with
            // the earlier options already in Values.
            if (!ParseExternalDataSourceOption(out RangeNode2? result)) { return false; }

            sqlStmt.Values.Add(result!);
        }

        sqlStmt.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one option and fills exactly one of three slots: a LOCATION string in Start, a
    /// RESOURCE_MANAGER_LOCATION string in End, or a CREDENTIAL identifier in Target. A consumer
    /// tells the option kind apart only by which slot is set. Any other keyword returns false
    /// without consuming anything.
    /// </summary>
    private bool ParseExternalDataSourceOption(
        out RangeNode2? platformFiles)
    {
        Token prev = LookAheadToken;

        platformFiles = new(prev.TextRange);

        var type = GetLookAheadTokenKind();

        switch (type)
        {
            case TokenId.Location:
                Advance(); // Location

                if (!TryConsumeToken(TokenId.Equality)) { return false; }

                if (!ParseStringLiteralOperand(out var location)) { return false; }

                platformFiles.Start = location;

                break;
            case TokenId.Resource_Manager_Location:
                Advance(); // Resource_Manager_Location

                if (!TryConsumeToken(TokenId.Equality)) { return false; }

                if (!ParseStringLiteralOperand(out var resourceManagerLocation))
                {
                    return false;
                }

                platformFiles.End = resourceManagerLocation;

                break;
            case TokenId.Credential:
                Advance(); // Credential

                if (!TryConsumeToken(TokenId.Equality)) { return false; }

                if (!ParseIdentifier(out var credential)) { return false; }

                platformFiles.Target = credential;

                break;
            default:
                return false;
        }

        platformFiles.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads an external language change: a name after the skipped leading keyword, an optional
    /// AUTHORIZATION owner kept in Options, then exactly one required action. SET and ADD both
    /// parse a file specification through ParseExternalLanguageFile but store it in different
    /// properties, Version and Platform. REMOVE PLATFORM stores the platform identifier in Source.
    /// The action kind is also recorded through SetExternalLanguageType, so consumers can branch on
    /// it instead of on which property is filled.
    /// </summary>
    private bool ParseExternalLanguage(
        out AlterExternalLanguageStatement? statementType)
    {
        Token prev = LookAheadToken;

        statementType = new(prev.TextRange);

        Advance();

        // The language name is required and is kept in LanguageName.
        if (!ParseIdentifier(out var name)) { return false; }

        statementType.LanguageName = name;

        if (GetLookAheadTokenKind() == TokenId.Authorization)
        {
            Advance();

            if (!ParseIdentifier(out var owner)) { return false; }

            statementType.Options = owner;
        }

        // After the optional owner, one of SET, ADD or REMOVE must follow, or the statement fails.
        TokenId type = GetLookAheadTokenKind();

        switch (type)
        {
            case TokenId.Set:
                Advance();

                statementType.SetExternalLanguageType(AlterExternalLanguageType.Set);

                if (!ParseExternalLanguageFile(out var set)) { return false; }

                statementType.Version = set;

                break;
            case TokenId.Add:
                Advance();

                statementType.SetExternalLanguageType(AlterExternalLanguageType.Add);

                if (!ParseExternalLanguageFile(out var add)) { return false; }

                statementType.Platform = add;

                break;
            // The type is set only after PLATFORM is consumed, so REMOVE without PLATFORM fails
            // before any type is recorded.
            case TokenId.Remove:
                Advance();

                if (!TryConsumeToken(TokenId.Platform)) { return false; }

                statementType.SetExternalLanguageType(AlterExternalLanguageType.RemovePlatform);

                if (!ParseIdentifier(out var remove)) { return false; }

                statementType.Source = remove;

                break;
            default:
                return false;
        }

        statementType.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads an external resource pool change. It skips the leading keyword, requires POOL, then
    /// takes a pool name or DEFAULT, followed by an optional WITH (param, ...) list. Each parameter
    /// from ParseResourcePoolParameter is appended to Items in order.
    /// </summary>
    private bool ParseResourceGovernorSetting(
        out DropTableStatement? sqlStmt)
    {
        sqlStmt = new(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Pool)) { return false; }

        // The identifier test comes before the DEFAULT test. DEFAULT is consumed without storing a
        // name, so Name stays unset for the default pool.
        if (AheadIsIdentifier())
        {
            if (!ParseIdentifier(out var pool)) { return false; }

            sqlStmt.Name = pool;
        }
        else if (GetLookAheadTokenKind() == TokenId.Default)
        {
            if (!TryConsumeToken(TokenId.Default)) { return false; }
        }
        else
        {
            return false;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();

            // WITH must be followed by an opening parenthesis, and at least one parameter is
            // always parsed before any comma or closing parenthesis is checked.
            if (!TryConsumeToken(TokenId.OpenParen)) { return false; }

            if (!ParseResourcePoolParameter(out var spec)) { return false; }

            sqlStmt.Items.Add(spec!);

            // Parameters are read until no comma follows, and then the closing parenthesis must
            // come next.
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseResourcePoolParameter(out var result)) { return false; }

                sqlStmt.Items.Add(result!);
            }

            // A missing closing parenthesis fails the whole setting even though Items has already
            // been filled.
            if (!TryConsumeToken(TokenId.CloseParen)) { return false; }
        }

        sqlStmt.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one full-text column option. LANGUAGE identifier fills Left, TYPE COLUMN identifier
    /// fills Right, and STATISTICAL_SEMANTICS is consumed with both sides left empty. Callers tell
    /// the three forms apart by which side is set. Any other token returns false with nothing
    /// consumed.
    /// </summary>
    private bool ParseLanguageOption(out PairNode3? languageOption)
    {
        Token prev = LookAheadToken;

        languageOption = new(prev.TextRange);

        TokenId type = GetLookAheadTokenKind();

        switch (type)
        {
            case TokenId.Language:
                Advance(); // Language

                if (!ParseIdentifier(out var language)) { return false; }

                languageOption.Left = language;

                break;
            // This keyword has no value, so the node records it only through its text range and
            // end offset.
            case TokenId.Statistical_Semantics:
                Advance(); // Statistical_Semantics

                break;
            default:
                if (type == TokenId.Type)
                {
                    Advance(); // Type

                    // TYPE must be followed by COLUMN before the identifier; TYPE alone fails
                    // after TYPE has been consumed.
                    if (!TryConsumeToken(TokenId.Column)) { return false; }

                    if (!ParseIdentifier(out var typeColumn)) { return false; }

                    languageOption.Right = typeColumn;
                }
                else
                {
                    return false;
                }

                break;
        }

        languageOption.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one of three forms, tried in this order. The first resolved word followed by COLUMN
    /// and an identifier fills RightChild. LANGUAGE and an identifier fills LeftChild. The second
    /// resolved word alone leaves both children empty. Any other lookahead returns false with
    /// nothing consumed.
    /// </summary>
    private bool ParsePrincipalTarget(out PairedChildNode? target)
    {
        target = new(LookAheadToken.TextRange);

        // LookAheadIs only tests the word, and MatchWord with the same resolved string then
        // consumes it. Its false return is kept as a guard even though the test has just
        // succeeded.
        if (LookAheadIs(StringResolver.GetString(-322527940)))
        {
            if (!MatchWord(StringResolver.GetString(-322527940))) { return false; }

            if (!TryConsumeToken(TokenId.Column)) { return false; }

            if (!ParseIdentifier(out var right)) { return false; }

            target.RightChild = right;
        }
        else if (AheadIsTokenSequence(TokenId.Language))
        {
            // The LANGUAGE branch is chosen by a token-sequence test rather than a word match, and
            // the token is consumed only after that test.
            if (!TryConsumeToken(TokenId.Language)) { return false; }

            if (!ParseIdentifier(out var left)) { return false; }

            target.LeftChild = left;
        }
        else if (LookAheadIs(StringResolver.GetString(-322649754)))
        {
            // Only the word itself is consumed and no child is set, so the node holds just its
            // range and end offset.
            if (!MatchWord(StringResolver.GetString(-322649754))) { return false; }
        }
        else
        {
            return false;
        }

        target.EndOffset = Token.EndOffset;

        return true;
    }
}
