/*
 * Turns the token stream of T-SQL ALTER and CREATE clauses into syntax-tree nodes through a set of
 * private recursive-descent methods on the shared clause parser. Every method follows one
 * contract: it builds its node from the current look-ahead token's text range, consumes tokens
 * with Advance or TryConsumeToken while checking each against the expected grammar, and returns
 * false at the first token that does not fit. Nothing is rewound on failure, so the token position
 * stays after whatever was already consumed and the out node is left partly filled. On success
 * each node's EndOffset is set from Token once all consumption is finished, so its span covers the
 * whole clause. Several methods call back into shared helpers such as ParseOnOffOption,
 * ParseObjectNameToken, ParseStringOperand and ParseSizeUnit, and they use per-token lookup tables
 * indexed by token id to test membership in a token class.
 */
using Parser.TSQL.Base;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
     /// <summary>
     /// Parses one file-specification item of an ALTER DATABASE file clause: NEWNAME, FILENAME,
     /// SIZE, MAXSIZE, FILEGROWTH or OFFLINE, each of which except OFFLINE must be followed by an
     /// equals sign and a value. Only one item is read per call, so a caller that accepts a list
     /// has to loop and handle the separators itself. Any other leading token makes the method
     /// return false without consuming anything.
     /// </summary>
     private bool ParseDatabaseFileSpecItem(out DatabaseFileSpecNode item)
     {
          // The node's start comes from the look-ahead token before anything is consumed, so the
          // span begins at the item keyword itself and not at its value.
          item = new DatabaseFileSpecNode(LookAheadToken.TextRange);
          // The item kind is captured once, before the switch, because the first Advance inside
          // every case moves the look-ahead away from the keyword.
          Parser.TSQL.Base.TokenId itemKind = GetLookAheadTokenKind();
          {
               switch (itemKind)
               {
                    case Parser.TSQL.Base.TokenId.Newname:
                    {
                         // Each case first steps past its keyword and records the item type, so
                         // the item type is already set even when a later check fails and the
                         // method returns false.
                         Advance();
                         item.SetItemType(Parser.TSQL.Base.AlterDatabaseFileSpecItemType.NewName);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // NEWNAME needs a quoted string operand; a bare identifier or a number
                         // after the equals sign fails here.
                         if (!ParseStringOperand(out QuotedStringLiteral newName))
                         {
                              return false;
                         }
                         item.Owner = newName;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Filename:
                    {
                         Advance();
                         item.SetItemType(Parser.TSQL.Base.AlterDatabaseFileSpecItemType.Filename);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // FILENAME takes a quoted string literal as well, read by the same helper
                         // that NEWNAME uses.
                         if (!ParseStringOperand(out QuotedStringLiteral fileName))
                         {
                              return false;
                         }
                         item.Filegroup = fileName;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Size:
                    {
                         Advance();
                         item.SetItemType(Parser.TSQL.Base.AlterDatabaseFileSpecItemType.Size);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // The size value is read as a numeric literal. A missing number after the
                         // equals sign fails the item.
                         if (!ParseIdentifierToken(out NumericLiteral size))
                         {
                              return false;
                         }
                         item.PhysicalName = size;
                         // MB is recorded before the unit is looked at, so a SIZE with no unit
                         // token keeps MB. For example "SIZE = 10" ends with MB, while "SIZE = 10"
                         // followed by a unit token replaces MB with that unit.
                         item.SetSize(Parser.TSQL.Base.SizeUnit.MB);
                         // SizeUnitTokens is indexed by the look-ahead token id, and a non-zero
                         // entry marks that token as a size unit. When the entry is zero, the next
                         // token is left for the caller.
                         if (SizeUnitTokens[(int)LookAheadToken.Id] != 0)
                         {
                              if (!ParseSizeUnit(out Parser.TSQL.Base.SizeUnit sizeUnit))
                              {
                                   return false;
                              }
                              item.SetSize(sizeUnit);
                         }
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Maxsize:
                    {
                         Advance();
                         item.SetItemType(Parser.TSQL.Base.AlterDatabaseFileSpecItemType.MaxSize);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // MAXSIZE accepts either an integer literal with an optional unit or the
                         // UNLIMITED keyword; anything else fails the item.
                         switch (GetLookAheadTokenKind())
                         {
                              case Parser.TSQL.Base.TokenId.IntegerLiteral:
                              {
                                   if (!ParseIdentifierToken(out NumericLiteral maxSize))
                                   {
                                        return false;
                                   }
                                   item.LogicalName = maxSize;
                                   // As with SIZE, MB is the default unit and is replaced only
                                   // when a size-unit token follows the number.
                                   item.SetMaxSize(Parser.TSQL.Base.SizeUnit.MB);
                                   if (SizeUnitTokens[(int)LookAheadToken.Id] != 0)
                                   {
                                        if (!ParseSizeUnit(out Parser.TSQL.Base.SizeUnit maxSizeUnit))
                                        {
                                             return false;
                                        }
                                        item.SetMaxSize(maxSizeUnit);
                                   }
                                   break;
                              }
                              case Parser.TSQL.Base.TokenId.Unlimited:
                              {
                                   // UNLIMITED takes no further tokens, so the item ends right
                                   // after this keyword.
                                   Advance();
                                   item.SetOnline(true);
                                   break;
                              }
                              default:
                              {
                                   return false;
                              }
                         }
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Filegrowth:
                    {
                         Advance();
                         item.SetItemType(Parser.TSQL.Base.AlterDatabaseFileSpecItemType.FileGrowth);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // FILEGROWTH is an amount followed by an optional size unit or percent
                         // sign.
                         if (!ParseIdentifierToken(out NumericLiteral growth))
                         {
                              return false;
                         }
                         item.NewName = growth;
                         // MB is the default growth unit when neither a unit nor a percent sign
                         // follows the amount.
                         item.SetFileGrowth(Parser.TSQL.Base.SizeUnit.MB);
                         // FileGrowthUnitTokens decides whether anything follows the amount at
                         // all. Only then are the size-unit table and the percent sign tested, and
                         // a token that is in the growth table but is neither of those fails the
                         // item. For example "FILEGROWTH = 10" keeps MB, and "FILEGROWTH = 10 %"
                         // takes the percent branch.
                         if (FileGrowthUnitTokens[(int)LookAheadToken.Id] != 0)
                         {
                              if (SizeUnitTokens[(int)LookAheadToken.Id] != 0)
                              {
                                   if (!ParseSizeUnit(out Parser.TSQL.Base.SizeUnit growthUnit))
                                   {
                                        return false;
                                   }
                                   item.SetFileGrowth(growthUnit);
                              }
                              else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.PercentageSign)
                              {
                                   // The kind was already checked as a percent sign, so this
                                   // consume only moves past it.
                                   if (!TryConsumeToken(Parser.TSQL.Base.TokenId.PercentageSign))
                                   {
                                        return false;
                                   }
                                   item.SetOffline(true);
                              }
                              else
                              {
                                   return false;
                              }
                         }
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Offline:
                    {
                         // OFFLINE is a lone keyword with no equals sign or value.
                         Advance();
                         item.SetDefault(true);
                         break;
                    }
                    default:
                    {
                         return false;
                    }
               }
               // This point is reached only on success, so EndOffset is never set on a failed
               // item.
               item.EndOffset = Token.EndOffset;
               return true;
          }
     }
     /// <summary>
     /// Parses one database-scoped configuration clause in one of two shapes: an optional FOR
     /// SECONDARY, then SET, an option name, an equals sign and a value; or CLEAR PROCEDURE_CACHE
     /// with an optional plan handle. Each SET option records its option type and stores its value
     /// in its own numbered part property of the statement node, so several parsed options can be
     /// told apart by type and by which part is filled. Values take four forms: ON/OFF through
     /// ParseOnOffOption, an expression, one of three elevate keywords, or a string literal. Some
     /// options also accept PRIMARY.
     /// </summary>
     private bool ParseScopedConfigurationOption(out AlterScopedConfigurationStatement option)
     {
          option = new AlterScopedConfigurationStatement(LookAheadToken.TextRange);
          // The token that starts the clause is skipped without being checked here, so the caller
          // must already have matched it; the real dispatch starts at the next token.
          Advance();
          Parser.TSQL.Base.TokenId optionKind = GetLookAheadTokenKind();
          // FOR and SET both open the SET form, because FOR SECONDARY is only a prefix to SET.
          if (optionKind == Parser.TSQL.Base.TokenId.For || optionKind == Parser.TSQL.Base.TokenId.Set)
          {
               // After FOR only SECONDARY is allowed, and SET is still required afterwards, so
               // "FOR SECONDARY SET" and plain "SET" both reach the option switch.
               if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.For)
               {
                    Advance();
                    if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Secondary))
                    {
                         return false;
                    }
               }
               if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Set))
               {
                    return false;
               }
               // The option kind is read again here because optionKind still holds FOR or SET from
               // the earlier test.
               optionKind = GetLookAheadTokenKind();
               switch (optionKind)
               {
                    case Parser.TSQL.Base.TokenId.Maxdop:
                    {
                         Advance();
                         // MAXDOP accepts a general expression or the keyword PRIMARY. Its value
                         // goes to FirstPart in either case.
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.MaxDop);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // The expression branch is taken when any expression-start test succeeds:
                         // the ExpressionStartTokens table entry for the look-ahead id, or any of
                         // the identifier, table-function, expression-start, statement-keyword and
                         // ranking-function look-ahead checks. Only when all of them fail is
                         // PRIMARY considered, and any other token fails.
                         if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
                         {
                              // ParseOrExpression is the entry point for a full boolean or
                              // arithmetic expression, so "MAXDOP = 4" and "MAXDOP = @n + 1" both
                              // go through this call.
                              if (!ParseOrExpression(out SqlExpression maxDop))
                              {
                                   return false;
                              }
                              option.FirstPart = maxDop;
                         }
                         else
                         {
                              if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Primary)
                              {
                                   if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Primary))
                                   {
                                        return false;
                                   }
                                   option.FirstPart = SimpleName.ReadIdentifier(this);
                              }
                              else
                              {
                                   return false;
                              }
                         }
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Legacy_Cardinality_Estimation:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.LegacyCardinalityEstimation);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // LEGACY_CARDINALITY_ESTIMATION checks for ON or OFF before calling
                         // ParseOnOffOption, which lets PRIMARY take the other branch. Any token
                         // other than ON, OFF or PRIMARY fails.
                         if (GetLookAheadTokenKind() is Parser.TSQL.Base.TokenId.Off or Parser.TSQL.Base.TokenId.On)
                         {
                              if (!ParseOnOffOption(out OnOffOptionNode legacyEstimation))
                              {
                                   return false;
                              }
                              // The ON/OFF node goes to SixteenthPart. When the PRIMARY branch
                              // runs instead, only the option type is set on the statement.
                              option.SixteenthPart = legacyEstimation;
                         }
                         else
                         {
                              if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Primary)
                              {
                                   if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Primary))
                                   {
                                        return false;
                                   }
                              }
                              else
                              {
                                   return false;
                              }
                         }
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Parameter_Sniffing:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.ParameterSniffing);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // PARAMETER_SNIFFING follows the same ON, OFF or PRIMARY pattern, with
                         // its ON/OFF node stored in TwentyThirdPart.
                         if (GetLookAheadTokenKind() is Parser.TSQL.Base.TokenId.Off or Parser.TSQL.Base.TokenId.On)
                         {
                              if (!ParseOnOffOption(out OnOffOptionNode parameterSniffing))
                              {
                                   return false;
                              }
                              option.TwentyThirdPart = parameterSniffing;
                         }
                         else
                         {
                              if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Primary)
                              {
                                   if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Primary))
                                   {
                                        return false;
                                   }
                              }
                              else
                              {
                                   return false;
                              }
                         }
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Query_Optimizer_Hotfixes:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.QueryOptimizerHotfixes);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // QUERY_OPTIMIZER_HOTFIXES uses the same three-way value check, storing
                         // an ON/OFF value in TwentyFourthPart.
                         if (GetLookAheadTokenKind() is Parser.TSQL.Base.TokenId.Off or Parser.TSQL.Base.TokenId.On)
                         {
                              if (!ParseOnOffOption(out OnOffOptionNode hotfixes))
                              {
                                   return false;
                              }
                              option.TwentyFourthPart = hotfixes;
                         }
                         else
                         {
                              if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Primary)
                              {
                                   if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Primary))
                                   {
                                        return false;
                                   }
                              }
                              else
                              {
                                   return false;
                              }
                         }
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Identity_Cache:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.IdentityCache);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // From IDENTITY_CACHE onward, most options call ParseOnOffOption directly
                         // with no PRIMARY branch of their own, so whatever ParseOnOffOption
                         // accepts decides which values are valid.
                         if (!ParseOnOffOption(out OnOffOptionNode identityCache))
                         {
                              return false;
                         }
                         option.TwelfthPart = identityCache;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Interleaved_Execution_Tvf:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.InterleavedExecutionTvf);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // INTERLEAVED_EXECUTION_TVF is read like IDENTITY_CACHE, and its value is
                         // kept in ThirteenthPart.
                         if (!ParseOnOffOption(out OnOffOptionNode interleavedExecution))
                         {
                              return false;
                         }
                         option.ThirteenthPart = interleavedExecution;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Batch_Mode_Memory_Grant_Feedback:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.BatchModeMemoryGrantFeedback);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // Batch-mode memory grant feedback goes to SixthPart and batch-mode
                         // adaptive joins to FifthPart. The part number is the only thing that
                         // tells these values apart apart from the option type.
                         if (!ParseOnOffOption(out OnOffOptionNode batchModeFeedback))
                         {
                              return false;
                         }
                         option.SixthPart = batchModeFeedback;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Batch_Mode_Adaptive_Joins:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.BatchModeAdaptiveJoins);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         if (!ParseOnOffOption(out OnOffOptionNode adaptiveJoins))
                         {
                              return false;
                         }
                         option.FifthPart = adaptiveJoins;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Tsql_Scalar_Udf_Inlining:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.TsqlScalarUdfInlining);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // TSQL_SCALAR_UDF_INLINING stores its ON/OFF value in TwentySixthPart.
                         if (!ParseOnOffOption(out OnOffOptionNode udfInlining))
                         {
                              return false;
                         }
                         option.TwentySixthPart = udfInlining;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Elevate_Online:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.ElevateOnline);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // ELEVATE_ONLINE takes exactly one of OFF, WHEN_SUPPORTED or
                         // FAIL_UNSUPPORTED. There is no ON here, so "ELEVATE_ONLINE = ON" fails.
                         switch (GetLookAheadTokenKind())
                         {
                              case Parser.TSQL.Base.TokenId.Off:
                              {
                                   Advance();
                                   option.SetElevateType(Parser.TSQL.Base.ScopedConfigurationElevateType.Off);
                                   break;
                              }
                              case Parser.TSQL.Base.TokenId.When_Supported:
                              {
                                   Advance();
                                   // The chosen keyword is recorded through SetElevateType, which
                                   // keeps it apart from the value set for ELEVATE_RESUMABLE.
                                   option.SetElevateType(Parser.TSQL.Base.ScopedConfigurationElevateType.WhenSupported);
                                   break;
                              }
                              case Parser.TSQL.Base.TokenId.Fail_Unsupported:
                              {
                                   Advance();
                                   option.SetElevateType(Parser.TSQL.Base.ScopedConfigurationElevateType.FailUnsupported);
                                   break;
                              }
                              default:
                              {
                                   return false;
                              }
                         }
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Elevate_Resumable:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.ElevateResumable);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // ELEVATE_RESUMABLE accepts the same three keywords as ELEVATE_ONLINE but
                         // records them through SetElevateTypeSecondary, so the two options keep
                         // separate values on the same node type.
                         switch (GetLookAheadTokenKind())
                         {
                              case Parser.TSQL.Base.TokenId.Off:
                              {
                                   Advance();
                                   option.SetElevateTypeSecondary(Parser.TSQL.Base.ScopedConfigurationElevateType.Off);
                                   break;
                              }
                              case Parser.TSQL.Base.TokenId.When_Supported:
                              {
                                   Advance();
                                   option.SetElevateTypeSecondary(Parser.TSQL.Base.ScopedConfigurationElevateType.WhenSupported);
                                   break;
                              }
                              case Parser.TSQL.Base.TokenId.Fail_Unsupported:
                              {
                                   Advance();
                                   option.SetElevateTypeSecondary(Parser.TSQL.Base.ScopedConfigurationElevateType.FailUnsupported);
                                   break;
                              }
                              default:
                              {
                                   return false;
                              }
                         }
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Optimize_For_Ad_Hoc_Workloads:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.OptimizeForAdHocWorkloads);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // The XTP statistics options, memory grant feedback options and the ones
                         // that follow all share the same equals-sign-then-ON/OFF shape and differ
                         // only in option type and target part.
                         if (!ParseOnOffOption(out OnOffOptionNode adHocWorkloads))
                         {
                              return false;
                         }
                         option.TwentyFirstPart = adHocWorkloads;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Xtp_Procedure_Execution_Statistics:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.XtpProcedureExecutionStatistics);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         if (!ParseOnOffOption(out OnOffOptionNode procedureStatistics))
                         {
                              return false;
                         }
                         option.TwentyEighthPart = procedureStatistics;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Xtp_Query_Execution_Statistics:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.XtpQueryExecutionStatistics);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         if (!ParseOnOffOption(out OnOffOptionNode queryStatistics))
                         {
                              return false;
                         }
                         option.TwentyNinthPart = queryStatistics;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Row_Mode_Memory_Grant_Feedback:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.RowModeMemoryGrantFeedback);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // ROW_MODE_MEMORY_GRANT_FEEDBACK stores its value in TwentyFifthPart.
                         if (!ParseOnOffOption(out OnOffOptionNode rowModeFeedback))
                         {
                              return false;
                         }
                         option.TwentyFifthPart = rowModeFeedback;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Memory_Grant_Feedback_Percentile:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.MemoryGrantFeedbackPercentile);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // MEMORY_GRANT_FEEDBACK_PERCENTILE is read as ON/OFF like its neighbours,
                         // into EighteenthPart, and MEMORY_GRANT_FEEDBACK_PERSISTENCE goes to
                         // NineteenthPart.
                         if (!ParseOnOffOption(out OnOffOptionNode feedbackPercentile))
                         {
                              return false;
                         }
                         option.EighteenthPart = feedbackPercentile;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Memory_Grant_Feedback_Persistence:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.MemoryGrantFeedbackPersistence);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         if (!ParseOnOffOption(out OnOffOptionNode feedbackPersistence))
                         {
                              return false;
                         }
                         option.NineteenthPart = feedbackPersistence;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Batch_Mode_On_Rowstore:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.BatchModeOnRowstore);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // BATCH_MODE_ON_ROWSTORE stores its value in SeventhPart, and
                         // DEFERRED_COMPILATION_TV stores its value in EighthPart.
                         if (!ParseOnOffOption(out OnOffOptionNode batchModeOnRowstore))
                         {
                              return false;
                         }
                         option.SeventhPart = batchModeOnRowstore;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Deferred_Compilation_Tv:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.DeferredCompilationTv);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         if (!ParseOnOffOption(out OnOffOptionNode deferredCompilation))
                         {
                              return false;
                         }
                         option.EighthPart = deferredCompilation;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Accelerated_Plan_Forcing:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.AcceleratedPlanForcing);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         if (!ParseOnOffOption(out OnOffOptionNode acceleratedForcing))
                         {
                              return false;
                         }
                         option.ThirdPart = acceleratedForcing;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Global_Temporary_Table_Auto_Drop:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.GlobalTemporaryTableAutoDrop);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // GLOBAL_TEMPORARY_TABLE_AUTO_DROP goes to EleventhPart, and
                         // LIGHTWEIGHT_QUERY_PROFILING goes to SeventeenthPart.
                         if (!ParseOnOffOption(out OnOffOptionNode tempTableAutoDrop))
                         {
                              return false;
                         }
                         option.EleventhPart = tempTableAutoDrop;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Lightweight_Query_Profiling:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.LightweightQueryProfiling);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         if (!ParseOnOffOption(out OnOffOptionNode lightweightProfiling))
                         {
                              return false;
                         }
                         option.SeventeenthPart = lightweightProfiling;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Verbose_Truncation_Warnings:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.VerboseTruncationWarnings);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         if (!ParseOnOffOption(out OnOffOptionNode truncationWarnings))
                         {
                              return false;
                         }
                         option.TwentySeventhPart = truncationWarnings;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Last_Query_Plan_Stats:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.LastQueryPlanStats);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // LAST_QUERY_PLAN_STATS stores its value in FifteenthPart.
                         if (!ParseOnOffOption(out OnOffOptionNode lastPlanStats))
                         {
                              return false;
                         }
                         option.FifteenthPart = lastPlanStats;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Paused_Resumable_Index_Abort_Duration_Minutes:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.PausedResumableIndexAbortDurationMinutes);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // PAUSED_RESUMABLE_INDEX_ABORT_DURATION_MINUTES is the only option
                         // besides MAXDOP that takes an expression. Here the expression is parsed
                         // with no look-ahead test and no PRIMARY alternative, so a non-expression
                         // token fails inside ParseOrExpression.
                         if (!ParseOrExpression(out SqlExpression abortDuration))
                         {
                              return false;
                         }
                         option.SecondPart = abortDuration;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Isolate_Security_Policy_Cardinality:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.IsolateSecurityPolicyCardinality);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // ISOLATE_SECURITY_POLICY_CARDINALITY is stored in FourteenthPart, and
                         // EXEC_QUERY_STATS_FOR_SCALAR_FUNCTIONS in TenthPart.
                         if (!ParseOnOffOption(out OnOffOptionNode isolateCardinality))
                         {
                              return false;
                         }
                         option.FourteenthPart = isolateCardinality;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Exec_Query_Stats_For_Scalar_Functions:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.ExecQueryStatsForScalarFunctions);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         if (!ParseOnOffOption(out OnOffOptionNode scalarFunctionStats))
                         {
                              return false;
                         }
                         option.TenthPart = scalarFunctionStats;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Async_Stats_Update_Wait_At_Low_Priority:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.AsyncStatsUpdateWaitAtLowPriority);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // ASYNC_STATS_UPDATE_WAIT_AT_LOW_PRIORITY goes to FourthPart,
                         // OPTIMIZED_PLAN_FORCING to TwentiethPart, DOP_FEEDBACK to NinthPart and
                         // PARAMETER_SENSITIVE_PLAN_OPTIMIZATION to TwentySecondPart.
                         if (!ParseOnOffOption(out OnOffOptionNode asyncStatsWait))
                         {
                              return false;
                         }
                         option.FourthPart = asyncStatsWait;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Optimized_Plan_Forcing:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.OptimizedPlanForcing);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         if (!ParseOnOffOption(out OnOffOptionNode optimizedForcing))
                         {
                              return false;
                         }
                         option.TwentiethPart = optimizedForcing;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Dop_Feedback:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.DopFeedback);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         if (!ParseOnOffOption(out OnOffOptionNode dopFeedback))
                         {
                              return false;
                         }
                         option.NinthPart = dopFeedback;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Parameter_Sensitive_Plan_Optimization:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.ParameterSensitivePlanOptimization);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         if (!ParseOnOffOption(out OnOffOptionNode sensitivePlan))
                         {
                              return false;
                         }
                         option.TwentySecondPart = sensitivePlan;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Ledger_Digest_Storage_Endpoint:
                    {
                         Advance();
                         option.SetOptionType(Parser.TSQL.Base.ScopedConfigurationOptionType.LedgerDigestStorageEndpoint);
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                         {
                              return false;
                         }
                         // LEDGER_DIGEST_STORAGE_ENDPOINT accepts a quoted string or OFF. The
                         // string is stored in ThirtiethPart, while OFF is only consumed and
                         // leaves that part unset.
                         switch (GetLookAheadTokenKind())
                         {
                              case Parser.TSQL.Base.TokenId.StringLiteral:
                              {
                                   if (!ParseStringOperand(out QuotedStringLiteral storageEndpoint))
                                   {
                                        return false;
                                   }
                                   option.ThirtiethPart = storageEndpoint;
                                   break;
                              }
                              case Parser.TSQL.Base.TokenId.Off:
                              {
                                   Advance();
                                   break;
                              }
                              default:
                              {
                                   return false;
                              }
                         }
                         break;
                    }
                    // An option name this switch does not know fails the whole clause, even though
                    // FOR, SECONDARY and SET have already been consumed.
                    default:
                    {
                         return false;
                    }
               }
          }
          else if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Clear)
          {
               Advance();
               // CLEAR must be followed by PROCEDURE_CACHE; any other token fails the clause.
               if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Procedure_Cache))
               {
                    return false;
               }
               // The plan handle is optional and is read only when the next token is a hex integer
               // literal. Any other token ends the clause, so "CLEAR PROCEDURE_CACHE" alone
               // succeeds.
               if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.HexIntegerLiteral)
               {
                    if (!ParseStringLiteralToken(out NamedNode3 planHandle))
                    {
                         return false;
                    }
                    option.ThirtyFirstPart = planHandle;
               }
          }
          else
          {
               // A clause that starts with neither FOR, SET nor CLEAR is rejected.
               return false;
          }
          // Both successful shapes meet here, so the span always ends at the last token consumed
          // for the option value or plan handle.
          option.EndOffset = Token.EndOffset;
          return true;
     }
     /// <summary>
     /// Skips the keyword that starts the statement, then reads one object name as its only
     /// argument; there are no optional parts. A missing or invalid name makes it return false
     /// after the keyword has been consumed.
     /// </summary>
     private bool ParseItemNameStatement(out ArgumentStatement statement)
     {
          statement = new ArgumentStatement(LookAheadToken.TextRange);
          Advance();
          if (!ParseObjectNameToken(out SimpleName name))
          {
               return false;
          }
          statement.Argument = name;
          statement.EndOffset = Token.EndOffset;
          return true;
     }
     /// <summary>
     /// Parses an endpoint clause: a name, then optional AUTHORIZATION, STATE, AS TCP and FOR
     /// parts, which are accepted only in that fixed order and at most once each. The parts are
     /// tested one after another with no loop, so a part written after a later one is left
     /// unconsumed for the caller. A part whose keyword is present but whose contents are invalid
     /// fails the whole clause.
     /// </summary>
     private bool ParseEndpointStatement(out BulkLoadNode endpoint)
     {
          Parser.TSQL.Base.TokenId payloadKind;
          Parser.Base.Token startToken = LookAheadToken;
          endpoint = new BulkLoadNode(startToken.TextRange);
          Advance();
          if (!ParseObjectNameToken(out SimpleName endpointName))
          {
               return false;
          }
          // The endpoint name is stored as SourceNode, and an AUTHORIZATION owner, when present,
          // as TargetNode.
          endpoint.SourceNode = endpointName;
          if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Authorization)
          {
               Advance();
               if (!ParseObjectNameToken(out SimpleName owner))
               {
                    return false;
               }
               endpoint.TargetNode = owner;
          }
          if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.State)
          {
               Advance();
               if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
               {
                    return false;
               }
               // The STATE value must be a token marked in EndpointStateTokens. That membership
               // test is the only check on it before it is consumed.
               if (EndpointStateTokens[(int)LookAheadToken.Id] != 0)
               {
                    Advance();
               }
               else
               {
                    return false;
               }
          }
          if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.As)
          {
               Advance();
               // AS must be followed by TCP before the protocol option list is parsed; no other
               // transport keyword is accepted here.
               if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Tcp))
               {
                    return false;
               }
               // ParseEndpointProtocolOptions reads the option list that follows TCP, and its
               // result becomes the endpoint's Options.
               if (!ParseEndpointProtocolOptions(out QueryExpression3 protocolOptions))
               {
                    return false;
               }
               endpoint.Options = protocolOptions;
          }
          if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.For)
          {
               Advance();
               payloadKind = GetLookAheadTokenKind();
               // The payload kind after FOR selects which options parser runs. SERVICE_BROKER
               // options are stored in Credential and DATABASE_MIRRORING options in Errors.
               switch (payloadKind)
               {
                    case Parser.TSQL.Base.TokenId.Service_Broker:
                    {
                         Advance();
                         if (!ParseServiceBrokerOptions(out ListNode3 brokerOptions))
                         {
                              return false;
                         }
                         endpoint.Credential = brokerOptions;
                         break;
                    }
                    case Parser.TSQL.Base.TokenId.Database_Mirroring:
                    {
                         Advance();
                         if (!ParseDatabaseMirroringOptions(out ItemListNode14 mirroringOptions))
                         {
                              return false;
                         }
                         endpoint.Errors = mirroringOptions;
                         break;
                    }
                    default:
                    {
                         // TSQL is matched in the default branch and takes no options, so the FOR
                         // clause ends right after this keyword. Any other payload keyword fails.
                         if (payloadKind == Parser.TSQL.Base.TokenId.Tsql)
                         {
                              Advance();
                              break;
                         }
                         return false;
                    }
               }
          }
          endpoint.EndOffset = Token.EndOffset;
          return true;
     }
     /// <summary>
     /// Parses the external data source clause: the leading keyword, then SOURCE, the data source
     /// name, SET and a comma-separated list of one or more options. Each option gets its own node,
     /// added in source order to Values, and the same option may appear more than once because no
     /// duplicate check is made here.
     /// </summary>
     private bool ParseExternalDataSourceStatement(out ValuesStatement statement)
     {
          statement = new ValuesStatement(LookAheadToken.TextRange);
          Advance();
          // SOURCE must come right after the leading keyword; the leading keyword itself is
          // skipped without a check.
          if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Source))
          {
               return false;
          }
          if (!ParseObjectNameToken(out SimpleName dataSourceName))
          {
               return false;
          }
          statement.Target = dataSourceName;
          if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Set))
          {
               return false;
          }
          // At least one option is required after SET; an empty list fails at this first call.
          if (!ParseExternalDataSourceOption(out RangeNode2 firstOption))
          {
               return false;
          }
          statement.Values.Add(firstOption);
          // Each comma must be followed by another option, so a trailing comma fails instead of
          // ending the list.
          while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
          {
               Advance();
               if (!ParseExternalDataSourceOption(out RangeNode2 nextOption))
               {
                    return false;
               }
               statement.Values.Add(nextOption);
          }
          statement.EndOffset = Token.EndOffset;
          return true;
     }
     /// <summary>
     /// Parses one external data source option: LOCATION and RESOURCE_MANAGER_LOCATION take a
     /// quoted string, and CREDENTIAL takes an object name. Each option fills a different slot of
     /// the range node (Start, End or Target), so only the slot for the parsed option is set.
     /// </summary>
     private bool ParseExternalDataSourceOption(out RangeNode2 option)
     {
          option = new RangeNode2(LookAheadToken.TextRange);
          Parser.TSQL.Base.TokenId optionKind = GetLookAheadTokenKind();
          switch (optionKind)
          {
               case Parser.TSQL.Base.TokenId.Location:
               {
                    Advance();
                    if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                    {
                         return false;
                    }
                    if (!ParseStringOperand(out QuotedStringLiteral location))
                    {
                         return false;
                    }
                    option.Start = location;
                    break;
               }
               case Parser.TSQL.Base.TokenId.Resource_Manager_Location:
               {
                    Advance();
                    if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                    {
                         return false;
                    }
                    if (!ParseStringOperand(out QuotedStringLiteral managerLocation))
                    {
                         return false;
                    }
                    option.End = managerLocation;
                    break;
               }
               case Parser.TSQL.Base.TokenId.Credential:
               {
                    Advance();
                    if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
                    {
                         return false;
                    }
                    if (!ParseObjectNameToken(out SimpleName credential))
                    {
                         return false;
                    }
                    option.Target = credential;
                    break;
               }
               default:
               {
                    // An option keyword that is not recognised fails without consuming it, which
                    // makes the list loop in the caller return false as well.
                    return false;
               }
          }
          option.EndOffset = Token.EndOffset;
          return true;
     }
     /// <summary>
     /// Parses ALTER EXTERNAL LANGUAGE: the language name, an optional AUTHORIZATION owner, and
     /// then exactly one required action, SET, ADD or REMOVE PLATFORM. SET and ADD share
     /// ParseExternalLanguageFileClause but store its result in different properties (Version or
     /// Platform), and the action type is recorded so the two can be told apart. REMOVE must be
     /// followed by PLATFORM and a platform name.
     /// </summary>
     private bool ParseAlterExternalLanguageStatement(out AlterExternalLanguageStatement statement)
     {
          Parser.TSQL.Base.TokenId actionKind;
          Parser.Base.Token startToken = LookAheadToken;
          statement = new AlterExternalLanguageStatement(startToken.TextRange);
          Advance();
          if (!ParseObjectNameToken(out SimpleName languageName))
          {
               return false;
          }
          statement.LanguageName = languageName;
          if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Authorization)
          {
               Advance();
               if (!ParseObjectNameToken(out SimpleName owner))
               {
                    return false;
               }
               // The owner name is stored in Options when AUTHORIZATION is present; otherwise
               // Options is left unset.
               statement.Options = owner;
          }
          actionKind = GetLookAheadTokenKind();
          switch (actionKind)
          {
               case Parser.TSQL.Base.TokenId.Set:
               {
                    Advance();
                    // For SET and ADD the action type is recorded before the file clause is
                    // parsed, so it is already set even if the file clause then fails.
                    statement.SetExternalLanguageType(Parser.TSQL.Base.AlterExternalLanguageType.Set);
                    if (!ParseExternalLanguageFileClause(out ClauseNode setClause))
                    {
                         return false;
                    }
                    statement.Version = setClause;
                    break;
               }
               case Parser.TSQL.Base.TokenId.Add:
               {
                    Advance();
                    statement.SetExternalLanguageType(Parser.TSQL.Base.AlterExternalLanguageType.Add);
                    if (!ParseExternalLanguageFileClause(out ClauseNode addClause))
                    {
                         return false;
                    }
                    statement.Platform = addClause;
                    break;
               }
               case Parser.TSQL.Base.TokenId.Remove:
               {
                    Advance();
                    if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Platform))
                    {
                         return false;
                    }
                    // For REMOVE the action type is recorded only after PLATFORM has been
                    // consumed, so a REMOVE that lacks PLATFORM leaves no type.
                    statement.SetExternalLanguageType(Parser.TSQL.Base.AlterExternalLanguageType.RemovePlatform);
                    if (!ParseObjectNameToken(out SimpleName platform))
                    {
                         return false;
                    }
                    statement.Source = platform;
                    break;
               }
               default:
               {
                    // Any other token in the action position fails, so a statement made only of a
                    // name and an owner is rejected.
                    return false;
               }
          }
          AlterExternalLanguageStatement result = statement;
          // startToken is reused to hold the last consumed token, so from here on it no longer
          // refers to the token where the statement began.
          startToken = Token;
          result.EndOffset = startToken.EndOffset;
          return true;
     }
     /// <summary>
     /// Parses the pool clause: the leading keyword, POOL, a pool name or DEFAULT, and an optional
     /// WITH list in parentheses of one or more comma-separated resource pool parameters.
     /// Parameters are appended to Items in source order, and duplicates are not rejected here.
     /// </summary>
     private bool ParseWorkloadGroupStatement(out DropTableStatement statement)
     {
          statement = new DropTableStatement(LookAheadToken.TextRange);
          Advance();
          if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Pool))
          {
               return false;
          }
          // An identifier is tested first and becomes the pool Name. Only if that test fails is
          // DEFAULT accepted, in which case Name stays unset; any other token fails.
          if (AheadIsIdentifier())
          {
               if (!ParseObjectNameToken(out SimpleName poolName))
               {
                    return false;
               }
               statement.Name = poolName;
          }
          else
          {
               if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Default)
               {
                    if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Default))
                    {
                         return false;
                    }
               }
               else
               {
                    return false;
               }
          }
          if (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With)
          {
               Advance();
               // WITH must be followed by a left parenthesis, and the list inside must hold at
               // least one parameter.
               if (!TryConsumeToken(Parser.TSQL.Base.TokenId.OpenParen))
               {
                    return false;
               }
               if (!ParseResourcePoolParameter(out ResourcePoolItemNode2 firstItem))
               {
                    return false;
               }
               statement.Items.Add(firstItem);
               // The loop runs while commas follow, so a trailing comma before the closing
               // parenthesis fails in ParseResourcePoolParameter.
               while (GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Comma)
               {
                    Advance();
                    if (!ParseResourcePoolParameter(out ResourcePoolItemNode2 nextItem))
                    {
                         return false;
                    }
                    statement.Items.Add(nextItem);
               }
               // A missing right parenthesis fails the clause even when every parameter before it
               // was valid.
               if (!TryConsumeToken(Parser.TSQL.Base.TokenId.CloseParen))
               {
                    return false;
               }
          }
          statement.EndOffset = Token.EndOffset;
          return true;
     }
     /// <summary>
     /// Parses one full-text column option: LANGUAGE followed by a name, STATISTICAL_SEMANTICS
     /// alone, or TYPE COLUMN followed by a column name. Only one option is read per call, and the
     /// language name lands in Left while the type column lands in Right, so at most one side is
     /// set for any single option.
     /// </summary>
     private bool ParseLanguageOrTypeOption(out PairNode3 option)
     {
          Parser.TSQL.Base.TokenId optionKind;
          Parser.Base.Token startToken = LookAheadToken;
          option = new PairNode3(startToken.TextRange);
          optionKind = GetLookAheadTokenKind();
          switch (optionKind)
          {
               case Parser.TSQL.Base.TokenId.Language:
               {
                    Advance();
                    if (!ParseObjectNameToken(out SimpleName language))
                    {
                         return false;
                    }
                    option.Left = language;
                    break;
               }
               case Parser.TSQL.Base.TokenId.Statistical_Semantics:
               {
                    Advance();
                    // STATISTICAL_SEMANTICS has no operand and is only consumed, so the resulting
                    // node has neither side set.
                    break;
               }
               default:
               {
                    // TYPE is matched inside the default branch, and it must be followed by COLUMN
                    // and a name; every other token fails the option.
                    if (optionKind == Parser.TSQL.Base.TokenId.Type)
                    {
                         Advance();
                         if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Column))
                         {
                              return false;
                         }
                         if (!ParseObjectNameToken(out SimpleName typeColumn))
                         {
                              return false;
                         }
                         option.Right = typeColumn;
                         break;
                    }
                    return false;
               }
          }
          PairNode3 result = option;
          // As in the external language parser, startToken is reused to hold the last consumed
          // token before the end offset is taken.
          startToken = Token;
          result.EndOffset = startToken.EndOffset;
          return true;
     }
     /// <summary>
     /// Parses one security option in one of three shapes: a keyword sequence obtained from
     /// StringResolver followed by COLUMN and a column name; CERTIFICATE and a name; or a second
     /// resolved keyword sequence on its own. The column name goes to RightChild and the
     /// certificate name to LeftChild, and the last shape leaves both unset.
     /// </summary>
     private bool ParseSecurityOption(out PairedChildNode option)
     {
          option = new PairedChildNode(LookAheadToken.TextRange);
          // The keyword sequence is compared through LookAheadIs and then consumed through
          // ConsumeKeywords with the same resolved string, so the test and the consume always
          // agree on which words are expected.
          if (LookAheadIs(StringResolver.GetString(-322527940)))
          {
               if (!ConsumeKeywords(StringResolver.GetString(-322527940)))
               {
                    return false;
               }
               // After the resolved keywords, COLUMN is required before the column name.
               if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Column))
               {
                    return false;
               }
               if (!ParseObjectNameToken(out SimpleName columnName))
               {
                    return false;
               }
               option.RightChild = columnName;
          }
          else
          {
               // AheadIsTokenSequence is given only CERTIFICATE here, so this check tests a single
               // token ahead before it is consumed.
               if (AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Certificate))
               {
                    if (!TryConsumeToken(Parser.TSQL.Base.TokenId.Certificate))
                    {
                         return false;
                    }
                    if (!ParseObjectNameToken(out SimpleName name))
                    {
                         return false;
                    }
                    option.LeftChild = name;
               }
               else
               {
                    // The last shape is tried only after both others have failed. If its resolved
                    // keywords don't match either, the option fails without consuming anything.
                    if (LookAheadIs(StringResolver.GetString(-322649754)))
                    {
                         if (!ConsumeKeywords(StringResolver.GetString(-322649754)))
                         {
                              return false;
                         }
                    }
                    else
                    {
                         return false;
                    }
               }
          }
          // The end offset is set the same way for all three shapes, so the span always ends at
          // the final keyword or name consumed.
          option.EndOffset = Token.EndOffset;
          return true;
     }
}
