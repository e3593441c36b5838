/*
 * Parses the option and clause parts of ALTER-style administration statements by recursive descent
 * over a lookahead token stream. It covers database file spec items, ALTER DATABASE SCOPED
 * CONFIGURATION, endpoint definitions, external data sources and languages, resource pools, and
 * full-text column options. Every method has the same shape: it creates its node at the current
 * lookahead token's text range, checks the lookahead kind to pick a branch, and consumes tokens
 * with Advance or TryConsumeToken. Values are read through shared helpers such as
 * ParseIdentifier2, ParseStringLiteral and ParseOnOffOption, and on success the method sets
 * EndOffset from this.Token. Any unexpected token makes a method return false at once, leaving a
 * partly filled node in the out parameter and the stream wherever it stopped, so callers must
 * treat false as failure and not use the node.
 */
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
	/// <summary>
	/// Reads one file property of the form KEYWORD = value and records which property it was
	/// through SetItemType. Each branch stores its value in a property of its own: NEWNAME in
	/// Owner, FILENAME in Filegroup, SIZE in PhysicalName, an integer MAXSIZE in LogicalName and
	/// FILEGROWTH in NewName. A reader of the node must therefore switch on the item type to know
	/// where the value is.
	/// </summary>
	private bool ParseAlterDatabaseFileSpecItem(out DatabaseFileSpecNode resultOut)
	{
		// The node's range starts at the property keyword, because it is created before any token
		// is consumed.
		resultOut = new DatabaseFileSpecNode(LookAheadToken.TextRange);
		TokenId tempTokenId;
		
		tempTokenId = GetLookAheadTokenKind();
		
		switch(tempTokenId)
		{
			case TokenId.Newname:
			  	Advance();
			  	resultOut.SetItemType( AlterDatabaseFileSpecItemType.NewName );
			  	
			  	// Each valued branch consumes its keyword and then demands '='; a missing '='
			  	// fails the whole item.
			  	if(!TryConsumeToken(TokenId.Equality)){return false;}
			  	
			  	QuotedStringLiteral tempStringLiteral;
			  	if(!ParseStringLiteral(out tempStringLiteral)){return false;}
			  	
			  	resultOut.Owner = tempStringLiteral;
			  	
			  	break;
			case TokenId.Filename:
			  	Advance();
			  	resultOut.SetItemType( AlterDatabaseFileSpecItemType.Filename );
			  	
			  	if(!TryConsumeToken(TokenId.Equality)){return false;}
			  	
			  	QuotedStringLiteral tempStringLiteral2;
			  	if(!ParseStringLiteral(out tempStringLiteral2)){return false;}
			  	
			  	resultOut.Filegroup = tempStringLiteral2;
			  	
			  	break;
			case TokenId.Size:
			  	Advance();
			  	resultOut.SetItemType( AlterDatabaseFileSpecItemType.Size );
			  	
			  	if(!TryConsumeToken(TokenId.Equality)){return false;}
			  	
			  	NumericLiteral tempInteger;
			  	if(!ParseTokenValue(out tempInteger)){return false;}
			  	
			  	resultOut.PhysicalName = tempInteger;
			  	// MB is set before the optional unit, so a bare number such as SIZE = 10 keeps MB.
			  	// When a unit token follows, SetSize is called again and the unit returned by
			  	// ParseSizeUnit replaces MB.
			  	resultOut.SetSize( SizeUnit.MB );
			  	
			  	// SizeUnitTokens is a lookup table indexed by token id, where a nonzero entry
			  	// marks a unit token. Without this test, a following comma or closing parenthesis
			  	// would be handed to ParseSizeUnit and the item would fail.
			  	if(SizeUnitTokens[(int)LookAheadToken.Id] != 0)
			  	{
			  		SizeUnit tempSizeUnit;
			  		if(!ParseSizeUnit(out tempSizeUnit)){return false;}
			  	
			  		resultOut.SetSize( tempSizeUnit );
			  	}
			  	
			  	break;
			case TokenId.Maxsize:
			  	Advance();
			  	resultOut.SetItemType( AlterDatabaseFileSpecItemType.MaxSize );
			  	
			  	if(!TryConsumeToken(TokenId.Equality)){return false;}
			  	
			  	TokenId tempTokenId2;
			  	
			  	tempTokenId2 = GetLookAheadTokenKind();
			  	// MAXSIZE accepts either an integer with an optional unit, which defaults to MB as
			  	// SIZE does, or UNLIMITED. Any other token, such as a string or an expression,
			  	// fails the item.
			  	switch(tempTokenId2)
			  	{
			  		// There is no Advance here, because ParseTokenValue consumes the integer
			  		// itself.
			  		case TokenId.IntegerLiteral:
			  		  	NumericLiteral tempInteger2;
			  		  	if(!ParseTokenValue(out tempInteger2)){return false;}
			  		
			  		  	resultOut.LogicalName = tempInteger2;
			  		  	resultOut.SetMaxSize( SizeUnit.MB );
			  		
			  		  	if(SizeUnitTokens[(int)LookAheadToken.Id] != 0)
			  		  	{
			  		  		SizeUnit tempSizeUnit2;
			  		  		if(!ParseSizeUnit(out tempSizeUnit2)){return false;}
			  		
			  		  		resultOut.SetMaxSize( tempSizeUnit2 );
			  		  	}
			  		
			  		  	break;
			  		case TokenId.Unlimited:
			  		  	Advance();
			  		
			  		  	// UNLIMITED is recorded through SetOnline(true) and leaves LogicalName
			  		  	// unset, so that flag is how a reader tells the two MAXSIZE forms apart.
			  		  	resultOut.SetOnline( true );
			  		
			  		  	break;
			  		default:
			  		  	return false;
			  	}
			  	
			  	break;
			case TokenId.Filegrowth:
			  	Advance();
			  	resultOut.SetItemType( AlterDatabaseFileSpecItemType.FileGrowth );
			  	
			  	if(!TryConsumeToken(TokenId.Equality)){return false;}
			  	
			  	NumericLiteral tempInteger3;
			  	if(!ParseTokenValue(out tempInteger3)){return false;}
			  	
			  	resultOut.NewName = tempInteger3;
			  	resultOut.SetFileGrowth( SizeUnit.MB );
			  	
			  	// FileGrowthSuffixTokens gates whether any suffix is read at all. Within it, unit
			  	// tokens go to ParseSizeUnit and any other token must be a percent sign. For
			  	// example, FILEGROWTH = 10 % keeps the unit at MB and sets the flag through
			  	// SetOffline(true), while a number followed by a unit token replaces MB with that
			  	// unit.
			  	if(FileGrowthSuffixTokens[(int)LookAheadToken.Id] != 0)
			  	{
			  		if(SizeUnitTokens[(int)LookAheadToken.Id] != 0)
			  		{
			  			SizeUnit tempSizeUnit3;
			  			if(!ParseSizeUnit(out tempSizeUnit3)){return false;}
			  		
			  			resultOut.SetFileGrowth( tempSizeUnit3 );
			  		}
			  		else
			  		{
			  			TokenId tempTokenId3;
			  			
			  			tempTokenId3 = GetLookAheadTokenKind();
			  			if(tempTokenId3 == TokenId.PercentageSign) { }
			  			else {return false;}
			  			if(!TryConsumeToken(TokenId.PercentageSign)){return false;}
			  		
			  			resultOut.SetOffline( true );
			  		}
			  	}
			  	
			  	break;
			// OFFLINE takes no '=' and no value, and this branch makes no SetItemType call; the
			// keyword is marked only by SetDefault(true).
			case TokenId.Offline:
			  	Advance();
			  	
			  	resultOut.SetDefault( true );
			  	
			  	break;
			default:
			  	return false;
		}
		
		// EndOffset comes from this.Token after the branch's last consumed token, so the range
		// covers the value and any unit or percent suffix.
		resultOut.EndOffset = this.Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Parses the body of ALTER DATABASE SCOPED CONFIGURATION, which is either [FOR SECONDARY] SET
	/// option = value or CLEAR PROCEDURE_CACHE with an optional plan handle.
	/// </summary>
	private bool ParseAlterDatabaseScopedConfiguration(out AlterScopedConfigurationStatement resultOut)
	{
		resultOut = new AlterScopedConfigurationStatement(LookAheadToken.TextRange);
		
		// This Advance passes over the token the caller left as lookahead, before FOR, SET or
		// CLEAR is examined.
		Advance();
		TokenId tempTokenId;
		
		tempTokenId = GetLookAheadTokenKind();
		// FOR and SET both lead into the option list. FOR must be followed by SECONDARY and then
		// SET, so FOR SET, or SECONDARY without FOR, fails.
		if(tempTokenId == TokenId.For || tempTokenId == TokenId.Set)
		{
			if(GetLookAheadTokenKind() == TokenId.For)
			{
				Advance();
				if(!TryConsumeToken(TokenId.Secondary)){return false;}
			}
			
			if(!TryConsumeToken(TokenId.Set)){return false;}
			
			tempTokenId = GetLookAheadTokenKind();
			// Each option records its kind with SetOptionType and stores its value in its own
			// numbered Part property, so at most one Part is filled per statement. Readers must
			// switch on the option type to find the value, and an unknown option keyword falls to
			// the default and fails.
			switch(tempTokenId)
			{
				case TokenId.Maxdop:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.MaxDop );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	// MAXDOP takes any expression whose first token can start one, as judged by
				  	// the lookup table and the AheadIs helpers. For example, MAXDOP = 4 goes to
				  	// ParseBooleanExpression and lands in FirstPart; PRIMARY is tried only when
				  	// none of these tests match.
				  	if(ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
				  	{
				  		SqlExpression tempValue;
				  		if(!ParseBooleanExpression(out tempValue)){return false;}
				  	
				  		resultOut.FirstPart = tempValue;
				  	}
				  	else if(GetLookAheadTokenKind() == TokenId.Primary)
				  	{
				  		if(!TryConsumeToken(TokenId.Primary)){return false;}
				  	
				  		resultOut.FirstPart = SimpleName.ReadIdentifier(this);
				  	}
				  	else {return false;}
				  	
				  	break;
				case TokenId.Legacy_Cardinality_Estimation:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.LegacyCardinalityEstimation );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	TokenId tempTokenId2;
				  	
				  	tempTokenId2 = GetLookAheadTokenKind();
				  	// These options take ON or OFF through ParseOnOffOption, or take PRIMARY. The
				  	// PRIMARY form is consumed with no value stored, so the option's Part stays
				  	// unset and only the option type records the statement.
				  	if(tempTokenId2 == TokenId.Off || tempTokenId2 == TokenId.On)
				  	{
				  		OnOffOptionNode tempValue2;
				  		if(!ParseOnOffOption(out tempValue2)){return false;}
				  	
				  		resultOut.SixteenthPart = tempValue2;
				  	}
				  	else if(GetLookAheadTokenKind() == TokenId.Primary)
				  	{
				  		if(!TryConsumeToken(TokenId.Primary)){return false;}
				  	}
				  	else {return false;}
				  	
				  	break;
				case TokenId.Parameter_Sniffing:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.ParameterSniffing );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	TokenId tempTokenId3;
				  	
				  	tempTokenId3 = GetLookAheadTokenKind();
				  	if(tempTokenId3 == TokenId.Off || tempTokenId3 == TokenId.On)
				  	{
				  		OnOffOptionNode tempValue3;
				  		if(!ParseOnOffOption(out tempValue3)){return false;}
				  	
				  		resultOut.TwentyThirdPart = tempValue3;
				  	}
				  	else if(GetLookAheadTokenKind() == TokenId.Primary)
				  	{
				  		if(!TryConsumeToken(TokenId.Primary)){return false;}
				  	}
				  	else {return false;}
				  	
				  	break;
				case TokenId.Query_Optimizer_Hotfixes:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.QueryOptimizerHotfixes );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	TokenId tempTokenId4;
				  	
				  	tempTokenId4 = GetLookAheadTokenKind();
				  	if(tempTokenId4 == TokenId.Off || tempTokenId4 == TokenId.On)
				  	{
				  		OnOffOptionNode tempValue4;
				  		if(!ParseOnOffOption(out tempValue4)){return false;}
				  	
				  		resultOut.TwentyFourthPart = tempValue4;
				  	}
				  	else if(GetLookAheadTokenKind() == TokenId.Primary)
				  	{
				  		if(!TryConsumeToken(TokenId.Primary)){return false;}
				  	}
				  	else {return false;}
				  	
				  	break;
				case TokenId.Identity_Cache:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.IdentityCache );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	// From here on, most options take only ON or OFF with no PRIMARY alternative;
				  	// ParseOnOffOption both checks and consumes the token.
				  	OnOffOptionNode tempValue5;
				  	if(!ParseOnOffOption(out tempValue5)){return false;}
				  	
				  	resultOut.TwelfthPart = tempValue5;
				  	
				  	break;
				case TokenId.Interleaved_Execution_Tvf:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.InterleavedExecutionTvf );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue6;
				  	if(!ParseOnOffOption(out tempValue6)){return false;}
				  	
				  	resultOut.ThirteenthPart = tempValue6;
				  	
				  	break;
				case TokenId.Batch_Mode_Memory_Grant_Feedback:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.BatchModeMemoryGrantFeedback );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue7;
				  	if(!ParseOnOffOption(out tempValue7)){return false;}
				  	
				  	resultOut.SixthPart = tempValue7;
				  	
				  	break;
				case TokenId.Batch_Mode_Adaptive_Joins:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.BatchModeAdaptiveJoins );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue8;
				  	if(!ParseOnOffOption(out tempValue8)){return false;}
				  	
				  	resultOut.FifthPart = tempValue8;
				  	
				  	break;
				case TokenId.Tsql_Scalar_Udf_Inlining:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.TsqlScalarUdfInlining );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue9;
				  	if(!ParseOnOffOption(out tempValue9)){return false;}
				  	
				  	resultOut.TwentySixthPart = tempValue9;
				  	
				  	break;
				case TokenId.Elevate_Online:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.ElevateOnline );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	// ELEVATE_ONLINE and ELEVATE_RESUMABLE take one of three keywords rather than
				  	// ON or OFF, and they reuse tempTokenId because the outer switch has already
				  	// dispatched. ONLINE writes SetElevateType and RESUMABLE writes
				  	// SetElevateTypeSecondary, so the two options are kept apart on the same node
				  	// type.
				  	tempTokenId = GetLookAheadTokenKind();
				  	switch(tempTokenId)
				  	{
				  		case TokenId.Off:
				  		  	Advance();
				  		
				  		  	resultOut.SetElevateType( ScopedConfigurationElevateType.Off );
				  		
				  		  	break;
				  		case TokenId.When_Supported:
				  		  	Advance();
				  		
				  		  	resultOut.SetElevateType( ScopedConfigurationElevateType.WhenSupported );
				  		
				  		  	break;
				  		case TokenId.Fail_Unsupported:
				  		  	Advance();
				  		
				  		  	resultOut.SetElevateType( ScopedConfigurationElevateType.FailUnsupported );
				  		
				  		  	break;
				  		default:
				  		  	return false;
				  	}
				  	
				  	break;
				case TokenId.Elevate_Resumable:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.ElevateResumable );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	tempTokenId = GetLookAheadTokenKind();
				  	switch(tempTokenId)
				  	{
				  		case TokenId.Off:
				  		  	Advance();
				  		
				  		  	resultOut.SetElevateTypeSecondary( ScopedConfigurationElevateType.Off );
				  		
				  		  	break;
				  		case TokenId.When_Supported:
				  		  	Advance();
				  		
				  		  	resultOut.SetElevateTypeSecondary( ScopedConfigurationElevateType.WhenSupported );
				  		
				  		  	break;
				  		case TokenId.Fail_Unsupported:
				  		  	Advance();
				  		
				  		  	resultOut.SetElevateTypeSecondary( ScopedConfigurationElevateType.FailUnsupported );
				  		
				  		  	break;
				  		default:
				  		  	return false;
				  	}
				  	
				  	break;
				case TokenId.Optimize_For_Ad_Hoc_Workloads:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.OptimizeForAdHocWorkloads );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue10;
				  	if(!ParseOnOffOption(out tempValue10)){return false;}
				  	
				  	resultOut.TwentyFirstPart = tempValue10;
				  	
				  	break;
				case TokenId.Xtp_Procedure_Execution_Statistics:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.XtpProcedureExecutionStatistics );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue11;
				  	if(!ParseOnOffOption(out tempValue11)){return false;}
				  	
				  	resultOut.TwentyEighthPart = tempValue11;
				  	
				  	break;
				case TokenId.Xtp_Query_Execution_Statistics:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.XtpQueryExecutionStatistics );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue12;
				  	if(!ParseOnOffOption(out tempValue12)){return false;}
				  	
				  	resultOut.TwentyNinthPart = tempValue12;
				  	
				  	break;
				case TokenId.Row_Mode_Memory_Grant_Feedback:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.RowModeMemoryGrantFeedback );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue13;
				  	if(!ParseOnOffOption(out tempValue13)){return false;}
				  	
				  	resultOut.TwentyFifthPart = tempValue13;
				  	
				  	break;
				case TokenId.Memory_Grant_Feedback_Percentile:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.MemoryGrantFeedbackPercentile );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue14;
				  	if(!ParseOnOffOption(out tempValue14)){return false;}
				  	
				  	resultOut.EighteenthPart = tempValue14;
				  	
				  	break;
				case TokenId.Memory_Grant_Feedback_Persistence:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.MemoryGrantFeedbackPersistence );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue15;
				  	if(!ParseOnOffOption(out tempValue15)){return false;}
				  	
				  	resultOut.NineteenthPart = tempValue15;
				  	
				  	break;
				case TokenId.Batch_Mode_On_Rowstore:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.BatchModeOnRowstore );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue16;
				  	if(!ParseOnOffOption(out tempValue16)){return false;}
				  	
				  	resultOut.SeventhPart = tempValue16;
				  	
				  	break;
				case TokenId.Deferred_Compilation_Tv:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.DeferredCompilationTv );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue17;
				  	if(!ParseOnOffOption(out tempValue17)){return false;}
				  	
				  	resultOut.EighthPart = tempValue17;
				  	
				  	break;
				case TokenId.Accelerated_Plan_Forcing:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.AcceleratedPlanForcing );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue18;
				  	if(!ParseOnOffOption(out tempValue18)){return false;}
				  	
				  	resultOut.ThirdPart = tempValue18;
				  	
				  	break;
				case TokenId.Global_Temporary_Table_Auto_Drop:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.GlobalTemporaryTableAutoDrop );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue19;
				  	if(!ParseOnOffOption(out tempValue19)){return false;}
				  	
				  	resultOut.EleventhPart = tempValue19;
				  	
				  	break;
				case TokenId.Lightweight_Query_Profiling:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.LightweightQueryProfiling );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue20;
				  	if(!ParseOnOffOption(out tempValue20)){return false;}
				  	
				  	resultOut.SeventeenthPart = tempValue20;
				  	
				  	break;
				case TokenId.Verbose_Truncation_Warnings:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.VerboseTruncationWarnings );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue21;
				  	if(!ParseOnOffOption(out tempValue21)){return false;}
				  	
				  	resultOut.TwentySeventhPart = tempValue21;
				  	
				  	break;
				case TokenId.Last_Query_Plan_Stats:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.LastQueryPlanStats );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue22;
				  	if(!ParseOnOffOption(out tempValue22)){return false;}
				  	
				  	resultOut.FifteenthPart = tempValue22;
				  	
				  	break;
				case TokenId.Paused_Resumable_Index_Abort_Duration_Minutes:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.PausedResumableIndexAbortDurationMinutes );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	SqlExpression tempValue23;
				  	// This option takes a general expression with no PRIMARY form and no lookahead
				  	// test, so a token that cannot start an expression fails inside
				  	// ParseBooleanExpression.
				  	if(!ParseBooleanExpression(out tempValue23)){return false;}
				  	
				  	resultOut.SecondPart = tempValue23;
				  	
				  	break;
				case TokenId.Isolate_Security_Policy_Cardinality:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.IsolateSecurityPolicyCardinality );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue24;
				  	if(!ParseOnOffOption(out tempValue24)){return false;}
				  	
				  	resultOut.FourteenthPart = tempValue24;
				  	
				  	break;
				case TokenId.Exec_Query_Stats_For_Scalar_Functions:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.ExecQueryStatsForScalarFunctions );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue25;
				  	if(!ParseOnOffOption(out tempValue25)){return false;}
				  	
				  	resultOut.TenthPart = tempValue25;
				  	
				  	break;
				case TokenId.Async_Stats_Update_Wait_At_Low_Priority:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.AsyncStatsUpdateWaitAtLowPriority );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue26;
				  	if(!ParseOnOffOption(out tempValue26)){return false;}
				  	
				  	resultOut.FourthPart = tempValue26;
				  	
				  	break;
				case TokenId.Optimized_Plan_Forcing:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.OptimizedPlanForcing );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue27;
				  	if(!ParseOnOffOption(out tempValue27)){return false;}
				  	
				  	resultOut.TwentiethPart = tempValue27;
				  	
				  	break;
				case TokenId.Dop_Feedback:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.DopFeedback );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue28;
				  	if(!ParseOnOffOption(out tempValue28)){return false;}
				  	
				  	resultOut.NinthPart = tempValue28;
				  	
				  	break;
				case TokenId.Parameter_Sensitive_Plan_Optimization:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.ParameterSensitivePlanOptimization );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	OnOffOptionNode tempValue29;
				  	if(!ParseOnOffOption(out tempValue29)){return false;}
				  	
				  	resultOut.TwentySecondPart = tempValue29;
				  	
				  	break;
				case TokenId.Ledger_Digest_Storage_Endpoint:
				  	Advance();
				  	resultOut.SetOptionType( ScopedConfigurationOptionType.LedgerDigestStorageEndpoint );
				  	
				  	if(!TryConsumeToken(TokenId.Equality)){return false;}
				  	
				  	tempTokenId = GetLookAheadTokenKind();
				  	// LEDGER_DIGEST_STORAGE_ENDPOINT takes either a string literal, which is
				  	// stored in ThirtiethPart, or OFF, which is consumed and leaves that Part
				  	// unset.
				  	switch(tempTokenId)
				  	{
				  		case TokenId.StringLiteral:
				  		  	QuotedStringLiteral tempStringLiteral;
				  		  	if(!ParseStringLiteral(out tempStringLiteral)){return false;}
				  		
				  		  	resultOut.ThirtiethPart = tempStringLiteral;
				  		
				  		  	break;
				  		case TokenId.Off:
				  		  	Advance();
				  		
				  		  	break;
				  		default:
				  		  	return false;
				  	}
				  	
				  	break;
				default:
				  	return false;
			}
		}
		else if(GetLookAheadTokenKind() == TokenId.Clear)
		{
			// CLEAR must be followed by PROCEDURE_CACHE. The plan handle is read only when the
			// next token is a hex integer literal, so CLEAR PROCEDURE_CACHE on its own succeeds
			// with ThirtyFirstPart unset.
			Advance();
			if(!TryConsumeToken(TokenId.Procedure_Cache)){return false;}
			if(GetLookAheadTokenKind() == TokenId.HexIntegerLiteral)
			{
				NamedNode3 tempPlanHandle;
				if(!ParseTextLiteral(out tempPlanHandle)){return false;}
			
				resultOut.ThirtyFirstPart = tempPlanHandle;
			}
		}
		else {return false;}
		
		// Both the SET path and the CLEAR path reach this line, and the range ends at the last
		// token either path consumed.
		resultOut.EndOffset = this.Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Consumes the introducing keyword without checking its kind, then requires exactly one
	/// identifier for Argument. The caller must already have confirmed the keyword.
	/// </summary>
	private bool ParseAlterDatabaseScopedCredential(out ArgumentStatement resultOut)
	{
		resultOut = new ArgumentStatement(LookAheadToken.TextRange);
		
		Advance();
		SimpleName tempServerName;
		if(!ParseIdentifier2(out tempServerName)){return false;}
		
		resultOut.Argument = tempServerName;
		
		resultOut.EndOffset = this.Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Parses an endpoint-style definition: a leading keyword that is skipped unchecked, then a
	/// name, then optional clauses. The clauses are tried once each and only in this order:
	/// AUTHORIZATION owner, STATE = state, AS TCP protocol options, FOR payload. A clause written
	/// out of this order is left unconsumed for the caller.
	/// </summary>
	private bool ParseAlterEndpoint(out BulkLoadNode resultOut)
	{
		TokenId tempTokenId;
		resultOut = new BulkLoadNode(LookAheadToken.TextRange);
		Advance();
		
		SimpleName tempName;
		if(!ParseIdentifier2(out tempName)){return false;}
		
		resultOut.SourceNode = tempName;
		
		if(GetLookAheadTokenKind() == TokenId.Authorization)
		{
			Advance();
			
			SimpleName tempOwner;
			if(!ParseIdentifier2(out tempOwner)){return false;}
			
			resultOut.TargetNode = tempOwner;
		}
		
		if(GetLookAheadTokenKind() == TokenId.State)
		{
			Advance();
			if(!TryConsumeToken(TokenId.Equality)){return false;}
			
			// EndpointStateTokens is a lookup table indexed by token id. The state keyword is only
			// checked for membership and consumed, and no node property receives it.
			if(EndpointStateTokens[(int)LookAheadToken.Id] != 0)
			{
				Advance();
			}
			else {return false;}
		}
		
		if(GetLookAheadTokenKind() == TokenId.As)
		{
			Advance();
			// Only TCP is accepted after AS, and ParseProtocolOptions then reads the option list
			// into Options.
			if(!TryConsumeToken(TokenId.Tcp)){return false;}
			
			QueryExpression3 tempProtocolOptions;
			if(!ParseProtocolOptions(out tempProtocolOptions)){return false;}
			
			resultOut.Options = tempProtocolOptions;
		}
		
		if(GetLookAheadTokenKind() == TokenId.For)
		{
			Advance();
			
			tempTokenId = GetLookAheadTokenKind();
			// FOR selects the payload. SERVICE_BROKER options go to Credential, DATABASE_MIRRORING
			// options go to Errors, and TSQL is consumed with nothing stored; any other token
			// fails.
			switch(tempTokenId)
			{
				case TokenId.Service_Broker:
				  	Advance();
				  	
				  	ListNode3 tempServiceBrokerOptions;
				  	if(!ParseServiceBrokerOptions(out tempServiceBrokerOptions)){return false;}
				  	
				  	resultOut.Credential = tempServiceBrokerOptions;
				  	
				  	break;
				case TokenId.Database_Mirroring:
				  	Advance();
				  	
				  	ItemListNode14 tempMirroringOptions;
				  	if(!ParseDatabaseMirroringOptions(out tempMirroringOptions)){return false;}
				  	
				  	resultOut.Errors = tempMirroringOptions;
				  	
				  	break;
				case TokenId.Tsql:
				  	Advance();
				  	
				  	break;
				default:
				  	return false;
			}
		}
		
		resultOut.EndOffset = this.Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Skips the leading keyword, then requires SOURCE, the data source name and SET. It then reads
	/// a comma-separated list of at least one option into Values, in source order.
	/// </summary>
	private bool ParseExternalDataSourceStatement(out ValuesStatement resultOut)
	{
		resultOut = new ValuesStatement(LookAheadToken.TextRange);
		Advance();
		if(!TryConsumeToken(TokenId.Source)){return false;}
		
		SimpleName tempDataSourceName;
		if(!ParseIdentifier2(out tempDataSourceName)){return false;}
		
		resultOut.Target = tempDataSourceName;
		
		if(!TryConsumeToken(TokenId.Set)){return false;}
		
		RangeNode2 tempOption;
		if(!ParseExternalDataSourceOption(out tempOption)){return false;}
		
		resultOut.Values.Add(tempOption);
		// The loop runs while a comma follows. A trailing comma makes the next
		// ParseExternalDataSourceOption fail, and repeated option keywords are all added without
		// any check.
		while(GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			RangeNode2 tempOption2;
			if(!ParseExternalDataSourceOption(out tempOption2)){return false;}
			
			resultOut.Values.Add(tempOption2);
		}
		
		resultOut.EndOffset = this.Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Each option fills one property of RangeNode2: LOCATION goes to Start,
	/// RESOURCE_MANAGER_LOCATION to End and CREDENTIAL to Target. The other two properties stay
	/// unset, so the filled property shows which option was read.
	/// </summary>
	private bool ParseExternalDataSourceOption(out RangeNode2 resultOut)
	{
		resultOut = new RangeNode2(LookAheadToken.TextRange);
		TokenId tempTokenId;
		
		tempTokenId = GetLookAheadTokenKind();
		
		switch(tempTokenId)
		{
			case TokenId.Location:
			  	Advance();
			  	if(!TryConsumeToken(TokenId.Equality)){return false;}
			  	
			  	QuotedStringLiteral tempLocation;
			  	if(!ParseStringLiteral(out tempLocation)){return false;}
			  	
			  	resultOut.Start = tempLocation;
			  	
			  	break;
			case TokenId.Resource_Manager_Location:
			  	Advance();
			  	if(!TryConsumeToken(TokenId.Equality)){return false;}
			  	
			  	QuotedStringLiteral tempManagerLocation;
			  	if(!ParseStringLiteral(out tempManagerLocation)){return false;}
			  	
			  	resultOut.End = tempManagerLocation;
			  	
			  	break;
			case TokenId.Credential:
			  	Advance();
			  	if(!TryConsumeToken(TokenId.Equality)){return false;}
			  	
			  	SimpleName tempCredential;
			  	if(!ParseIdentifier2(out tempCredential)){return false;}
			  	
			  	resultOut.Target = tempCredential;
			  	
			  	break;
			default:
			  	return false;
		}
		
		resultOut.EndOffset = this.Token.EndOffset;
		return true;
	}
	private bool ParseAlterExternalLanguage(out AlterExternalLanguageStatement resultOut)
	{
		TokenId tempTokenId;
		resultOut = new AlterExternalLanguageStatement(LookAheadToken.TextRange);
		Advance();
		
		SimpleName tempLanguage;
		if(!ParseIdentifier2(out tempLanguage)){return false;}
		
		resultOut.LanguageName = tempLanguage;
		
		if(GetLookAheadTokenKind() == TokenId.Authorization)
		{
			Advance();
		
			SimpleName tempNewOwner;
			if(!ParseIdentifier2(out tempNewOwner)){return false;}
		
			// The new owner's name is kept in Options.
			resultOut.Options = tempNewOwner;
		}
		
		tempTokenId = GetLookAheadTokenKind();
		// Exactly one action must follow, otherwise the default fails the statement. SET and ADD
		// both read a file spec with ParseExternalLanguageFileSpec but store it in Version and
		// Platform respectively, and SetExternalLanguageType records which action applied.
		switch(tempTokenId)
		{
			case TokenId.Set:
			  	Advance();
			
			  	resultOut.SetExternalLanguageType(AlterExternalLanguageType.Set);
			
			  	ClauseNode tempSetFile;
			  	if(!ParseExternalLanguageFileSpec(out tempSetFile)){return false;}
			
			  	resultOut.Version = tempSetFile;
			
			  	break;
			case TokenId.Add:
			  	Advance();
			
			  	resultOut.SetExternalLanguageType(AlterExternalLanguageType.Add);
			
			  	ClauseNode tempAddFile;
			  	if(!ParseExternalLanguageFileSpec(out tempAddFile)){return false;}
			
			  	resultOut.Platform = tempAddFile;
			
			  	break;
			case TokenId.Remove:
			  	Advance();
			  	// REMOVE must be followed by PLATFORM and then a platform name, which goes to
			  	// Source.
			  	if(!TryConsumeToken(TokenId.Platform)){return false;}
			
			  	resultOut.SetExternalLanguageType(AlterExternalLanguageType.RemovePlatform);
			
			  	SimpleName tempRemoveTarget;
			  	if(!ParseIdentifier2(out tempRemoveTarget)){return false;}
			
			  	resultOut.Source = tempRemoveTarget;
			
			  	break;
			default:
			  	return false;
		}
		
		resultOut.EndOffset = this.Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Skips the leading keyword, requires POOL, then takes either a pool name or DEFAULT. DEFAULT
	/// is consumed without setting Name, so an unset Name marks the default pool.
	/// </summary>
	private bool ParseAlterExternalResourcePool(out DropTableStatement resultOut)
	{
		resultOut = new DropTableStatement(LookAheadToken.TextRange);
		Advance();
		if(!TryConsumeToken(TokenId.Pool)){return false;}
		
		if(AheadIsIdentifier())
		{
			SimpleName tempName;
			if(!ParseIdentifier2(out tempName)){return false;}
		
			resultOut.Name = tempName;
		}
		else if(GetLookAheadTokenKind() == TokenId.Default)
		{
			if(!TryConsumeToken(TokenId.Default)){return false;}
		}
		else {return false;}
		
		// The WITH clause is optional. Once WITH is seen, it requires an opening parenthesis, at
		// least one option read by ParseResourcePoolOption and appended to Items, and a closing
		// parenthesis.
		if(GetLookAheadTokenKind() == TokenId.With)
		{
			Advance();
			if(!TryConsumeToken(TokenId.OpenParen)){return false;}
			
			ResourcePoolItemNode2 tempOptions;
			if(!ParseResourcePoolOption(out tempOptions)){return false;}
			
			resultOut.Items.Add(tempOptions);
			while(GetLookAheadTokenKind() == TokenId.Comma)
			{
				Advance();
				ResourcePoolItemNode2 tempOptions2;
				if(!ParseResourcePoolOption(out tempOptions2)){return false;}
				
				resultOut.Items.Add(tempOptions2);
			}
			if(!TryConsumeToken(TokenId.CloseParen)){return false;}
		}
		
		resultOut.EndOffset = this.Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads one full-text column option per call: LANGUAGE name sets Left, TYPE COLUMN name sets
	/// Right, and STATISTICAL_SEMANTICS is consumed with neither side set.
	/// </summary>
	private bool ParseLanguageOrTypeClause(out PairNode3 resultOut)
	{
		resultOut = new PairNode3(LookAheadToken.TextRange);
		TokenId tempTokenId;
		
		tempTokenId = GetLookAheadTokenKind();
		
		switch(tempTokenId)
		{
			case TokenId.Language:
			  	Advance();
			  	
			  	SimpleName tempLanguage;
			  	if(!ParseIdentifier2(out tempLanguage)){return false;}
			  	
			  	resultOut.Left = tempLanguage;
			  	
			  	break;
			case TokenId.Statistical_Semantics:
			  	Advance();
			  	
			  	break;
			case TokenId.Type:
			  	Advance();
			  	if(!TryConsumeToken(TokenId.Column)){return false;}
			  	
			  	SimpleName tempTypeColumn;
			  	if(!ParseIdentifier2(out tempTypeColumn)){return false;}
			  	
			  	resultOut.Right = tempTypeColumn;
			  	
			  	break;
			default:
			  	return false;
		}
		
		resultOut.EndOffset = this.Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Tests three forms in order: the first resolved keyword followed by COLUMN and a name, which
	/// fills RightChild; LANGUAGE and a name, which fills LeftChild; or the second resolved keyword
	/// alone. LookAheadIs only checks the token, and ExpectKeyword then consumes that same keyword.
	/// A token that matches none of the forms reaches the final else and fails.
	/// </summary>
	private bool ParseProviderOption(out PairedChildNode resultOut)
	{
		resultOut = new PairedChildNode(LookAheadToken.TextRange);
		
		if(LookAheadIs(StringResolver.GetString(-322527940)))
		{
			if(!ConsumeKeywords(StringResolver.GetString(-322527940))){return false;}
			if(!TryConsumeToken(TokenId.Column)){return false;}
			
			SimpleName tempColumn;
			if(!ParseIdentifier2(out tempColumn)){return false;}
			
			resultOut.RightChild = tempColumn;
		}
		else if(AheadIsTokenSequence(TokenId.Language))
		{
			// AheadIsTokenSequence, given a single token id, acts as a plain lookahead check, so
			// LANGUAGE has already been seen here.
			if(!TryConsumeToken(TokenId.Language)){return false;}
			
			SimpleName tempLanguage;
			if(!ParseIdentifier2(out tempLanguage)){return false;}
			
			resultOut.LeftChild = tempLanguage;
		}
		else if(LookAheadIs(StringResolver.GetString(-322649754)))
		{
			// This form stores nothing, so both children stay unset and only the node's range
			// records it.
			if(!ConsumeKeywords(StringResolver.GetString(-322649754))){return false;}
		}
		else {return false;}
		
		resultOut.EndOffset = this.Token.EndOffset;
		return true;
	}
}
