using Parser.TSQL.Base;

/// <summary>
/// Lookahead predicates used by the ALTER/CREATE statement productions to decide
/// which alternative applies, based on the kind of the upcoming token.
/// </summary>
internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    /// <summary>Returns true if the upcoming token is CURRENT or an identifier.</summary>
    bool IsCurrentOrIdentifier() => GetLookAheadTokenKind() == TokenId.Current || AheadIsIdentifier();

    /// <summary>Returns true if the upcoming token is AUDIT.</summary>
    bool IsAuditToken() => GetLookAheadTokenKind() == TokenId.Audit;

    /// <summary>Returns true if the upcoming token is COMPATIBILITY.</summary>
    bool IsCompatibilityToken() => GetLookAheadTokenKind() == TokenId.Compatibility;

    /// <summary>Returns true if the upcoming token is ENCRYPTION.</summary>
    bool IsEncryptionToken() => GetLookAheadTokenKind() == TokenId.Encryption;

    /// <summary>Returns true if the upcoming token is CONFIGURATION.</summary>
    bool IsConfigurationToken() => GetLookAheadTokenKind() == TokenId.Configuration;

    /// <summary>Returns true if the upcoming token is CREDENTIAL.</summary>
    bool IsCredentialToken() => GetLookAheadTokenKind() == TokenId.Credential;

    /// <summary>Returns true if the upcoming token is DATABASE.</summary>
    bool IsDatabaseToken() => GetLookAheadTokenKind() == TokenId.Database;

    /// <summary>Returns true if the upcoming token is ENDPOINT.</summary>
    bool IsEndpointToken() => GetLookAheadTokenKind() == TokenId.Endpoint;

    /// <summary>Returns true if the upcoming token is EVENT.</summary>
    bool IsEventToken() => GetLookAheadTokenKind() == TokenId.Event;

    /// <summary>Returns true if the upcoming token is DATA.</summary>
    bool IsDataToken() => GetLookAheadTokenKind() == TokenId.Data;

    /// <summary>Returns true if the upcoming token is LANGUAGE.</summary>
    bool IsLanguageToken() => GetLookAheadTokenKind() == TokenId.Language;

    /// <summary>Returns true if the upcoming token is LIBRARY.</summary>
    bool IsLibraryToken() => GetLookAheadTokenKind() == TokenId.Library;

    /// <summary>Returns true if the upcoming token is RESOURCE.</summary>
    bool IsResourceToken() => GetLookAheadTokenKind() == TokenId.Resource;

    /// <summary>Returns true if the upcoming token is CATALOG.</summary>
    bool IsCatalogToken() => GetLookAheadTokenKind() == TokenId.Catalog;

    /// <summary>Returns true if the upcoming token is INDEX.</summary>
    bool IsIndexToken() => GetLookAheadTokenKind() == TokenId.Index;

    /// <summary>Returns true if the upcoming token is STOPLIST.</summary>
    bool IsStoplistToken() => GetLookAheadTokenKind() == TokenId.Stoplist;

    /// <summary>Returns true if the upcoming token is FUNCTION.</summary>
    bool IsFunctionToken() => GetLookAheadTokenKind() == TokenId.Function;

    /// <summary>Returns true if the upcoming token is INDEX.</summary>
    bool IsIndexWord() => GetLookAheadTokenKind() == TokenId.Index;

    /// <summary>Returns true if the upcoming token is LOGIN.</summary>
    bool IsLoginToken() => GetLookAheadTokenKind() == TokenId.Login;

    /// <summary>Returns true if the upcoming token is MASTER.</summary>
    bool IsMasterToken() => GetLookAheadTokenKind() == TokenId.Master;

    /// <summary>Returns true if the upcoming token is MESSAGE.</summary>
    bool IsMessageToken() => GetLookAheadTokenKind() == TokenId.Message;

    /// <summary>Returns true if the upcoming token is FUNCTION.</summary>
    bool IsFunctionName() => GetLookAheadTokenKind() == TokenId.Function;

    /// <summary>Returns true if the upcoming token is SCHEME.</summary>
    bool IsSchemeToken() => GetLookAheadTokenKind() == TokenId.Scheme;

    /// <summary>Returns true if the upcoming token is PROC or PROCEDURE.</summary>
    bool IsAdjacentKeywordPairA() => GetLookAheadTokenKind() is TokenId.Proc or TokenId.Procedure;

    /// <summary>Returns true if the upcoming token is QUEUE.</summary>
    bool IsQueueToken() => GetLookAheadTokenKind() == TokenId.Queue;

    /// <summary>Returns true if the upcoming token is REMOTE.</summary>
    bool IsRemoteToken() => GetLookAheadTokenKind() == TokenId.Remote;

    /// <summary>Returns true if the upcoming token is GOVERNOR.</summary>
    bool IsGovernorToken() => GetLookAheadTokenKind() == TokenId.Governor;

    /// <summary>Returns true if the upcoming token is POOL.</summary>
    bool IsPoolToken() => GetLookAheadTokenKind() == TokenId.Pool;

    /// <summary>Returns true if the upcoming token is ROLE.</summary>
    bool IsRoleToken() => GetLookAheadTokenKind() == TokenId.Role;

    /// <summary>Returns true if the upcoming token is ROUTE.</summary>
    bool IsRouteToken() => GetLookAheadTokenKind() == TokenId.Route;

    /// <summary>Returns true if the upcoming token is SCHEMA.</summary>
    bool IsSchemaToken() => GetLookAheadTokenKind() == TokenId.Schema;

    /// <summary>Returns true if the upcoming token is SEARCH.</summary>
    bool IsSearchToken() => GetLookAheadTokenKind() == TokenId.Search;

    /// <summary>Returns true if the upcoming token is SECURITY.</summary>
    bool IsSecurityToken() => GetLookAheadTokenKind() == TokenId.Security;

    /// <summary>Returns true if the upcoming token is ADD, ALTER, or DROP.</summary>
    bool IsAddOrAlterOrDrop() => GetLookAheadTokenKind() is TokenId.Add or TokenId.Alter or TokenId.Drop;

    /// <summary>Returns true if the upcoming token is SEQUENCE.</summary>
    bool IsSequenceToken() => GetLookAheadTokenKind() == TokenId.Sequence;

    /// <summary>Returns true if an identifier is ahead.</summary>
    bool IsIdentifierLike() => AheadIsIdentifier();

    /// <summary>Returns true if the upcoming token is TO, WHERE, WITH, MODIFY, or REMOVE.</summary>
    bool IsClauseKeyword() => GetLookAheadTokenKind() is TokenId.To or TokenId.Where or TokenId.With or TokenId.Modify or TokenId.Remove;

    /// <summary>Returns true if the upcoming token is ADD or DROP.</summary>
    bool IsAddOrDrop() => GetLookAheadTokenKind() is TokenId.Add or TokenId.Drop;

    /// <summary>Returns true if the upcoming token is CONFIGURATION.</summary>
    bool IsConfigurationOption() => GetLookAheadTokenKind() == TokenId.Configuration;

    /// <summary>Returns true if the upcoming token is ROLE.</summary>
    bool IsRoleOption() => GetLookAheadTokenKind() == TokenId.Role;

    /// <summary>Returns true if an identifier is ahead.</summary>
    bool IsNameToken() => AheadIsIdentifier();

    /// <summary>Returns true if the upcoming token is SYMMETRIC.</summary>
    bool IsSymmetricToken() => GetLookAheadTokenKind() == TokenId.Symmetric;

    /// <summary>Returns true if an identifier is ahead.</summary>
    bool IsPlainName() => AheadIsIdentifier();

    /// <summary>Returns true if the upcoming token is COLLATE, IDENTITY, NOT, NULL,
    /// ROWGUIDCOL, ENCRYPTED, FILESTREAM, MASKED, or SPARSE, or if CONSTRAINT name DEFAULT,
    /// DEFAULT, or a special keyword sequence is ahead.</summary>
    bool IsColumnOptionKeyword() => GetLookAheadTokenKind() is TokenId.Collate or TokenId.Identity or TokenId.Not or TokenId.Null
        or TokenId.Rowguidcol or TokenId.Encrypted or TokenId.Filestream or TokenId.Masked or TokenId.Sparse
        || AheadIsTokenSequence(TokenId.Constraint, TokenId.Identifier, TokenId.Default)
        || AheadIsTokenSequence(TokenId.Default)
        || AheadIsSpecialKeywordSequence();

    /// <summary>Returns true if an identifier is ahead.</summary>
    bool IsAnyName() => AheadIsIdentifier();

    /// <summary>Returns true if the upcoming token is CHECK, CONSTRAINT, DEFAULT, FOREIGN,
    /// PRIMARY, UNIQUE, or CONNECTION.</summary>
    bool IsTableConstraintStart() => GetLookAheadTokenKind() is TokenId.Check or TokenId.Constraint or TokenId.Default
        or TokenId.Foreign or TokenId.Primary or TokenId.Unique or TokenId.Connection;

    /// <summary>Returns true if the upcoming token is CHECK, CONSTRAINT, DEFAULT, FOREIGN,
    /// PRIMARY, UNIQUE, CONNECTION, or PERIOD, or if an identifier or a special suffix is ahead.</summary>
    bool IsConstraintOrPeriodStart() => GetLookAheadTokenKind() is TokenId.Check or TokenId.Constraint or TokenId.Default
        or TokenId.Foreign or TokenId.Primary or TokenId.Unique or TokenId.Connection or TokenId.Period
        || AheadIsIdentifier() || AheadIsSpecialSuffix();

    /// <summary>Returns true if the upcoming token is TRIGGER.</summary>
    bool IsTriggerToken() => GetLookAheadTokenKind() == TokenId.Trigger;

    /// <summary>Returns true if the upcoming token is USER.</summary>
    bool IsUserToken() => GetLookAheadTokenKind() == TokenId.User;

    /// <summary>Returns true if the upcoming token is VIEW.</summary>
    bool IsViewToken() => GetLookAheadTokenKind() == TokenId.View;

    /// <summary>Returns true if the upcoming token is WORKLOAD.</summary>
    bool IsWorkloadToken() => GetLookAheadTokenKind() == TokenId.Workload;

    /// <summary>Returns true if the upcoming token is XML.</summary>
    bool IsXmlToken() => GetLookAheadTokenKind() == TokenId.Xml;

    /// <summary>Returns true if the upcoming token is SERVER or SERVICE.</summary>
    bool IsAdjacentPairB() => GetLookAheadTokenKind() is TokenId.Server or TokenId.Service;

    /// <summary>Returns true if the upcoming token is AS.</summary>
    bool IsAsToken() => GetLookAheadTokenKind() == TokenId.As;

    /// <summary>Returns true if the upcoming token names a kind of securable object.</summary>
    bool IsSecurableObjectType() => GetLookAheadTokenKind() is TokenId.Database or TokenId.Schema or TokenId.Assembly
        or TokenId.Asymmetric or TokenId.Availability or TokenId.Certificate or TokenId.Contract or TokenId.Endpoint
        or TokenId.Fulltext or TokenId.Message or TokenId.Object or TokenId.Remote or TokenId.Role or TokenId.Route
        or TokenId.Search or TokenId.Server or TokenId.Service or TokenId.Symmetric or TokenId.Type or TokenId.Xml;

    /// <summary>Returns true if the upcoming token is BACKUP.</summary>
    bool IsBackupToken() => GetLookAheadTokenKind() == TokenId.Backup;

    /// <summary>Returns true if the upcoming token is GO.</summary>
    bool IsGoToken() => GetLookAheadTokenKind() == TokenId.Go;

    /// <summary>Returns true if the upcoming token can start a statement, or if a bare
    /// identifier is ahead with no trailing statement.</summary>
    bool IsStatementStart() => GetLookAheadTokenKind() is TokenId.LabelName or TokenId.OpenParen or TokenId.Semicolon
        or TokenId.Add or TokenId.Alter or TokenId.Backup or TokenId.Begin or TokenId.Break or TokenId.Bulk
        or TokenId.Checkpoint or TokenId.Close or TokenId.Commit or TokenId.Continue or TokenId.Create or TokenId.Dbcc
        or TokenId.Deallocate or TokenId.Declare or TokenId.Delete or TokenId.Deny or TokenId.Drop or TokenId.End
        or TokenId.Exec or TokenId.Execute or TokenId.Fetch or TokenId.Goto or TokenId.Grant or TokenId.If
        or TokenId.Insert or TokenId.Kill or TokenId.Merge or TokenId.Open or TokenId.Print or TokenId.Raiserror
        or TokenId.Reconfigure or TokenId.Restore or TokenId.Return or TokenId.Revert or TokenId.Revoke
        or TokenId.Rollback or TokenId.Save or TokenId.Select or TokenId.Set or TokenId.Setuser or TokenId.Shutdown
        or TokenId.Tran or TokenId.Transaction or TokenId.Truncate or TokenId.Update or TokenId.Use
        or TokenId.Waitfor or TokenId.While or TokenId.With or TokenId.Atomic or TokenId.Disable or TokenId.Enable
        or TokenId.Get or TokenId.Go or TokenId.Send or TokenId.Throw or TokenId.Try
        || AheadIsTokenSequence(TokenId.Identifier) && HasNoTrailingStatement();

    /// <summary>Returns true if the upcoming token is CONVERSATION.</summary>
    bool IsConversationToken() => GetLookAheadTokenKind() == TokenId.Conversation;

    /// <summary>Returns true if the upcoming token is DIALOG.</summary>
    bool IsDialogToken() => GetLookAheadTokenKind() == TokenId.Dialog;

    /// <summary>Returns true if the upcoming token is DISTRIBUTED.</summary>
    bool IsDistributedToken() => GetLookAheadTokenKind() == TokenId.Distributed;

    /// <summary>Returns true if the upcoming token is AFTER or BEFORE.</summary>
    bool IsAfterOrBefore() => GetLookAheadTokenKind() is TokenId.After or TokenId.Before;

    /// <summary>Returns true if the upcoming token is BREAK.</summary>
    bool IsBreakToken() => GetLookAheadTokenKind() == TokenId.Break;

    /// <summary>Returns true if the upcoming token is CURRENT_TIMESTAMP, CURRENT_USER,
    /// SESSION_USER, SYSTEM_USER, or USER, or if a statement keyword is ahead.</summary>
    bool IsCurrentUserFunction() => GetLookAheadTokenKind() is TokenId.Current_Timestamp or TokenId.Current_User
        or TokenId.Session_User or TokenId.System_User or TokenId.User
        || AheadIsStatementKeyword();

    /// <summary>Returns true if the upcoming token is BULK.</summary>
    bool IsBulkToken() => GetLookAheadTokenKind() == TokenId.Bulk;

    /// <summary>Returns true if the upcoming token is CAST.</summary>
    bool IsCastToken() => GetLookAheadTokenKind() == TokenId.Cast;

    /// <summary>Returns true if the upcoming token is CHARINDEX.</summary>
    bool IsCharindexToken() => GetLookAheadTokenKind() == TokenId.Charindex;

    /// <summary>Returns true if the upcoming token is CHECK.</summary>
    bool IsCheckToken() => GetLookAheadTokenKind() == TokenId.Check;

    /// <summary>Returns true if the upcoming token is CHECKPOINT.</summary>
    bool IsCheckpointToken() => GetLookAheadTokenKind() == TokenId.Checkpoint;

    /// <summary>Returns true if the upcoming token is CLOSE.</summary>
    bool IsCloseToken() => GetLookAheadTokenKind() == TokenId.Close;

    /// <summary>Returns true if the upcoming token is a local, temporary, or GLOBAL variable,
    /// or if an identifier is ahead.</summary>
    bool IsVariableName() => GetLookAheadTokenKind() is TokenId.LocalVar or TokenId.TempVar or TokenId.Global
        || AheadIsIdentifier();

    /// <summary>Returns true if the upcoming token is MASTER.</summary>
    bool IsMasterName() => GetLookAheadTokenKind() == TokenId.Master;

    /// <summary>Returns true if the upcoming token is ALL or SYMMETRIC.</summary>
    bool IsAllOrSymmetric() => GetLookAheadTokenKind() is TokenId.All or TokenId.Symmetric;

    /// <summary>Returns true if the upcoming token is CHECK, CONSTRAINT, DEFAULT, FOREIGN,
    /// PRIMARY, REFERENCES, or UNIQUE.</summary>
    bool IsColumnConstraintKeyword() => GetLookAheadTokenKind() is TokenId.Check or TokenId.Constraint or TokenId.Default
        or TokenId.Foreign or TokenId.Primary or TokenId.References or TokenId.Unique;

    /// <summary>Returns true if an identifier is ahead.</summary>
    bool IsNameOrKeyword() => AheadIsIdentifier();

    /// <summary>Returns true if the upcoming token is FOREIGN or REFERENCES.</summary>
    bool IsForeignKeyStart() => GetLookAheadTokenKind() is TokenId.Foreign or TokenId.References;

    /// <summary>Returns true if the upcoming token is INDEX.</summary>
    bool IsIndexTokenAlt() => GetLookAheadTokenKind() == TokenId.Index;

    /// <summary>Returns true if an identifier is ahead.</summary>
    bool IsRegularName() => AheadIsIdentifier();

    /// <summary>Returns true if the upcoming token is COMMIT.</summary>
    bool IsCommitToken() => GetLookAheadTokenKind() == TokenId.Commit;

    /// <summary>Returns true if the upcoming token is one of the parameterless date/time functions.</summary>
    bool IsDateFunction() => GetLookAheadTokenKind() is TokenId.Current_Timezone or TokenId.Getdate or TokenId.Getutcdate
        or TokenId.Sysdatetime or TokenId.Sysdatetimeoffset or TokenId.Sysutcdatetime;

    /// <summary>Returns true if the upcoming token is CONTAINS.</summary>
    bool IsContainsToken() => GetLookAheadTokenKind() == TokenId.Contains;

    /// <summary>Returns true if the upcoming token is CONTAINSTABLE.</summary>
    bool IsContainsTableToken() => GetLookAheadTokenKind() == TokenId.Containstable;

    /// <summary>Returns true if the upcoming token is CONTINUE.</summary>
    bool IsContinueToken() => GetLookAheadTokenKind() == TokenId.Continue;

    /// <summary>Returns true if the upcoming token is CONVERT.</summary>
    bool IsConvertToken() => GetLookAheadTokenKind() == TokenId.Convert;

    /// <summary>Returns true if the upcoming token is CREATE.</summary>
    bool IsCreateToken() => GetLookAheadTokenKind() == TokenId.Create;

    /// <summary>Returns true if the upcoming token is AGGREGATE.</summary>
    bool IsAggregateToken() => GetLookAheadTokenKind() == TokenId.Aggregate;

    /// <summary>Returns true if the upcoming token is APPLICATION.</summary>
    bool IsApplicationToken() => GetLookAheadTokenKind() == TokenId.Application;

    /// <summary>Returns true if the upcoming token is ASSEMBLY.</summary>
    bool IsAssemblyToken() => GetLookAheadTokenKind() == TokenId.Assembly;

    /// <summary>Returns true if the upcoming token is ASYMMETRIC.</summary>
    bool IsAsymmetricToken() => GetLookAheadTokenKind() == TokenId.Asymmetric;

    /// <summary>Returns true if the upcoming token is AVAILABILITY.</summary>
    bool IsAvailabilityToken() => GetLookAheadTokenKind() == TokenId.Availability;

    /// <summary>Returns true if the upcoming token is BROKER.</summary>
    bool IsBrokerToken() => GetLookAheadTokenKind() == TokenId.Broker;

    /// <summary>Returns true if the upcoming token is CERTIFICATE.</summary>
    bool IsCertificateToken() => GetLookAheadTokenKind() == TokenId.Certificate;

    /// <summary>Returns true if the upcoming token is ENCRYPTION.</summary>
    bool IsEncryptionKeyword() => GetLookAheadTokenKind() == TokenId.Encryption;

    /// <summary>Returns true if the upcoming token is MASTER.</summary>
    bool IsMasterKeyword() => GetLookAheadTokenKind() == TokenId.Master;

    /// <summary>Returns true if the upcoming token is CONTRACT.</summary>
    bool IsContractToken() => GetLookAheadTokenKind() == TokenId.Contract;

    /// <summary>Returns true if the upcoming token is CREDENTIAL.</summary>
    bool IsCredentialKeyword() => GetLookAheadTokenKind() == TokenId.Credential;

    /// <summary>Returns true if the upcoming token is CRYPTOGRAPHIC.</summary>
    bool IsCryptographicToken() => GetLookAheadTokenKind() == TokenId.Cryptographic;

    /// <summary>Returns true if the upcoming token is a dot, a variable, or an asterisk,
    /// or if an identifier is ahead.</summary>
    bool IsDotOrVariableOrStar() => GetLookAheadTokenKind() is TokenId.Dot or TokenId.LocalVar or TokenId.TempVar or TokenId.Multiplication
        || AheadIsIdentifier();

    /// <summary>Returns true if the upcoming token is AUDIT.</summary>
    bool IsAuditKeyword() => GetLookAheadTokenKind() == TokenId.Audit;

    /// <summary>Returns true if the upcoming token is ENCRYPTION.</summary>
    bool IsEncryptionOption() => GetLookAheadTokenKind() == TokenId.Encryption;

    /// <summary>Returns true if the upcoming token is FILEGROUP.</summary>
    bool IsFilegroupToken() => GetLookAheadTokenKind() == TokenId.Filegroup;

    /// <summary>Returns true if the upcoming token is an opening parenthesis.</summary>
    bool IsOpenParen() => GetLookAheadTokenKind() == TokenId.OpenParen;

    /// <summary>Returns true if the upcoming token names a database option.</summary>
    bool IsDatabaseOption() => GetLookAheadTokenKind() is TokenId.Db_Chaining or TokenId.Default_Fulltext_Language
        or TokenId.Default_Language or TokenId.Filestream or TokenId.Ledger or TokenId.Nested_Triggers
        or TokenId.Persistent_Log_Buffer or TokenId.Transform_Noise_Words or TokenId.Trustworthy
        or TokenId.Two_Digit_Year_Cutoff;

    /// <summary>Returns true if the upcoming token is DEFAULT.</summary>
    bool IsDefaultToken() => GetLookAheadTokenKind() == TokenId.Default;

    /// <summary>Returns true if the upcoming token is ENDPOINT.</summary>
    bool IsEndpointKeyword() => GetLookAheadTokenKind() == TokenId.Endpoint;

    /// <summary>Returns true if the upcoming token is NOTIFICATION.</summary>
    bool IsNotificationToken() => GetLookAheadTokenKind() == TokenId.Notification;

    /// <summary>Returns true if the upcoming token is SESSION.</summary>
    bool IsSessionToken() => GetLookAheadTokenKind() == TokenId.Session;

    /// <summary>Returns true if the upcoming token is DATA.</summary>
    bool IsDataKeyword() => GetLookAheadTokenKind() == TokenId.Data;

    /// <summary>Returns true if the upcoming token is FILE.</summary>
    bool IsFileToken() => GetLookAheadTokenKind() == TokenId.File;

    /// <summary>Returns true if the upcoming token is LANGUAGE.</summary>
    bool IsLanguageKeyword() => GetLookAheadTokenKind() == TokenId.Language;

    /// <summary>Returns true if the upcoming token is LIBRARY.</summary>
    bool IsLibraryKeyword() => GetLookAheadTokenKind() == TokenId.Library;

    /// <summary>Returns true if the upcoming token is RESOURCE.</summary>
    bool IsResourceKeyword() => GetLookAheadTokenKind() == TokenId.Resource;

    /// <summary>Returns true if the upcoming token is TABLE.</summary>
    bool IsTableToken() => GetLookAheadTokenKind() == TokenId.Table;

    /// <summary>Returns true if the upcoming token is CATALOG.</summary>
    bool IsCatalogKeyword() => GetLookAheadTokenKind() == TokenId.Catalog;

    /// <summary>Returns true if the upcoming token is INDEX.</summary>
    bool IsIndexKeyword() => GetLookAheadTokenKind() == TokenId.Index;

    /// <summary>Returns true if the upcoming token is STOPLIST.</summary>
    bool IsStoplistKeyword() => GetLookAheadTokenKind() == TokenId.Stoplist;

    /// <summary>Returns true if the upcoming token is FUNCTION.</summary>
    bool IsFunctionKeyword() => GetLookAheadTokenKind() == TokenId.Function;

    /// <summary>Returns true if the upcoming token is CLUSTERED, INDEX, NONCLUSTERED, PRIMARY,
    /// UNIQUE, COLUMNSTORE, or SPATIAL.</summary>
    bool IsIndexType() => GetLookAheadTokenKind() is TokenId.Clustered or TokenId.Index or TokenId.Nonclustered
        or TokenId.Primary or TokenId.Unique or TokenId.Columnstore or TokenId.Spatial;

    /// <summary>Returns true if the upcoming token is LOGIN.</summary>
    bool IsLoginKeyword() => GetLookAheadTokenKind() == TokenId.Login;

    /// <summary>Returns true if the upcoming token is MASTER.</summary>
    bool IsMasterOption() => GetLookAheadTokenKind() == TokenId.Master;

    /// <summary>Returns true if the upcoming token is MESSAGE.</summary>
    bool IsMessageKeyword() => GetLookAheadTokenKind() == TokenId.Message;

    /// <summary>Returns true if the upcoming token is FUNCTION.</summary>
    bool IsFunctionDeclarator() => GetLookAheadTokenKind() == TokenId.Function;

    /// <summary>Returns true if the upcoming token is SCHEME.</summary>
    bool IsSchemeKeyword() => GetLookAheadTokenKind() == TokenId.Scheme;

    /// <summary>Returns true if the upcoming token is PROC or PROCEDURE.</summary>
    bool IsAdjacentPairA() => GetLookAheadTokenKind() is TokenId.Proc or TokenId.Procedure;

    /// <summary>Returns true if the upcoming token is QUEUE.</summary>
    bool IsQueueKeyword() => GetLookAheadTokenKind() == TokenId.Queue;

    /// <summary>Returns true if the upcoming token is REMOTE.</summary>
    bool IsRemoteKeyword() => GetLookAheadTokenKind() == TokenId.Remote;

    /// <summary>Returns true if the upcoming token is RESOURCE.</summary>
    bool IsResourceOption() => GetLookAheadTokenKind() == TokenId.Resource;

    /// <summary>Returns true if the upcoming token is ROLE.</summary>
    bool IsRoleKeyword() => GetLookAheadTokenKind() == TokenId.Role;

    /// <summary>Returns true if the upcoming token is ROUTE.</summary>
    bool IsRouteKeyword() => GetLookAheadTokenKind() == TokenId.Route;

    /// <summary>Returns true if the upcoming token is RULE.</summary>
    bool IsRuleToken() => GetLookAheadTokenKind() == TokenId.Rule;

    /// <summary>Returns true if the upcoming token is SCHEMA.</summary>
    bool IsSchemaKeyword() => GetLookAheadTokenKind() == TokenId.Schema;

    /// <summary>Returns true if the upcoming token is SEARCH.</summary>
    bool IsSearchKeyword() => GetLookAheadTokenKind() == TokenId.Search;

    /// <summary>Returns true if the upcoming token is SECURITY.</summary>
    bool IsSecurityKeyword() => GetLookAheadTokenKind() == TokenId.Security;

    /// <summary>Returns true if the upcoming token is SELECTIVE.</summary>
    bool IsSelectiveToken() => GetLookAheadTokenKind() == TokenId.Selective;

    /// <summary>Returns true if the upcoming token is SEQUENCE.</summary>
    bool IsSequenceKeyword() => GetLookAheadTokenKind() == TokenId.Sequence;

    /// <summary>Returns true if an identifier is ahead.</summary>
    bool IsNameFallback() => AheadIsIdentifier();

    /// <summary>Returns true if the upcoming token is ADD.</summary>
    bool IsAddToken() => GetLookAheadTokenKind() == TokenId.Add;

    /// <summary>Returns true if the upcoming token is ROLE.</summary>
    bool IsRoleDeclarator() => GetLookAheadTokenKind() == TokenId.Role;

    /// <summary>Returns true if the upcoming token is SERVICE.</summary>
    bool IsServiceToken() => GetLookAheadTokenKind() == TokenId.Service;

    /// <summary>Returns true if the upcoming token is CREATE.</summary>
    bool IsCreateKeyword() => GetLookAheadTokenKind() == TokenId.Create;

    /// <summary>Returns true if the upcoming token is STATISTICS.</summary>
    bool IsStatisticsToken() => GetLookAheadTokenKind() == TokenId.Statistics;

    /// <summary>Returns true if the upcoming token is SYMMETRIC.</summary>
    bool IsSymmetricKeyword() => GetLookAheadTokenKind() == TokenId.Symmetric;

    /// <summary>Returns true if the upcoming token is SYNONYM.</summary>
    bool IsSynonymToken() => GetLookAheadTokenKind() == TokenId.Synonym;

    /// <summary>Returns true if the upcoming token is TABLE.</summary>
    bool IsTableKeyword() => GetLookAheadTokenKind() == TokenId.Table;

    /// <summary>Returns true if the upcoming token is CHECK, CONSTRAINT, FOREIGN, INDEX,
    /// PRIMARY, UNIQUE, or PERIOD, or if an identifier or a special suffix is ahead.</summary>
    bool IsIndexOrConstraintStart() => GetLookAheadTokenKind() is TokenId.Check or TokenId.Constraint or TokenId.Foreign
        or TokenId.Index or TokenId.Primary or TokenId.Unique or TokenId.Period
        || AheadIsIdentifier() || AheadIsSpecialSuffix();

    /// <summary>Returns true if the upcoming token is CHECK, CONSTRAINT, FOREIGN, INDEX,
    /// PRIMARY, or UNIQUE.</summary>
    bool IsIndexOrConstraint() => GetLookAheadTokenKind() is TokenId.Check or TokenId.Constraint or TokenId.Foreign
        or TokenId.Index or TokenId.Primary or TokenId.Unique;

    /// <summary>Returns true if the upcoming token is TRIGGER.</summary>
    bool IsTriggerKeyword() => GetLookAheadTokenKind() == TokenId.Trigger;

    /// <summary>Returns true if the upcoming token is TYPE.</summary>
    bool IsTypeToken() => GetLookAheadTokenKind() == TokenId.Type;

    /// <summary>Returns true if the upcoming token is USER.</summary>
    bool IsUserKeyword() => GetLookAheadTokenKind() == TokenId.User;

    /// <summary>Returns true if the upcoming token is VIEW.</summary>
    bool IsViewKeyword() => GetLookAheadTokenKind() == TokenId.View;

    /// <summary>Returns true if the upcoming token is WORKLOAD.</summary>
    bool IsWorkloadKeyword() => GetLookAheadTokenKind() == TokenId.Workload;

    /// <summary>Returns true if the upcoming token is PRIMARY or XML.</summary>
    bool IsPrimaryOrXml() => GetLookAheadTokenKind() is TokenId.Primary or TokenId.Xml;

    /// <summary>Returns true if the upcoming token is XML.</summary>
    bool IsXmlKeyword() => GetLookAheadTokenKind() == TokenId.Xml;

    /// <summary>Returns true if the upcoming token is a local or temporary variable,
    /// or if an identifier is ahead.</summary>
    bool IsVariableOrName() => GetLookAheadTokenKind() is TokenId.LocalVar or TokenId.TempVar || AheadIsIdentifier();

    /// <summary>Returns true if the upcoming token is CUME_DIST.</summary>
    bool IsCumeDistToken() => GetLookAheadTokenKind() == TokenId.Cume_Dist;

    /// <summary>Returns true if the upcoming token is CURSOR, INSENSITIVE, or SCROLL.</summary>
    bool IsCursorOption() => GetLookAheadTokenKind() is TokenId.Cursor or TokenId.Insensitive or TokenId.Scroll;

    /// <summary>Returns true if the upcoming token is DATA_COMPRESSION.</summary>
    bool IsDataCompressionToken() => GetLookAheadTokenKind() == TokenId.Data_Compression;

    /// <summary>Returns true if the upcoming token is DATA_DELETION.</summary>
    bool IsDataDeletionToken() => GetLookAheadTokenKind() == TokenId.Data_Deletion;
}
