/*
 * Parses the clause bodies of several T-SQL statements into syntax tree nodes, reading tokens
 * through the lookahead members inherited from TSqlSemanticLookahead. Each method builds its node
 * from the lookahead token's text range before consuming anything, so the node starts at the
 * clause's first token. EndOffset is set from the last consumed Token only when the method
 * succeeds. Most statement methods call Advance first to skip a keyword the caller has already
 * matched. Each method returns false at the first token that does not fit, leaving the out node
 * assigned but partly filled, and none of these methods rewinds the tokens it has already
 * consumed.
 */
using System;
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead {
  #region Alter database file spec
  /// <summary>
  /// Reads one file-spec item, choosing the branch by its leading keyword: NEWNAME, FILENAME, SIZE,
  /// MAXSIZE, FILEGROWTH or OFFLINE. Each branch except OFFLINE records the item type right after
  /// consuming the keyword, so a later failure still leaves the type set. Each kind of value goes
  /// to its own node property, so a caller reading the node must check the item type to know which
  /// property is filled.
  /// </summary>
  private bool ParseAlterDatabaseFileSpecItem(out DatabaseFileSpecNode node) {
    node = new DatabaseFileSpecNode(LookAheadToken.TextRange);

    switch (GetLookAheadTokenKind()) {
      // alternate 1
      case TokenId.Newname:
        Advance();
        node.SetItemType(AlterDatabaseFileSpecItemType.NewName);
        // The equals sign is required. For input "NEWNAME 'x'" the keyword is already consumed
        // when this check fails.
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        if (!ParseStringLiteral(out QuotedStringLiteral ss1)) {
          return false;
        }
        // The new name string is stored in Owner.
        node.Owner = ss1;
        break;
      // alternate 2
      case TokenId.Filename:
        Advance();
        node.SetItemType(AlterDatabaseFileSpecItemType.Filename);
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        if (!ParseStringLiteral(out QuotedStringLiteral ss2)) {
          return false;
        }
        // The FILENAME string is stored in Filegroup.
        node.Filegroup = ss2;
        break;
      // alternate 3
      case TokenId.Size:
        Advance();
        node.SetItemType(AlterDatabaseFileSpecItemType.Size);
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        // The size number is read through ParseKeyword into a NumericLiteral and stored in
        // PhysicalName.
        if (!ParseKeyword(out NumericLiteral int1)) {
          return false;
        }
        node.PhysicalName = int1;
        // MB is recorded before the suffix is checked, so a bare number keeps MB. "SIZE = 10"
        // leaves MB, while "SIZE = 10 GB" overwrites it with the parsed unit.
        node.SetSize(SizeUnit.MB);
        // SizeUnitTokenSet is indexed by the token id cast to int, and a non-zero entry marks a
        // unit keyword. The table therefore needs an entry for every token id that can reach this
        // point.
        if (SizeUnitTokenSet[(int)LookAheadToken.Id] != 0) {
          if (!ParseSizeUnit(out SizeUnit su1)) {
            return false;
          }
          node.SetSize(su1);
        }
        break;
      // alternate 4
      case TokenId.Maxsize:
        Advance();
        node.SetItemType(AlterDatabaseFileSpecItemType.MaxSize);
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        // MAXSIZE takes either an integer literal or UNLIMITED, and any other token fails the
        // item.
        switch (GetLookAheadTokenKind()) {
          case TokenId.IntegerLiteral:
            if (!ParseKeyword(out NumericLiteral int2)) {
              return false;
            }
            // The MAXSIZE number goes to LogicalName, with MB as the default unit in the same way
            // as SIZE.
            node.LogicalName = int2;
            node.SetMaxSize(SizeUnit.MB);
            if (SizeUnitTokenSet[(int)LookAheadToken.Id] != 0) {
              if (!ParseSizeUnit(out SizeUnit su)) {
                return false;
              }
              node.SetMaxSize(su);
            }
            break;
          case TokenId.Unlimited:
            Advance();
            // UNLIMITED stores no number. It is recorded only by setting the online flag, and the
            // max-size unit is left unset.
            node.SetOnline(true);
            break;
          default:
            return false;
        }

        break;
      // alternate 5
      case TokenId.Filegrowth:
        Advance();
        node.SetItemType(AlterDatabaseFileSpecItemType.FileGrowth);
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        if (!ParseKeyword(out NumericLiteral int3)) {
          return false;
        }
        // The growth amount is stored in NewName, and MB is recorded next as the default unit.
        node.NewName = int3;
        node.SetFileGrowth(SizeUnit.MB);
        // FileGrowthSuffixTokenSet gates the optional suffix. Within it, unit keywords are tried
        // first and then the percent sign, and any other token from that set fails the item. For
        // "FILEGROWTH = 10 %" the percent sign is consumed, the offline flag is set and the unit
        // stays MB.
        if (FileGrowthSuffixTokenSet[(int)LookAheadToken.Id] != 0) {
          if (SizeUnitTokenSet[(int)LookAheadToken.Id] != 0) {
            if (!ParseSizeUnit(out SizeUnit su)) {
              return false;
            }
            node.SetFileGrowth(su);
          }
          else if (GetLookAheadTokenKind() == TokenId.PercentageSign) {
            // The token kind was checked just above, so this consumes the percent sign.
            if (!TryConsumeToken(TokenId.PercentageSign)) {
              return false;
            }
            node.SetOffline(true);
          }
          else {
            return false;
          }
        }

        break;
      // alternate 6
      case TokenId.Offline:
        Advance();
        // OFFLINE takes no value and sets no item type. It is recorded only by setting the default
        // flag.
        node.SetDefault(true);
        break;
      default:
        return false;
    }

    // Token is the last consumed token, so the item's range ends at its value or unit suffix.
    node.EndOffset = Token.EndOffset;
    return true;
  }
  #endregion
  #region Alter Database scoped configuration
  /// <summary>
  /// Skips the leading keyword and then accepts one of two shapes. The first is an optional FOR
  /// SECONDARY, then SET, one option name, an equals sign and a value. The second is CLEAR
  /// PROCEDURE_CACHE with an optional hex literal. Each option records its type and stores its
  /// value in its own numbered Part property, so after one statement at most one Part holds a
  /// value.
  /// </summary>
  private bool ParseAlterDatabaseScopedConfiguration(out AlterScopedConfigurationStatement node) {
    node = new AlterScopedConfigurationStatement(LookAheadToken.TextRange);
    Advance();

    // The SET form is chosen when the lookahead is FOR or SET, and every other token goes to the
    // CLEAR branch.
    if (GetLookAheadTokenKind() is TokenId.For or TokenId.Set) {
      // FOR must be followed by SECONDARY, and SET is still required afterwards, as in "FOR
      // SECONDARY SET MAXDOP = 4".
      if (GetLookAheadTokenKind() is TokenId.For) {
        Advance();
        if (!TryConsumeToken(TokenId.Secondary)) {
          return false;
        }
      }
      if (!TryConsumeToken(TokenId.Set)) {
        return false;
      }
      switch (GetLookAheadTokenKind()) {
        case TokenId.Maxdop:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.MaxDop);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          // Any token that one of these tests treats as an expression start is parsed as an
          // OR-level expression. PRIMARY is tried only when none of the tests match, so the order
          // of the two branches decides which one takes a token that fits both.
          if (ExpressionStartTokenSet[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall()) {
            if (!ParseOrExpression(out SqlExpression set1)) {
              return false;
            }
            node.FirstPart = set1;
          }
          else if (GetLookAheadTokenKind() == TokenId.Primary) {
            if (!TryConsumeToken(TokenId.Primary)) {
              return false;
            }
            // With this branch, both the expression form and the PRIMARY form leave FirstPart set.
            node.FirstPart = SimpleName.ReadIdentifier(this);
          }
          else {
            return false;
          }
          break;
        case TokenId.Legacy_Cardinality_Estimation:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.LegacyCardinalityEstimation);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          // ON or OFF is parsed and stored. PRIMARY is accepted but not stored, so for "= PRIMARY"
          // SixteenthPart stays empty and only the option type records the setting.
          if (GetLookAheadTokenKind() is TokenId.Off or TokenId.On) {
            if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue1)) {
              return false;
            }
            node.SixteenthPart = onOffIdentifierOrValue1;
          }
          else if (GetLookAheadTokenKind() == TokenId.Primary) {
            if (!TryConsumeToken(TokenId.Primary)) {
              return false;
            }
          }
          else {
            return false;
          }
          break;
        case TokenId.Parameter_Sniffing:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.ParameterSniffing);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          // This is the same three-way choice as LEGACY_CARDINALITY_ESTIMATION: ON or OFF fills
          // TwentyThirdPart, PRIMARY is consumed without a value, and any other token fails.
          if (GetLookAheadTokenKind() is TokenId.Off or TokenId.On) {
            if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue1)) {
              return false;
            }
            node.TwentyThirdPart = onOffIdentifierOrValue1;
          }
          else if (GetLookAheadTokenKind() == TokenId.Primary) {
            if (!TryConsumeToken(TokenId.Primary)) {
              return false;
            }
          }
          else {
            return false;
          }
          break;
        case TokenId.Query_Optimizer_Hotfixes:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.QueryOptimizerHotfixes);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          // ON or OFF fills TwentyFourthPart, and PRIMARY again leaves the Part empty.
          if (GetLookAheadTokenKind() is TokenId.Off or TokenId.On) {
            if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue1)) {
              return false;
            }
            node.TwentyFourthPart = onOffIdentifierOrValue1;
          }
          else if (GetLookAheadTokenKind() == TokenId.Primary) {
            if (!TryConsumeToken(TokenId.Primary)) {
              return false;
            }
          }
          else {
            return false;
          }
          break;
        case TokenId.Identity_Cache:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.IdentityCache);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          // From here on most options allow no PRIMARY branch. Which tokens count as valid is
          // decided by ParseOnOffOption.
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue3)) {
            return false;
          }
          node.TwelfthPart = onOffIdentifierOrValue3;
          break;
        case TokenId.Interleaved_Execution_Tvf:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.InterleavedExecutionTvf);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue4)) {
            return false;
          }
          node.ThirteenthPart = onOffIdentifierOrValue4;
          break;
        case TokenId.Batch_Mode_Memory_Grant_Feedback:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.BatchModeMemoryGrantFeedback);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue5)) {
            return false;
          }
          node.SixthPart = onOffIdentifierOrValue5;
          break;
        case TokenId.Batch_Mode_Adaptive_Joins:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.BatchModeAdaptiveJoins);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue6)) {
            return false;
          }
          node.FifthPart = onOffIdentifierOrValue6;
          break;
        case TokenId.Tsql_Scalar_Udf_Inlining:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.TsqlScalarUdfInlining);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue7)) {
            return false;
          }
          node.TwentySixthPart = onOffIdentifierOrValue7;
          break;
        case TokenId.Elevate_Online:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.ElevateOnline);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          // The value is one of three keywords, stored as an enum through SetElevateType, and no
          // Part property is set.
          switch (GetLookAheadTokenKind()) {
            case TokenId.Off:
              Advance();
              node.SetElevateType(ScopedConfigurationElevateType.Off);
              break;
            case TokenId.When_Supported:
              Advance();
              node.SetElevateType(ScopedConfigurationElevateType.WhenSupported);
              break;
            case TokenId.Fail_Unsupported:
              Advance();
              node.SetElevateType(ScopedConfigurationElevateType.FailUnsupported);
              break;
            default:
              return false;
          }
          break;
        case TokenId.Elevate_Resumable:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.ElevateResumable);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          // The keywords are the same as for ELEVATE_ONLINE but are stored through
          // SetElevateTypeSecondary, so the two options keep separate values on the node.
          switch (GetLookAheadTokenKind()) {
            case TokenId.Off:
              Advance();
              node.SetElevateTypeSecondary(ScopedConfigurationElevateType.Off);
              break;
            case TokenId.When_Supported:
              Advance();
              node.SetElevateTypeSecondary(ScopedConfigurationElevateType.WhenSupported);
              break;
            case TokenId.Fail_Unsupported:
              Advance();
              node.SetElevateTypeSecondary(ScopedConfigurationElevateType.FailUnsupported);
              break;
            default:
              return false;
          }
          break;
        case TokenId.Optimize_For_Ad_Hoc_Workloads:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.OptimizeForAdHocWorkloads);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue8)) {
            return false;
          }
          node.TwentyFirstPart = onOffIdentifierOrValue8;
          break;
        case TokenId.Xtp_Procedure_Execution_Statistics:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.XtpProcedureExecutionStatistics);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue9)) {
            return false;
          }
          node.TwentyEighthPart = onOffIdentifierOrValue9;
          break;
        case TokenId.Xtp_Query_Execution_Statistics:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.XtpQueryExecutionStatistics);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue10)) {
            return false;
          }
          node.TwentyNinthPart = onOffIdentifierOrValue10;
          break;
        case TokenId.Row_Mode_Memory_Grant_Feedback:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.RowModeMemoryGrantFeedback);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue11)) {
            return false;
          }
          node.TwentyFifthPart = onOffIdentifierOrValue11;
          break;
        case TokenId.Memory_Grant_Feedback_Percentile:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.MemoryGrantFeedbackPercentile);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue12)) {
            return false;
          }
          node.EighteenthPart = onOffIdentifierOrValue12;
          break;
        case TokenId.Memory_Grant_Feedback_Persistence:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.MemoryGrantFeedbackPersistence);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue13)) {
            return false;
          }
          node.NineteenthPart = onOffIdentifierOrValue13;
          break;
        case TokenId.Batch_Mode_On_Rowstore:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.BatchModeOnRowstore);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue14)) {
            return false;
          }
          node.SeventhPart = onOffIdentifierOrValue14;
          break;
        case TokenId.Deferred_Compilation_Tv:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.DeferredCompilationTv);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue15)) {
            return false;
          }
          node.EighthPart = onOffIdentifierOrValue15;
          break;
        case TokenId.Accelerated_Plan_Forcing:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.AcceleratedPlanForcing);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue16)) {
            return false;
          }
          node.ThirdPart = onOffIdentifierOrValue16;
          break;
        case TokenId.Global_Temporary_Table_Auto_Drop:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.GlobalTemporaryTableAutoDrop);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue17)) {
            return false;
          }
          node.EleventhPart = onOffIdentifierOrValue17;
          break;
        case TokenId.Lightweight_Query_Profiling:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.LightweightQueryProfiling);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue18)) {
            return false;
          }
          node.SeventeenthPart = onOffIdentifierOrValue18;
          break;
        case TokenId.Verbose_Truncation_Warnings:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.VerboseTruncationWarnings);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue19)) {
            return false;
          }
          node.TwentySeventhPart = onOffIdentifierOrValue19;
          break;
        case TokenId.Last_Query_Plan_Stats:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.LastQueryPlanStats);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue20)) {
            return false;
          }
          node.FifteenthPart = onOffIdentifierOrValue20;
          break;
        case TokenId.Paused_Resumable_Index_Abort_Duration_Minutes:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.PausedResumableIndexAbortDurationMinutes);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          // This option takes an expression instead of ON or OFF, so "= 60" stores the parsed
          // expression in SecondPart.
          if (!ParseOrExpression(out SqlExpression set2)) {
            return false;
          }
          node.SecondPart = set2;
          break;
        case TokenId.Isolate_Security_Policy_Cardinality:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.IsolateSecurityPolicyCardinality);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue21)) {
            return false;
          }
          node.FourteenthPart = onOffIdentifierOrValue21;
          break;
        case TokenId.Exec_Query_Stats_For_Scalar_Functions:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.ExecQueryStatsForScalarFunctions);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue22)) {
            return false;
          }
          node.TenthPart = onOffIdentifierOrValue22;
          break;
        case TokenId.Async_Stats_Update_Wait_At_Low_Priority:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.AsyncStatsUpdateWaitAtLowPriority);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue23)) {
            return false;
          }
          node.FourthPart = onOffIdentifierOrValue23;
          break;
        case TokenId.Optimized_Plan_Forcing:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.OptimizedPlanForcing);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue24)) {
            return false;
          }
          node.TwentiethPart = onOffIdentifierOrValue24;
          break;
        case TokenId.Dop_Feedback:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.DopFeedback);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue25)) {
            return false;
          }
          node.NinthPart = onOffIdentifierOrValue25;
          break;
        case TokenId.Parameter_Sensitive_Plan_Optimization:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.ParameterSensitivePlanOptimization);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          if (!ParseOnOffOption(out OnOffOptionNode onOffIdentifierOrValue26)) {
            return false;
          }
          node.TwentySecondPart = onOffIdentifierOrValue26;
          break;
        case TokenId.Ledger_Digest_Storage_Endpoint:
          Advance();
          node.SetOptionType(ScopedConfigurationOptionType.LedgerDigestStorageEndpoint);
          if (!TryConsumeToken(TokenId.Equality)) {
            return false;
          }
          // The value is either a string literal stored in ThirtiethPart or OFF, which is consumed
          // and stores nothing.
          switch (GetLookAheadTokenKind()) {
            case TokenId.StringLiteral:
              if (!ParseStringLiteral(out QuotedStringLiteral ss3)) {
                return false;
              }
              node.ThirtiethPart = ss3;
              break;
            case TokenId.Off:
              Advance();
              break;
            default:
              return false;
          }

          break;
        // An unknown option name fails with SET and any FOR SECONDARY already consumed.
        default:
          return false;
      }

    }
    else {
      // CLEAR PROCEDURE_CACHE is the only form other than SET, and anything else fails.
      if (GetLookAheadTokenKind() == TokenId.Clear) {
        Advance();
        if (!TryConsumeToken(TokenId.Procedure_Cache)) {
          return false;
        }
        // The trailing value is optional and is read only when the next token is a
        // HexIntegerLiteral. It goes through ParseStringLiteral into a NamedNode3.
        if (GetLookAheadTokenKind() == TokenId.HexIntegerLiteral) {
          if (!ParseStringLiteral(out NamedNode3 hexIntegerLiteral1)) {
            return false;
          }
          node.ThirtyFirstPart = hexIntegerLiteral1;
        }
      }
      else {
        return false;
      }
    }

    // For a bare "CLEAR PROCEDURE_CACHE" the node ends at the PROCEDURE_CACHE token.
    node.EndOffset = Token.EndOffset;
    return true;
  }
  #endregion
  /// <summary>
  /// Skips the keyword the caller matched and reads exactly one identifier into Argument. Nothing
  /// after the identifier is examined.
  /// </summary>
  private bool ParseAlterDatabaseScopedCredential(out ArgumentStatement node) {
    node = new ArgumentStatement(LookAheadToken.TextRange);
    Advance();
    if (!ParseIdentifier2(out SimpleName identifier)) {
      return false;
    }
    node.Argument = identifier;
    node.EndOffset = Token.EndOffset;
    return true;
  }
  /// <summary>
  /// After skipping the keyword it reads the name, then optional clauses in a fixed order:
  /// AUTHORIZATION owner, STATE = value, AS TCP options, and FOR with a payload type. Because each
  /// clause is tested only once and in this order, a clause written out of order is left unconsumed
  /// and the method still returns true, leaving that token to the caller.
  /// </summary>
  private bool ParseAlterEndpoint(out BulkLoadNode node) {
    node = new BulkLoadNode(LookAheadToken.TextRange);
    Advance();
    if (!ParseIdentifier2(out SimpleName identifier1)) {
      return false;
    }
    node.SourceNode = identifier1;
    if (GetLookAheadTokenKind() == TokenId.Authorization) {
      Advance();
      if (!ParseIdentifier2(out SimpleName identifier)) {
        return false;
      }
      // The AUTHORIZATION owner is stored in TargetNode, and the endpoint name is in SourceNode.
      node.TargetNode = identifier;
    }
    if (GetLookAheadTokenKind() == TokenId.State) {
      Advance();
      if (!TryConsumeToken(TokenId.Equality)) {
        return false;
      }
      // A state keyword must come from EndpointStateTokenSet. It is consumed but not stored on the
      // node.
      if (EndpointStateTokenSet[(int)LookAheadToken.Id] != 0) {
        Advance();
      }
      else {
        return false;
      }
    }
    if (GetLookAheadTokenKind() == TokenId.As) {
      Advance();
      if (!TryConsumeToken(TokenId.Tcp)) {
        return false;
      }
      // Only TCP is accepted after AS. Its option block is read by
      // TryReadEventDeclarationStatement into Options.
      if (!TryReadEventDeclarationStatement(out QueryExpression3 eventDeclarationStatement)) {
        return false;
      }
      node.Options = eventDeclarationStatement;

    }
    if (GetLookAheadTokenKind() == TokenId.For) {
      Advance();
      TokenId tokenId2 = GetLookAheadTokenKind();
      // The lookahead after FOR is read once and compared. SERVICE_BROKER fills Credential,
      // DATABASE_MIRRORING fills Errors, TSQL is consumed with nothing stored, and any other token
      // fails.
      if (tokenId2 == TokenId.Service_Broker) {
        Advance();
        if (!TryReadEventSessionSpecServiceBroker(out ListNode3 eventSessionSpecServiceBroker)) {
          return false;
        }
        node.Credential = eventSessionSpecServiceBroker;
      } else if (tokenId2 == TokenId.Database_Mirroring) {
        Advance();
        if (!ParseDatabaseMirroringOptions(out ItemListNode14 databaseMirroring)) {
          return false;
        }
        node.Errors = databaseMirroring;
      } else if (tokenId2 == TokenId.Tsql) {
        Advance();
      } else {
        return false;
      }
    }
    node.EndOffset = Token.EndOffset;
    return true;
  }
  /// <summary>
  /// After skipping the leading keyword it requires SOURCE, the source name and SET, then one or
  /// more comma-separated options added to Values in source order. For "SET LOCATION = 'a',
  /// CREDENTIAL = c" two RangeNode2 items are added. Repeated option keywords are not rejected, and
  /// each one becomes its own entry.
  /// </summary>
  private bool ParseAlterExternalDataSource(out ValuesStatement node) {
    node = new ValuesStatement(LookAheadToken.TextRange);
    Advance();
    if (!TryConsumeToken(TokenId.Source)) {
      return false;
    }
    if (!ParseIdentifier2(out SimpleName identifier)) {
      return false;
    }
    node.Target = identifier;
    if (!TryConsumeToken(TokenId.Set)) {
      return false;
    }
    if (!ParseExternalDataSourceOption(out RangeNode2 option)) {
      return false;
    }
    node.Values.Add(option);
    // The loop stops at the first token that is not a comma. A trailing comma fails because
    // another option is then required.
    while (GetLookAheadTokenKind() == TokenId.Comma) {
      Advance();
      if (!ParseExternalDataSourceOption(out RangeNode2 option2)) {
        return false;
      }
      node.Values.Add(option2);
    }
    node.EndOffset = Token.EndOffset;
    return true;
  }
  /// <summary>
  /// Reads one option: LOCATION stores a string in Start, RESOURCE_MANAGER_LOCATION stores a string
  /// in End, and CREDENTIAL stores an identifier in Target. Only the property for the option that
  /// was parsed is set.
  /// </summary>
  private bool ParseExternalDataSourceOption(out RangeNode2 node) {
    node = new RangeNode2(LookAheadToken.TextRange);
    switch (GetLookAheadTokenKind()) {
      case TokenId.Location:
        Advance();
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        if (!ParseStringLiteral(out QuotedStringLiteral location)) {
          return false;
        }
        node.Start = location;
        break;
      case TokenId.Resource_Manager_Location:
        Advance();
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        if (!ParseStringLiteral(out QuotedStringLiteral managerLocation)) {
          return false;
        }
        node.End = managerLocation;
        break;
      case TokenId.Credential:
        Advance();
        if (!TryConsumeToken(TokenId.Equality)) {
          return false;
        }
        if (!ParseIdentifier2(out SimpleName credential)) {
          return false;
        }
        node.Target = credential;
        break;
      default:
        return false;
    }
    node.EndOffset = Token.EndOffset;
    return true;
  }
  /// <summary>
  /// After the keyword it reads the language name and an optional AUTHORIZATION owner, stored in
  /// Options. Exactly one action follows: SET, ADD or REMOVE PLATFORM. The action type recorded on
  /// the node tells which of Version, Platform or Source holds the result.
  /// </summary>
  private bool ParseAlterExternalLanguage(out AlterExternalLanguageStatement node) {
    node = new AlterExternalLanguageStatement(LookAheadToken.TextRange);
    Advance();
    if (!ParseIdentifier2(out SimpleName identifier1)) {
      return false;
    }
    node.LanguageName = identifier1;
    if (GetLookAheadTokenKind() == TokenId.Authorization) {
      Advance();
      if (!ParseIdentifier2(out SimpleName identifier)) {
        return false;
      }
      node.Options = identifier;
    }
    switch (GetLookAheadTokenKind()) {
      case TokenId.Set:
        Advance();
        node.SetExternalLanguageType(AlterExternalLanguageType.Set);
        // SET and ADD read the same file-option clause, but SET stores it in Version and ADD
        // stores it in Platform.
        if (!TryReadExternalLanguageFileOption(out ClauseNode externalLanguageFileOption)) {
          return false;
        }
        node.Version = externalLanguageFileOption;
        break;
      case TokenId.Add:
        Advance();
        node.SetExternalLanguageType(AlterExternalLanguageType.Add);
        if (!TryReadExternalLanguageFileOption(out ClauseNode externalLanguageFileOption2)) {
          return false;
        }
        node.Platform = externalLanguageFileOption2;
        break;
      case TokenId.Remove:
        Advance();
        // REMOVE must be followed by PLATFORM. The action type is recorded only after PLATFORM is
        // consumed, so "REMOVE x" fails with no type set.
        if (!TryConsumeToken(TokenId.Platform)) {
          return false;
        }
        node.SetExternalLanguageType(AlterExternalLanguageType.RemovePlatform);
        if (!ParseIdentifier2(out SimpleName identifier2)) {
          return false;
        }
        node.Source = identifier2;
        break;
      default:
        return false;
    }
    node.EndOffset = Token.EndOffset;
    return true;
  }
  /// <summary>
  /// After skipping the leading keyword it requires POOL and then either a pool name or DEFAULT. An
  /// optional parenthesised, comma-separated list of resource pool parameters follows, and each one
  /// is added to Items in order.
  /// </summary>
  private bool ParseAlterExternalResourcePool(out DropTableStatement node) {
    node = new DropTableStatement(LookAheadToken.TextRange);
    Advance();
    if (!TryConsumeToken(TokenId.Pool)) {
      return false;
    }
    // The identifier test runs first, so DEFAULT is reached only when AheadIsIdentifier is false.
    // DEFAULT leaves Name unset.
    if (AheadIsIdentifier()) {
      if (!ParseIdentifier2(out SimpleName identifier)) {
        return false;
      }

      node.Name = identifier;
    }
    else if (GetLookAheadTokenKind() == TokenId.Default) {
      if (!TryConsumeToken(TokenId.Default)) {
        return false;
      }
    }
    else {
      return false;
    }

    if (GetLookAheadTokenKind() == TokenId.With) {
      Advance();
      // Parentheses are required after WITH and at least one parameter must appear, so "WITH ()"
      // fails at the first parameter.
      if (!TryConsumeToken(TokenId.OpenParen)) {
        return false;
      }
      if (!ParseResourcePoolParameter(out ResourcePoolItemNode2 identityCredential)) {
        return false;
      }
      node.Items.Add(identityCredential);
      while (GetLookAheadTokenKind() == TokenId.Comma) {
        Advance();
        if (!ParseResourcePoolParameter(out ResourcePoolItemNode2 identityCredential2)) {
          return false;
        }
        node.Items.Add(identityCredential2);
      }
      if (!TryConsumeToken(TokenId.CloseParen)) {
        return false;
      }
    }
    node.EndOffset = Token.EndOffset;
    return true;
  }
  /// <summary>
  /// Accepts one of three clauses. LANGUAGE with an identifier fills Left, STATISTICAL_SEMANTICS
  /// stands alone, and TYPE COLUMN with an identifier fills Right.
  /// </summary>
  private bool ParseExternalLanguageClause(out PairNode3 node) {
    node = new PairNode3(LookAheadToken.TextRange);
    switch (GetLookAheadTokenKind()) {
      case TokenId.Language:
        Advance();
        if (!ParseIdentifier2(out SimpleName language)) {
          return false;
        }
        node.Left = language;
        break;
      case TokenId.Statistical_Semantics:
        Advance();
        break;
      default:
        // TYPE is handled in the default branch, and every other token fails there.
        if (GetLookAheadTokenKind() != TokenId.Type) {
          return false;
        }
        Advance();
        if (!TryConsumeToken(TokenId.Column)) {
          return false;
        }
        if (!ParseIdentifier2(out SimpleName typeColumn)) {
          return false;
        }
        node.Right = typeColumn;
        break;
    }
    node.EndOffset = Token.EndOffset;
    return true;
  }
  /// <summary>
  /// Accepts one of three alternatives, tried in order: a word sequence from StringResolver
  /// followed by COLUMN and an identifier stored in RightChild, then ALTER with an identifier
  /// stored in LeftChild, then a second word sequence from StringResolver that stores nothing.
  /// </summary>
  private bool ParseOwnerClause(out PairedChildNode node) {
    node = new PairedChildNode(LookAheadToken.TextRange);
    // The same key is passed to the lookahead test and to AcceptSequence, so the words consumed
    // are the ones just matched.
    if (LookAheadIs(StringResolver.GetString(-322527940))) {
      if (!ConsumeKeywords(StringResolver.GetString(-322527940))) {
        return false;
      }
      if (!TryConsumeToken(TokenId.Column)) {
        return false;
      }
      if (!ParseIdentifier2(out SimpleName rightName)) {
        return false;
      }
      node.RightChild = rightName;
    }
    else if (AheadIsTokenSequence(TokenId.Alter)) {
      if (!TryConsumeToken(TokenId.Alter)) {
        return false;
      }
      if (!ParseIdentifier2(out SimpleName leftName)) {
        return false;
      }
      node.LeftChild = leftName;
    }
    else if (LookAheadIs(StringResolver.GetString(-322649754))) {
      // This alternative consumes its words and leaves both children unset, so only the range on
      // the node records it.
      if (!ConsumeKeywords(StringResolver.GetString(-322649754))) {
        return false;
      }
    }
    else {
      return false;
    }

    node.EndOffset = Token.EndOffset;
    return true;
  }
}
