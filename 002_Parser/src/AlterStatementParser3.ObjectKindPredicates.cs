/*
 * Answers yes-or-no questions about the next token of the script, so a caller can pick a parse
 * path before committing to one. Every method reads the lookahead token's kind once through
 * GetLookAheadTokenKind and compares it with one fixed TokenId or a fixed set of them. A few
 * methods fall back to AheadIsIdentifier, AheadIsTokenSequence or a similar test when no listed
 * kind matches. The class holds no fields, and no check calls another check listed here, so the
 * checks can be called in any order and any number of times.
 */
using System;
using System.Collections.Generic;
using Parser.TSQL.Base;

#pragma warning disable 1591

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
	/// <summary>
	/// Returns true for the Current kind, or otherwise for anything AheadIsIdentifier accepts.
	/// Because || short-circuits, the identifier test runs only when the kind is not Current.
	/// </summary>
	private bool IsCurrentOrAlternate()
	{
		return GetLookAheadTokenKind() == TokenId.Current || AheadIsIdentifier();
	}

	/// <summary>
	/// Single-kind check that is true only for Audit. The many one-line checks below follow the
	/// same pattern and differ only in the TokenId they compare.
	/// </summary>
	private bool IsAuditKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Audit;
	}

	private bool IsCompatibilityKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Compatibility;
	}

	private bool IsEncryptionKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Encryption;
	}

	private bool IsConfigurationKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Configuration;
	}

	private bool IsCredentialKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Credential;
	}

	private bool IsDatabaseKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Database;
	}

	private bool IsEndpointKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Endpoint;
	}

	private bool IsEventKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Event;
	}

	private bool IsDataKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Data;
	}

	private bool IsLanguageKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Language;
	}

	private bool IsLibraryKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Library;
	}

	private bool IsResourceKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Resource;
	}

	private bool IsCatalogKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Catalog;
	}

	private bool IsIndexKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Index;
	}

	private bool IsStoplistKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Stoplist;
	}

	private bool IsFunctionKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Function;
	}

	/// <summary>
	/// Compares with the same kind as IsIndexKeyword, IsIndexDefinitionKeyword and
	/// IsIndexOptionKeyword, so all four give the same answer at any position. Editing the kind in
	/// one of them does not change the others.
	/// </summary>
	private bool IsIndexToken()
	{
		return GetLookAheadTokenKind() == TokenId.Index;
	}

	private bool IsLoginKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Login;
	}

	private bool IsMasterKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Master;
	}

	private bool IsMessageKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Message;
	}

	private bool IsFunctionToken()
	{
		return GetLookAheadTokenKind() == TokenId.Function;
	}

	private bool IsSchemeKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Scheme;
	}

	/// <summary>
	/// The two kinds are given as numeric casts, not enum names. The result is true for either
	/// value. If TokenId is renumbered, what this matches changes silently and no compile error
	/// appears.
	/// </summary>
	private bool IsFirstKeywordPair()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == (TokenId)183 || tokenid == (TokenId)184;
	}

	private bool IsQueueKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Queue;
	}

	private bool IsRemoteKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Remote;
	}

	private bool IsGovernorKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Governor;
	}

	private bool IsPoolKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Pool;
	}

	private bool IsRoleKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Role;
	}

	private bool IsRouteKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Route;
	}

	private bool IsSchemaKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Schema;
	}

	private bool IsSearchKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Search;
	}

	private bool IsSecurityKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Security;
	}

	/// <summary>
	/// True for Add, Alter or Drop. The if that returns true, followed by return false, gives the
	/// same result as returning the combined condition.
	/// </summary>
	private bool IsSchemaChangeKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		if (tokenid == TokenId.Add || tokenid == TokenId.Alter || tokenid == TokenId.Drop)
			return true;
		return false;
	}

	private bool IsSequenceKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Sequence;
	}

	/// <summary>
	/// Depends only on AheadIsIdentifier. IsSimpleKeywordMatch, IsStandaloneMatch, IsBareMatch,
	/// IsAliasMatch, IsUntypedMatch and IsAnyBaseMatch have the same body, so all seven agree at
	/// every position.
	/// </summary>
	private bool IsGenericKeywordMatch()
	{
		return AheadIsIdentifier();
	}

	/// <summary>
	/// Matches exactly five kinds: To, Where, With, Modify and Remove. It has no identifier
	/// fallback, so any other token, a plain name included, gives false.
	/// </summary>
	private bool IsClauseActionKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.To || tokenid == TokenId.Where || tokenid == TokenId.With || tokenid == TokenId.Modify || tokenid == TokenId.Remove;
	}

	/// <summary>
	/// Narrower than IsSchemaChangeKeyword. Alter gives false here but true there.
	/// </summary>
	private bool IsAddOrDropKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Add || tokenid == TokenId.Drop;
	}

	/// <summary>
	/// Compares with Configuration, the same kind as IsConfigurationKeyword, so the two always
	/// agree.
	/// </summary>
	private bool IsConfigScopeKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Configuration;
	}

	/// <summary>
	/// Role is also the only kind tested by IsRoleKeyword, IsRoleName and IsRoleTarget, so these
	/// four checks agree.
	/// </summary>
	private bool IsRoleToken()
	{
		return GetLookAheadTokenKind() == TokenId.Role;
	}

	private bool IsSimpleKeywordMatch()
	{
		return AheadIsIdentifier();
	}
	private bool IsSymmetricKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Symmetric;
	}

	private bool IsStandaloneMatch()
	{
		return AheadIsIdentifier();
	}
	/// <summary>
	/// The nine single-kind comparisons run first. The sequence tests are reached only if none of
	/// them matches, because || stops at the first true operand. Next comes a three-kind sequence
	/// given by number, then a one-kind sequence, and last AheadIsSpecialKeywordSequence. Example:
	/// with Null next, the method returns true and no sequence test runs.
	/// </summary>
	private bool IsColumnConstraintStart()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Collate || tokenid == TokenId.Identity || tokenid == TokenId.Not || tokenid == TokenId.Null || tokenid == TokenId.Rowguidcol || tokenid == TokenId.Encrypted || tokenid == TokenId.Filestream || tokenid == TokenId.Masked || tokenid == TokenId.Sparse || AheadIsTokenSequence((TokenId)87, (TokenId)13, (TokenId)104) || AheadIsTokenSequence((TokenId)104) || AheadIsSpecialKeywordSequence();
	}

	private bool IsBareMatch()
	{
		return AheadIsIdentifier();
	}
	/// <summary>
	/// Accepts seven kinds, Connection among them. Period and plain identifiers give false here,
	/// although IsTableConstraintOrPeriod below accepts both.
	/// </summary>
	private bool IsTableConstraintKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Check || tokenid == TokenId.Constraint || tokenid == TokenId.Default || tokenid == TokenId.Foreign || tokenid == TokenId.Primary || tokenid == TokenId.Unique || tokenid == TokenId.Connection;
	}

	/// <summary>
	/// Adds Period to the seven kinds of IsTableConstraintKeyword, then falls back to
	/// AheadIsIdentifier and then to AheadIsSpecialSuffix. Both calls run only when the kind is
	/// none of the eight listed. Example: with Period next, the result is true and neither call is
	/// made.
	/// </summary>
	private bool IsTableConstraintOrPeriod()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Check || tokenid == TokenId.Constraint || tokenid == TokenId.Default || tokenid == TokenId.Foreign || tokenid == TokenId.Primary || tokenid == TokenId.Unique || tokenid == TokenId.Connection || tokenid == TokenId.Period || AheadIsIdentifier() || AheadIsSpecialSuffix();
	}

	private bool IsTriggerKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Trigger;
	}

	private bool IsUserKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.User;
	}

	private bool IsViewKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.View;
	}

	private bool IsWorkloadKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Workload;
	}

	private bool IsXmlKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Xml;
	}

	/// <summary>
	/// Like the pair checks, this matches two kinds given as numeric casts, so renumbering TokenId
	/// changes what it accepts.
	/// </summary>
	private bool IsSecondRangePair()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == (TokenId)356 || tokenid == (TokenId)357;
	}

	private bool IsAsKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.As;
	}

	/// <summary>
	/// Tests membership in a set of twenty kinds with no identifier fallback. A token outside the
	/// set gives false even if it could name an object.
	/// </summary>
	private bool IsObjectTypeKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Database || tokenid == TokenId.Schema || tokenid == TokenId.Assembly || tokenid == TokenId.Asymmetric || tokenid == TokenId.Availability || tokenid == TokenId.Certificate || tokenid == TokenId.Contract || tokenid == TokenId.Endpoint || tokenid == TokenId.Fulltext || tokenid == TokenId.Message || tokenid == TokenId.Object || tokenid == TokenId.Remote || tokenid == TokenId.Role || tokenid == TokenId.Route || tokenid == TokenId.Search || tokenid == TokenId.Server || tokenid == TokenId.Service || tokenid == TokenId.Symmetric || tokenid == TokenId.Type || tokenid == TokenId.Xml;
	}

	private bool IsBackupKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Backup;
	}

	/// <summary>
	/// Go is also in the statement-start set, so whenever this is true, IsStatementStartKeyword is
	/// true too.
	/// </summary>
	private bool IsGoKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Go;
	}

	/// <summary>
	/// Returns true for any of the listed statement-leading kinds, which include LabelName,
	/// OpenParen and Semicolon. Because &amp;&amp; binds tighter than ||, the final operand is the
	/// sequence test ANDed with HasNoTrailingStatement. That pair is evaluated only when no listed
	/// kind matched, and HasNoTrailingStatement runs only if the sequence test succeeds. Example:
	/// with Select next, the method returns true during the kind comparisons, and neither call is
	/// made.
	/// </summary>
	private bool IsStatementStartKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		if (tokenid == TokenId.LabelName || tokenid == TokenId.OpenParen || tokenid == TokenId.Semicolon || tokenid == TokenId.Add || tokenid == TokenId.Alter || tokenid == TokenId.Backup || tokenid == TokenId.Begin || tokenid == TokenId.Break || tokenid == TokenId.Bulk || tokenid == TokenId.Checkpoint || tokenid == TokenId.Close || tokenid == TokenId.Commit || tokenid == TokenId.Continue || tokenid == TokenId.Create || tokenid == TokenId.Dbcc || tokenid == TokenId.Deallocate || tokenid == TokenId.Declare || tokenid == TokenId.Delete || tokenid == TokenId.Deny || tokenid == TokenId.Drop || tokenid == TokenId.End || tokenid == TokenId.Exec || tokenid == TokenId.Execute || tokenid == TokenId.Fetch || tokenid == TokenId.Goto || tokenid == TokenId.Grant || tokenid == TokenId.If || tokenid == TokenId.Insert || tokenid == TokenId.Kill || tokenid == TokenId.Merge || tokenid == TokenId.Open || tokenid == TokenId.Print || tokenid == TokenId.Raiserror || tokenid == TokenId.Reconfigure || tokenid == TokenId.Restore || tokenid == TokenId.Return || tokenid == TokenId.Revert || tokenid == TokenId.Revoke || tokenid == TokenId.Rollback || tokenid == TokenId.Save || tokenid == TokenId.Select || tokenid == TokenId.Set || tokenid == TokenId.Setuser || tokenid == TokenId.Shutdown || tokenid == TokenId.Tran || tokenid == TokenId.Transaction || tokenid == TokenId.Truncate || tokenid == TokenId.Update || tokenid == TokenId.Use || tokenid == TokenId.Waitfor || tokenid == TokenId.While || tokenid == TokenId.With || tokenid == TokenId.Atomic || tokenid == TokenId.Disable || tokenid == TokenId.Enable || tokenid == TokenId.Get || tokenid == TokenId.Go || tokenid == TokenId.Send || tokenid == TokenId.Throw || tokenid == TokenId.Try || AheadIsTokenSequence((TokenId)13) && HasNoTrailingStatement())
			return true;
		return false;
	}

	private bool IsConversationKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Conversation;
	}

	private bool IsDialogKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Dialog;
	}

	private bool IsDistributedKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Distributed;
	}

	/// <summary>
	/// Accepts After or Before and nothing else.
	/// </summary>
	private bool IsTriggerTimingKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.After || tokenid == TokenId.Before;
	}

	private bool IsBreakKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Break;
	}

	/// <summary>
	/// Compares five kinds, User among them, and only when none matches does it call
	/// AheadIsStatementKeyword. A User token therefore also makes IsUserKeyword and IsUserToken
	/// true.
	/// </summary>
	private bool IsSessionFunctionKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Current_Timestamp || tokenid == TokenId.Current_User || tokenid == TokenId.Session_User || tokenid == TokenId.System_User || tokenid == TokenId.User || AheadIsStatementKeyword();
	}

	private bool IsBulkKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Bulk;
	}

	private bool IsCastKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Cast;
	}

	private bool IsCharindexKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Charindex;
	}

	private bool IsCheckKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Check;
	}
	private bool IsCheckpointKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Checkpoint;
	}

	private bool IsCloseKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Close;
	}

	/// <summary>
	/// LocalVar, TempVar and Global are accepted first, then anything AheadIsIdentifier accepts.
	/// IsVariableOrBaseMatch is the same test without Global.
	/// </summary>
	private bool IsVariableKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.LocalVar || tokenid == TokenId.TempVar || tokenid == TokenId.Global || AheadIsIdentifier();
	}

	private bool IsMasterToken()
	{
		return GetLookAheadTokenKind() == TokenId.Master;
	}

	/// <summary>
	/// True for All or Symmetric. Only the Symmetric half overlaps IsSymmetricKeyword.
	/// </summary>
	private bool IsAllOrSymmetric()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.All || tokenid == TokenId.Symmetric;
	}

	/// <summary>
	/// Compared with IsTableConstraintKeyword, this check adds References and leaves out
	/// Connection. A Connection token gives false here.
	/// </summary>
	private bool IsKeyConstraintKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Check || tokenid == TokenId.Constraint || tokenid == TokenId.Default || tokenid == TokenId.Foreign || tokenid == TokenId.Primary || tokenid == TokenId.References || tokenid == TokenId.Unique;
	}

	private bool IsAliasMatch()
	{
		return AheadIsIdentifier();
	}

	/// <summary>
	/// Accepts only Foreign and References, a subset of the kinds IsKeyConstraintKeyword accepts.
	/// </summary>
	private bool IsForeignKeyKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Foreign || tokenid == TokenId.References;
	}

	private bool IsIndexDefinitionKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Index;
	}

	private bool IsUntypedMatch()
	{
		return AheadIsIdentifier();
	}

	private bool IsCommitKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Commit;
	}

	/// <summary>
	/// Matches six date-and-time kinds and has no fallback. Current_Timestamp is not in this set
	/// but is in IsSessionFunctionKeyword.
	/// </summary>
	private bool IsDateTimeFunctionKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Current_Timezone || tokenid == TokenId.Getdate || tokenid == TokenId.Getutcdate || tokenid == TokenId.Sysdatetime || tokenid == TokenId.Sysdatetimeoffset || tokenid == TokenId.Sysutcdatetime;
	}

	private bool IsContainsKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Contains;
	}

	private bool IsContainsTableKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Containstable;
	}

	private bool IsContinueKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Continue;
	}

	private bool IsConvertKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Convert;
	}

	private bool IsCreateKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Create;
	}

	private bool IsAggregateKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Aggregate;
	}

	private bool IsApplicationKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Application;
	}

	private bool IsAssemblyKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Assembly;
	}

	private bool IsAsymmetricKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Asymmetric;
	}

	private bool IsAvailabilityKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Availability;
	}

	private bool IsBrokerKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Broker;
	}

	private bool IsCertificateKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Certificate;
	}

	private bool IsEncryptionTypeKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Encryption;
	}

	/// <summary>
	/// One of four checks on Master, along with IsMasterKeyword, IsMasterToken and
	/// IsMasterNameKeyword. All four give the same answer.
	/// </summary>
	private bool IsMasterOptionKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Master;
	}

	private bool IsContractKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Contract;
	}

	private bool IsCredentialToken()
	{
		return GetLookAheadTokenKind() == TokenId.Credential;
	}

	private bool IsCryptographicKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Cryptographic;
	}

	/// <summary>
	/// Accepts the Dot, LocalVar, TempVar and Multiplication kinds before falling back to
	/// AheadIsIdentifier. The fallback is skipped when any of the four matches.
	/// </summary>
	private bool IsDesignatorOperatorMatch()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Dot || tokenid == TokenId.LocalVar || tokenid == TokenId.TempVar || tokenid == TokenId.Multiplication || AheadIsIdentifier();
	}

	private bool IsAuditToken()
	{
		return GetLookAheadTokenKind() == TokenId.Audit;
	}

	private bool IsEncryptionOptionKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Encryption;
	}

	private bool IsFilegroupKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Filegroup;
	}

	/// <summary>
	/// Compares with the OpenParen kind, which IsStatementStartKeyword also accepts.
	/// </summary>
	private bool IsOpenParenKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.OpenParen;
	}

	/// <summary>
	/// Matches ten option kinds and has no identifier fallback. Filestream is also in
	/// IsColumnConstraintStart, so one token can satisfy both checks.
	/// </summary>
	private bool IsDatabaseOptionKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Db_Chaining || tokenid == TokenId.Default_Fulltext_Language || tokenid == TokenId.Default_Language || tokenid == TokenId.Filestream || tokenid == TokenId.Ledger || tokenid == TokenId.Nested_Triggers || tokenid == TokenId.Persistent_Log_Buffer || tokenid == TokenId.Transform_Noise_Words || tokenid == TokenId.Trustworthy || tokenid == TokenId.Two_Digit_Year_Cutoff;
	}

	private bool IsDefaultKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Default;
	}

	private bool IsEndpointToken()
	{
		return GetLookAheadTokenKind() == TokenId.Endpoint;
	}

	private bool IsNotificationKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Notification;
	}

	private bool IsSessionKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Session;
	}

	private bool IsDataToken()
	{
		return GetLookAheadTokenKind() == TokenId.Data;
	}

	private bool IsFileKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.File;
	}

	private bool IsLanguageToken()
	{
		return GetLookAheadTokenKind() == TokenId.Language;
	}

	private bool IsLibraryToken()
	{
		return GetLookAheadTokenKind() == TokenId.Library;
	}

	private bool IsResourceToken()
	{
		return GetLookAheadTokenKind() == TokenId.Resource;
	}

	private bool IsTableKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Table;
	}

	private bool IsCatalogToken()
	{
		return GetLookAheadTokenKind() == TokenId.Catalog;
	}

	private bool IsIndexOptionKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Index;
	}

	private bool IsStoplistToken()
	{
		return GetLookAheadTokenKind() == TokenId.Stoplist;
	}

	private bool IsFunctionOptionKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Function;
	}

	/// <summary>
	/// Matches seven kinds. Primary and Unique are also in the constraint checks, so a caller that
	/// tests both kinds of check can get true from each for the same token.
	/// </summary>
	private bool IsIndexTypeKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Clustered || tokenid == TokenId.Index || tokenid == TokenId.Nonclustered || tokenid == TokenId.Primary || tokenid == TokenId.Unique || tokenid == TokenId.Columnstore || tokenid == TokenId.Spatial;
	}

	private bool IsLoginToken()
	{
		return GetLookAheadTokenKind() == TokenId.Login;
	}

	private bool IsMasterNameKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Master;
	}

	private bool IsMessageToken()
	{
		return GetLookAheadTokenKind() == TokenId.Message;
	}

	private bool IsFunctionName()
	{
		return GetLookAheadTokenKind() == TokenId.Function;
	}

	private bool IsSchemeToken()
	{
		return GetLookAheadTokenKind() == TokenId.Scheme;
	}

	/// <summary>
	/// Matches the same two numeric kinds as IsFirstKeywordPair, so the two always agree.
	/// </summary>
	private bool IsSecondKeywordPair()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == (TokenId)183 || tokenid == (TokenId)184;
	}

	private bool IsQueueToken()
	{
		return GetLookAheadTokenKind() == TokenId.Queue;
	}

	private bool IsRemoteToken()
	{
		return GetLookAheadTokenKind() == TokenId.Remote;
	}

	private bool IsResourceOptionKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Resource;
	}
	private bool IsRoleName()
	{
		return GetLookAheadTokenKind() == TokenId.Role;
	}

	private bool IsRouteToken()
	{
		return GetLookAheadTokenKind() == TokenId.Route;
	}

	private bool IsRuleKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Rule;
	}

	private bool IsSchemaToken()
	{
		return GetLookAheadTokenKind() == TokenId.Schema;
	}

	private bool IsSearchToken()
	{
		return GetLookAheadTokenKind() == TokenId.Search;
	}
	private bool IsSecurityToken()
	{
		return GetLookAheadTokenKind() == TokenId.Security;
	}

	private bool IsSelectiveKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Selective;
	}

	private bool IsSequenceToken()
	{
		return GetLookAheadTokenKind() == TokenId.Sequence;
	}

	private bool IsAnyBaseMatch()
	{
		return AheadIsIdentifier();
	}

	/// <summary>
	/// Add is also accepted by IsSchemaChangeKeyword, IsAddOrDropKeyword and
	/// IsStatementStartKeyword.
	/// </summary>
	private bool IsAddKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Add;
	}

	private bool IsRoleTarget()
	{
		return GetLookAheadTokenKind() == TokenId.Role;
	}

	private bool IsServiceKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Service;
	}
	private bool IsCreateToken()
	{
		return GetLookAheadTokenKind() == TokenId.Create;
	}

	private bool IsStatisticsKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Statistics;
	}

	private bool IsSymmetricToken()
	{
		return GetLookAheadTokenKind() == TokenId.Symmetric;
	}

	private bool IsSynonymKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Synonym;
	}

	private bool IsTableToken()
	{
		return GetLookAheadTokenKind() == TokenId.Table;
	}

	/// <summary>
	/// Has the same shape as IsTableConstraintOrPeriod, but Index takes the place of Default and
	/// Connection. With Default next, this check falls through to the identifier and suffix tests,
	/// while IsTableConstraintOrPeriod returns true at once.
	/// </summary>
	private bool IsIndexConstraintStart()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Check || tokenid == TokenId.Constraint || tokenid == TokenId.Foreign || tokenid == TokenId.Index || tokenid == TokenId.Primary || tokenid == TokenId.Unique || tokenid == TokenId.Period || AheadIsIdentifier() || AheadIsSpecialSuffix();
	}

	/// <summary>
	/// Accepts the six keyword kinds of IsIndexConstraintStart, without Period and without the two
	/// fallback calls.
	/// </summary>
	private bool IsConstraintOrIndexKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Check || tokenid == TokenId.Constraint || tokenid == TokenId.Foreign || tokenid == TokenId.Index || tokenid == TokenId.Primary || tokenid == TokenId.Unique;
	}

	private bool IsTriggerToken()
	{
		return GetLookAheadTokenKind() == TokenId.Trigger;
	}

	private bool IsTypeKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Type;
	}

	private bool IsUserToken()
	{
		return GetLookAheadTokenKind() == TokenId.User;
	}

	private bool IsViewToken()
	{
		return GetLookAheadTokenKind() == TokenId.View;
	}

	private bool IsWorkloadToken()
	{
		return GetLookAheadTokenKind() == TokenId.Workload;
	}

	/// <summary>
	/// True for Primary or Xml. An Xml token also satisfies IsXmlKeyword and IsXmlToken.
	/// </summary>
	private bool IsPrimaryOrXmlKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Primary || tokenid == TokenId.Xml;
	}

	private bool IsXmlToken()
	{
		return GetLookAheadTokenKind() == TokenId.Xml;
	}

	/// <summary>
	/// LocalVar or TempVar first, then AheadIsIdentifier. A Global token reaches the identifier
	/// test instead of returning true as it does in IsVariableKeyword.
	/// </summary>
	private bool IsVariableOrBaseMatch()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.LocalVar || tokenid == TokenId.TempVar || AheadIsIdentifier();
	}

	private bool IsCumeDistKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Cume_Dist;
	}

	/// <summary>
	/// Accepts Cursor, Insensitive or Scroll.
	/// </summary>
	private bool IsCursorOptionKeyword()
	{
		var tokenid = GetLookAheadTokenKind();
		return tokenid == TokenId.Cursor || tokenid == TokenId.Insensitive || tokenid == TokenId.Scroll;
	}

	/// <summary>
	/// Compares with the Data_Compression member, which is a different member from the Data
	/// compared in IsDataKeyword and IsDataToken.
	/// </summary>
	private bool IsDataCompressionKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Data_Compression;
	}

	/// <summary>
	/// Compares with the Data_Deletion member. It is a different member from both Data_Compression
	/// and Data.
	/// </summary>
	private bool IsDataDeletionKeyword()
	{
		return GetLookAheadTokenKind() == TokenId.Data_Deletion;
	}
}
