/*
 * Answers yes-or-no questions about the upcoming token, each by reading its kind once through
 * GetLookAheadTokenKind. That kind is compared with a single kind, with two kinds, or with a fixed
 * set in a switch. Some predicates fall back to helpers when the fixed set does not match:
 * AheadIsIdentifier, AheadIsDataTypeName, AheadIsTokenSequence, AheadTwoIs, HasNoTrailingStatement
 * or AheadIsStatementKeyword. In those cases a name-like or multi-token shape can still decide the
 * result. The declaration holds no fields, so every answer reflects only what those calls report
 * at the moment of the call.
 */
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    /// <summary>
    /// True only for the twenty listed kinds. Any other kind, including a plain Identifier, leaves
    /// the switch and reaches the closing false. Unlike IsVariableName or
    /// IsDotOrVariableOrMultiply, there is no identifier fallback here.
    /// </summary>
    private bool IsSecurableKeyword()
    {
        // The stacked case labels share the one return true. A kind that is not listed drops out
        // of the switch rather than into some other branch, so the statement after the switch
        // gives the default answer.
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Database:
            case TokenId.Schema:
            case TokenId.Assembly:
            case TokenId.Asymmetric:
            case TokenId.Availability:
            case TokenId.Certificate:
            case TokenId.Contract:
            case TokenId.Endpoint:
            case TokenId.Fulltext:
            case TokenId.Message:
            case TokenId.Object:
            case TokenId.Remote:
            case TokenId.Role:
            case TokenId.Route:
            case TokenId.Search:
            case TokenId.Server:
            case TokenId.Service:
            case TokenId.Symmetric:
            case TokenId.Type:
            case TokenId.Xml:
                return true;
        }
        return false;
    }

    /// <summary>
    /// Uses an exact == on the kind, so only the Backup kind passes. Every single-token check below
    /// follows the same pattern and has no fallback.
    /// </summary>
    private bool IsBackupToken()
    {
        return GetLookAheadTokenKind() == TokenId.Backup;
    }

    private bool IsGoToken()
    {
        return GetLookAheadTokenKind() == TokenId.Go;
    }

    /// <summary>
    /// Counts a label, an opening parenthesis and a bare semicolon as statement starts, alongside
    /// the keyword kinds. For example, a lookahead of Select returns true at once, without calling
    /// any helper.
    /// </summary>
    private bool IsStatementStart()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.LabelName:
            case TokenId.OpenParen:
            case TokenId.Semicolon:
            case TokenId.Add:
            case TokenId.Alter:
            case TokenId.Backup:
            case TokenId.Begin:
            case TokenId.Break:
            case TokenId.Bulk:
            case TokenId.Checkpoint:
            case TokenId.Close:
            case TokenId.Commit:
            case TokenId.Continue:
            case TokenId.Create:
            case TokenId.Dbcc:
            case TokenId.Deallocate:
            case TokenId.Declare:
            case TokenId.Delete:
            case TokenId.Deny:
            case TokenId.Drop:
            case TokenId.End:
            case TokenId.Exec:
            case TokenId.Execute:
            case TokenId.Fetch:
            case TokenId.Goto:
            case TokenId.Grant:
            case TokenId.If:
            case TokenId.Insert:
            case TokenId.Kill:
            case TokenId.Merge:
            case TokenId.Open:
            case TokenId.Print:
            case TokenId.Raiserror:
            case TokenId.Reconfigure:
            case TokenId.Rename:
            case TokenId.Restore:
            case TokenId.Return:
            case TokenId.Revert:
            case TokenId.Revoke:
            case TokenId.Rollback:
            case TokenId.Save:
            case TokenId.Select:
            case TokenId.Set:
            case TokenId.Setuser:
            case TokenId.Shutdown:
            case TokenId.Tran:
            case TokenId.Transaction:
            case TokenId.Truncate:
            case TokenId.Update:
            case TokenId.Use:
            case TokenId.Waitfor:
            case TokenId.While:
            case TokenId.With:
            case TokenId.Atomic:
            case TokenId.Copy:
            case TokenId.Disable:
            case TokenId.Enable:
            case TokenId.Get:
            case TokenId.Go:
            case TokenId.Send:
            case TokenId.Throw:
            case TokenId.Try:
                return true;
        }
        // Reached only for kinds missing from the list. The && short-circuits, so
        // HasNoTrailingStatement is called only after AheadIsTokenSequence(TokenId.Identifier) is
        // true. A non-identifier token yields false without consulting it, and swapping the two
        // operands would change which helper runs for such a token.
        return AheadIsTokenSequence(TokenId.Identifier) && HasNoTrailingStatement();
    }

    private bool IsConversationToken()
    {
        return GetLookAheadTokenKind() == TokenId.Conversation;
    }

    private bool IsDialogToken()
    {
        return GetLookAheadTokenKind() == TokenId.Dialog;
    }

    private bool IsDistributedToken()
    {
        return GetLookAheadTokenKind() == TokenId.Distributed;
    }

    /// <summary>
    /// Stores the kind in id so that one read serves both comparisons. IsAllOrSymmetric,
    /// IsAdjacentTokenPair and IsPrimaryOrXml use the same shape.
    /// </summary>
    private bool IsAfterOrBefore()
    {
        TokenId id = GetLookAheadTokenKind();
        return id == TokenId.After || id == TokenId.Before;
    }

    private bool IsBreakToken()
    {
        return GetLookAheadTokenKind() == TokenId.Break;
    }

    private bool IsCurrentUserFunction()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
                return true;
        }
        // Kinds outside the five listed are not rejected outright. The answer becomes whatever
        // AheadIsStatementKeyword reports, so this predicate can be true for tokens that are not
        // in its case list.
        return AheadIsStatementKeyword();
    }

    private bool IsBulkToken()
    {
        return GetLookAheadTokenKind() == TokenId.Bulk;
    }

    private bool IsCastToken()
    {
        return GetLookAheadTokenKind() == TokenId.Cast;
    }

    private bool IsCharindexToken()
    {
        return GetLookAheadTokenKind() == TokenId.Charindex;
    }

    private bool IsCheckpointToken()
    {
        return GetLookAheadTokenKind() == TokenId.Checkpoint;
    }

    private bool IsCloseToken()
    {
        return GetLookAheadTokenKind() == TokenId.Close;
    }

    /// <summary>
    /// LocalVar, TempVar and Global are accepted by kind alone. Any other token depends on
    /// AheadIsIdentifier, so a bare name can also pass as a variable name.
    /// </summary>
    private bool IsVariableName()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.LocalVar:
            case TokenId.TempVar:
            case TokenId.Global:
                return true;
        }
        return AheadIsIdentifier();
    }

    /// <summary>
    /// Compares against Master. IsMasterOptionKeyword, IsMasterLoginKeyword and
    /// IsMasterDatabaseKeyword run exactly the same comparison, so all four always agree at a given
    /// position.
    /// </summary>
    private bool IsMasterKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Master;
    }

    private bool IsAllOrSymmetric()
    {
        TokenId id = GetLookAheadTokenKind();
        return id == TokenId.All || id == TokenId.Symmetric;
    }

    /// <summary>
    /// Accepts Clustered, Cluster and Heap only, with no fallback. So Nonclustered returns false
    /// here, while IsClusteredOrIndexOrColumnstore accepts it.
    /// </summary>
    private bool IsClusteredOrHeap()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Clustered:
            case TokenId.Cluster:
            case TokenId.Heap:
                return true;
        }
        return false;
    }

    /// <summary>
    /// Shares Constraint, Primary and Unique with IsConstraintOrIndexKeyword, but accepts Default
    /// where that one accepts Index. A lookahead of Index is therefore false here.
    /// </summary>
    private bool IsConstraintKeyword()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Constraint:
            case TokenId.Default:
            case TokenId.Primary:
            case TokenId.Unique:
                return true;
        }
        return false;
    }

    /// <summary>
    /// Calls AheadIsIdentifier directly, as IsIdentifierCheck and IsPlainIdentifier also do, so the
    /// three always return the same value.
    /// </summary>
    private bool IsIdentifierToken()
    {
        return AheadIsIdentifier();
    }

    /// <summary>
    /// IsIndexKeyword makes the identical comparison against Index.
    /// </summary>
    private bool IsIndexToken()
    {
        return GetLookAheadTokenKind() == TokenId.Index;
    }

    private bool IsCommitToken()
    {
        return GetLookAheadTokenKind() == TokenId.Commit;
    }

    /// <summary>
    /// Six fixed kinds and no fallback. Any other token, even an identifier, yields false.
    /// </summary>
    private bool IsDateTimeFunction()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Current_Timezone:
            case TokenId.Getdate:
            case TokenId.Getutcdate:
            case TokenId.Sysdatetime:
            case TokenId.Sysdatetimeoffset:
            case TokenId.Sysutcdatetime:
                return true;
        }
        return false;
    }

    private bool IsContainsToken()
    {
        return GetLookAheadTokenKind() == TokenId.Contains;
    }

    private bool IsContainsTableToken()
    {
        return GetLookAheadTokenKind() == TokenId.Containstable;
    }

    private bool IsContinueToken()
    {
        return GetLookAheadTokenKind() == TokenId.Continue;
    }

    private bool IsConvertToken()
    {
        return GetLookAheadTokenKind() == TokenId.Convert;
    }

    private bool IsCopyToken()
    {
        return GetLookAheadTokenKind() == TokenId.Copy;
    }

    /// <summary>
    /// Several options are accepted in two spellings because each spelling is its own token kind.
    /// Examples are Field_Terminator and Fieldterminator, Field_Quote and Fieldquote, and
    /// Row_Terminator and Rowterminator. An option kind that is not listed returns false, since the
    /// switch is followed only by return false.
    /// </summary>
    private bool IsBulkOption()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Auto_Create_Table:
            case TokenId.Compression:
            case TokenId.Credential:
            case TokenId.Dateformat:
            case TokenId.Encoding:
            case TokenId.Errorfile:
            case TokenId.Field_Quote:
            case TokenId.Field_Terminator:
            case TokenId.Fieldquote:
            case TokenId.Fieldterminator:
            case TokenId.File_Type:
            case TokenId.Firstrow:
            case TokenId.Maxerrors:
            case TokenId.Row_Terminator:
            case TokenId.Rowterminator:
                return true;
        }
        return false;
    }

    private bool IsCreateToken()
    {
        return GetLookAheadTokenKind() == TokenId.Create;
    }

    /// <summary>
    /// IsAggregateKeyword compares the same kind. The same holds for the other Token and Keyword
    /// pairs below: Application, Assembly, Asymmetric, Availability, Broker, Certificate,
    /// Encryption and Contract each have two names that give one answer.
    /// </summary>
    private bool IsAggregateToken()
    {
        return GetLookAheadTokenKind() == TokenId.Aggregate;
    }

    private bool IsApplicationToken()
    {
        return GetLookAheadTokenKind() == TokenId.Application;
    }

    private bool IsAssemblyToken()
    {
        return GetLookAheadTokenKind() == TokenId.Assembly;
    }

    private bool IsAsymmetricToken()
    {
        return GetLookAheadTokenKind() == TokenId.Asymmetric;
    }

    private bool IsAvailabilityToken()
    {
        return GetLookAheadTokenKind() == TokenId.Availability;
    }

    private bool IsBrokerToken()
    {
        return GetLookAheadTokenKind() == TokenId.Broker;
    }

    private bool IsCertificateToken()
    {
        return GetLookAheadTokenKind() == TokenId.Certificate;
    }

    private bool IsEncryptionToken()
    {
        return GetLookAheadTokenKind() == TokenId.Encryption;
    }

    private bool IsMasterOptionKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Master;
    }

    private bool IsContractToken()
    {
        return GetLookAheadTokenKind() == TokenId.Contract;
    }

    private bool IsCredentialToken()
    {
        return GetLookAheadTokenKind() == TokenId.Credential;
    }

    private bool IsCryptographicToken()
    {
        return GetLookAheadTokenKind() == TokenId.Cryptographic;
    }

    /// <summary>
    /// Dot, LocalVar, TempVar and Multiplication match by kind, and everything else goes to
    /// AheadIsIdentifier. For example, a Multiplication token returns true immediately, while a
    /// plain name returns true only if AheadIsIdentifier does.
    /// </summary>
    private bool IsDotOrVariableOrMultiply()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.LocalVar:
            case TokenId.TempVar:
            case TokenId.Multiplication:
                return true;
        }
        return AheadIsIdentifier();
    }

    /// <summary>
    /// Only Edition, Maxsize and Service_Objective qualify. There is no fallback, so an identifier
    /// returns false.
    /// </summary>
    private bool IsDatabaseOptionToken()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Edition:
            case TokenId.Maxsize:
            case TokenId.Service_Objective:
                return true;
        }
        return false;
    }

    /// <summary>
    /// IsDefaultKeyword and IsDefaultKeywordAlt make the same comparison against Default, so all
    /// three agree.
    /// </summary>
    private bool IsDefaultToken()
    {
        return GetLookAheadTokenKind() == TokenId.Default;
    }

    private bool IsEndpointToken()
    {
        return GetLookAheadTokenKind() == TokenId.Endpoint;
    }

    private bool IsNotificationToken()
    {
        return GetLookAheadTokenKind() == TokenId.Notification;
    }

    private bool IsSessionToken()
    {
        return GetLookAheadTokenKind() == TokenId.Session;
    }

    private bool IsDataToken()
    {
        return GetLookAheadTokenKind() == TokenId.Data;
    }

    private bool IsFileToken()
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

    private bool IsTableToken()
    {
        return GetLookAheadTokenKind() == TokenId.Table;
    }

    private bool IsCatalogToken()
    {
        return GetLookAheadTokenKind() == TokenId.Catalog;
    }

    private bool IsIndexKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Index;
    }

    private bool IsStoplistToken()
    {
        return GetLookAheadTokenKind() == TokenId.Stoplist;
    }

    private bool IsFunctionToken()
    {
        return GetLookAheadTokenKind() == TokenId.Function;
    }

    /// <summary>
    /// Clustered, Index and Nonclustered match by kind. Unlike IsClusteredOrHeap, Cluster and Heap
    /// are not in this set.
    /// </summary>
    private bool IsClusteredOrIndexOrColumnstore()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Clustered:
            case TokenId.Index:
            case TokenId.Nonclustered:
                return true;
        }
        // For any other kind, both calls must be true. The && skips
        // AheadTwoIs(TokenId.Columnstore) whenever AheadIsTokenSequence(TokenId.Unique) is false.
        // A lookahead of Nonclustered never gets here, because the switch has already returned
        // true.
        return AheadIsTokenSequence(TokenId.Unique) && AheadTwoIs(TokenId.Columnstore);
    }

    private bool IsLoginToken()
    {
        return GetLookAheadTokenKind() == TokenId.Login;
    }

    private bool IsMasterLoginKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Master;
    }

    private bool IsMaterializedToken()
    {
        return GetLookAheadTokenKind() == TokenId.Materialized;
    }

    private bool IsMessageToken()
    {
        return GetLookAheadTokenKind() == TokenId.Message;
    }

    private bool IsFunctionKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Function;
    }

    private bool IsSchemeToken()
    {
        return GetLookAheadTokenKind() == TokenId.Scheme;
    }

    /// <summary>
    /// True for Proc or Procedure, the short and full spellings, from a single read of the kind.
    /// </summary>
    private bool IsAdjacentTokenPair()
    {
        TokenId id = GetLookAheadTokenKind();
        return id == TokenId.Proc || id == TokenId.Procedure;
    }

    private bool IsQueueToken()
    {
        return GetLookAheadTokenKind() == TokenId.Queue;
    }

    private bool IsRemoteToken()
    {
        return GetLookAheadTokenKind() == TokenId.Remote;
    }

    private bool IsResourceKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Resource;
    }

    private bool IsRoleToken()
    {
        return GetLookAheadTokenKind() == TokenId.Role;
    }

    private bool IsRouteToken()
    {
        return GetLookAheadTokenKind() == TokenId.Route;
    }

    private bool IsRuleToken()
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

    private bool IsSelectiveToken()
    {
        return GetLookAheadTokenKind() == TokenId.Selective;
    }

    private bool IsSequenceToken()
    {
        return GetLookAheadTokenKind() == TokenId.Sequence;
    }

    private bool IsIdentifierCheck()
    {
        return AheadIsIdentifier();
    }

    private bool IsAddToken()
    {
        return GetLookAheadTokenKind() == TokenId.Add;
    }

    private bool IsRoleKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Role;
    }

    private bool IsServiceToken()
    {
        return GetLookAheadTokenKind() == TokenId.Service;
    }

    private bool IsCreateKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Create;
    }

    private bool IsStatisticsToken()
    {
        return GetLookAheadTokenKind() == TokenId.Statistics;
    }

    private bool IsSymmetricToken()
    {
        return GetLookAheadTokenKind() == TokenId.Symmetric;
    }

    private bool IsSynonymToken()
    {
        return GetLookAheadTokenKind() == TokenId.Synonym;
    }

    private bool IsTableKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Table;
    }

    /// <summary>
    /// Uses the same four kinds as IsConstraintOrIndexKeyword, but an unmatched kind goes on to
    /// AheadIsIdentifier. A plain name can therefore be true here, while the keyword-only version
    /// returns false for it.
    /// </summary>
    private bool IsConstraintOrIndexOrIdentifier()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Constraint:
            case TokenId.Index:
            case TokenId.Primary:
            case TokenId.Unique:
                return true;
        }
        return AheadIsIdentifier();
    }

    /// <summary>
    /// No fallback, so only the four listed kinds give true.
    /// </summary>
    private bool IsConstraintOrIndexKeyword()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Constraint:
            case TokenId.Index:
            case TokenId.Primary:
            case TokenId.Unique:
                return true;
        }
        return false;
    }

    private bool IsTriggerToken()
    {
        return GetLookAheadTokenKind() == TokenId.Trigger;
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
    /// One read of the kind, then true for Primary or Xml. IsXmlToken below tests Xml alone.
    /// </summary>
    private bool IsPrimaryOrXml()
    {
        TokenId id = GetLookAheadTokenKind();
        return id == TokenId.Primary || id == TokenId.Xml;
    }

    private bool IsXmlToken()
    {
        return GetLookAheadTokenKind() == TokenId.Xml;
    }

    /// <summary>
    /// Works like IsVariableName but without Global. LocalVar and TempVar match first, and the ||
    /// chain calls AheadIsIdentifier only when neither matched.
    /// </summary>
    private bool IsVariableOrIdentifier()
    {
        TokenId id = GetLookAheadTokenKind();
        return id == TokenId.LocalVar || id == TokenId.TempVar || AheadIsIdentifier();
    }

    private bool IsCumeDistToken()
    {
        return GetLookAheadTokenKind() == TokenId.Cume_Dist;
    }

    /// <summary>
    /// Cursor, Insensitive and Scroll match. With no fallback, any other token is false.
    /// </summary>
    private bool IsCursorOption()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Cursor:
            case TokenId.Insensitive:
            case TokenId.Scroll:
                return true;
        }
        return false;
    }

    /// <summary>
    /// Accepts the same four kinds as IsDotOrVariableOrMultiply, plus Cursor, Table and the listed
    /// built-in type kinds. Compared with IsDataTypeName, its list adds Character, Dec, Rowversion,
    /// Sysname and Text and leaves out Xml.
    /// </summary>
    private bool IsDataTypeOrVariable()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.LocalVar:
            case TokenId.TempVar:
            case TokenId.Multiplication:
            case TokenId.Cursor:
            case TokenId.Double:
            case TokenId.Table:
            case TokenId.Bigint:
            case TokenId.Binary:
            case TokenId.Bit:
            case TokenId.Char:
            case TokenId.Character:
            case TokenId.Date:
            case TokenId.Datetime:
            case TokenId.Datetime2:
            case TokenId.Datetimeoffset:
            case TokenId.Dec:
            case TokenId.Decimal:
            case TokenId.Float:
            case TokenId.Geography:
            case TokenId.Geometry:
            case TokenId.Hierarchyid:
            case TokenId.Image:
            case TokenId.Int:
            case TokenId.Integer:
            case TokenId.Money:
            case TokenId.Nchar:
            case TokenId.Ntext:
            case TokenId.Numeric:
            case TokenId.Nvarchar:
            case TokenId.Real:
            case TokenId.Rowversion:
            case TokenId.Smalldatetime:
            case TokenId.Smallint:
            case TokenId.Smallmoney:
            case TokenId.Sql_Variant:
            case TokenId.Sysname:
            case TokenId.Text:
            case TokenId.Time:
            case TokenId.Timestamp:
            case TokenId.Tinyint:
            case TokenId.Uniqueidentifier:
            case TokenId.Varbinary:
            case TokenId.Varchar:
                return true;
        }
        // Unmatched kinds try AheadIsIdentifier first and reach AheadIsDataTypeName only if that
        // call is false. An Xml token, which is not in the list above, is therefore decided by
        // these two helpers.
        return AheadIsIdentifier() || AheadIsDataTypeName();
    }

    /// <summary>
    /// Lists only type kinds: no Dot, variables, Multiplication, Cursor or Table, but Xml is
    /// included. A LocalVar token is not accepted by kind here, and its answer comes from
    /// AheadIsDataTypeName alone.
    /// </summary>
    private bool IsDataTypeName()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Double:
            case TokenId.Bigint:
            case TokenId.Binary:
            case TokenId.Bit:
            case TokenId.Char:
            case TokenId.Date:
            case TokenId.Datetime:
            case TokenId.Datetime2:
            case TokenId.Datetimeoffset:
            case TokenId.Decimal:
            case TokenId.Float:
            case TokenId.Geography:
            case TokenId.Geometry:
            case TokenId.Hierarchyid:
            case TokenId.Image:
            case TokenId.Int:
            case TokenId.Integer:
            case TokenId.Money:
            case TokenId.Nchar:
            case TokenId.Ntext:
            case TokenId.Numeric:
            case TokenId.Nvarchar:
            case TokenId.Real:
            case TokenId.Smalldatetime:
            case TokenId.Smallint:
            case TokenId.Smallmoney:
            case TokenId.Sql_Variant:
            case TokenId.Time:
            case TokenId.Timestamp:
            case TokenId.Tinyint:
            case TokenId.Uniqueidentifier:
            case TokenId.Varbinary:
            case TokenId.Varchar:
            case TokenId.Xml:
                return true;
        }
        // Unlike IsDataTypeOrVariable, there is no AheadIsIdentifier step, so a name counts only
        // if AheadIsDataTypeName accepts it.
        return AheadIsDataTypeName();
    }

    /// <summary>
    /// This and the neighbouring Check, Free, Show, Shrink, Trace and similar predicates each test
    /// one command-name kind by exact match. A token whose kind is Identifier returns false from
    /// all of them, whatever its text.
    /// </summary>
    private bool IsCheckallocToken()
    {
        return GetLookAheadTokenKind() == TokenId.Checkalloc;
    }

    private bool IsCheckcatalogToken()
    {
        return GetLookAheadTokenKind() == TokenId.Checkcatalog;
    }

    private bool IsCheckconstraintsToken()
    {
        return GetLookAheadTokenKind() == TokenId.Checkconstraints;
    }

    private bool IsCheckdbToken()
    {
        return GetLookAheadTokenKind() == TokenId.Checkdb;
    }

    private bool IsCheckfilegroupToken()
    {
        return GetLookAheadTokenKind() == TokenId.Checkfilegroup;
    }

    private bool IsCheckidentToken()
    {
        return GetLookAheadTokenKind() == TokenId.Checkident;
    }

    private bool IsChecktableToken()
    {
        return GetLookAheadTokenKind() == TokenId.Checktable;
    }

    private bool IsCleantableToken()
    {
        return GetLookAheadTokenKind() == TokenId.Cleantable;
    }

    private bool IsClonedatabaseToken()
    {
        return GetLookAheadTokenKind() == TokenId.Clonedatabase;
    }

    private bool IsDbreindexToken()
    {
        return GetLookAheadTokenKind() == TokenId.Dbreindex;
    }

    /// <summary>
    /// Another direct call to AheadIsIdentifier, giving the same result as IsIdentifierToken and
    /// IsIdentifierCheck.
    /// </summary>
    private bool IsPlainIdentifier()
    {
        return AheadIsIdentifier();
    }

    private bool IsDropcleanbuffersToken()
    {
        return GetLookAheadTokenKind() == TokenId.Dropcleanbuffers;
    }

    private bool IsFreeproccacheToken()
    {
        return GetLookAheadTokenKind() == TokenId.Freeproccache;
    }

    private bool IsFreesessioncacheToken()
    {
        return GetLookAheadTokenKind() == TokenId.Freesessioncache;
    }

    private bool IsFreesystemcacheToken()
    {
        return GetLookAheadTokenKind() == TokenId.Freesystemcache;
    }

    private bool IsHelpToken()
    {
        return GetLookAheadTokenKind() == TokenId.Help;
    }

    private bool IsInputbufferToken()
    {
        return GetLookAheadTokenKind() == TokenId.Inputbuffer;
    }

    private bool IsIndexdefragToken()
    {
        return GetLookAheadTokenKind() == TokenId.Indexdefrag;
    }

    private bool IsOpentranToken()
    {
        return GetLookAheadTokenKind() == TokenId.Opentran;
    }

    private bool IsOutputbufferToken()
    {
        return GetLookAheadTokenKind() == TokenId.Outputbuffer;
    }

    private bool IsProccacheToken()
    {
        return GetLookAheadTokenKind() == TokenId.Proccache;
    }

    private bool IsShowcontigToken()
    {
        return GetLookAheadTokenKind() == TokenId.Showcontig;
    }

    private bool IsShowStatisticsToken()
    {
        return GetLookAheadTokenKind() == TokenId.Show_Statistics;
    }

    private bool IsShrinkdatabaseToken()
    {
        return GetLookAheadTokenKind() == TokenId.Shrinkdatabase;
    }

    private bool IsShrinkfileToken()
    {
        return GetLookAheadTokenKind() == TokenId.Shrinkfile;
    }

    private bool IsSqlperfToken()
    {
        return GetLookAheadTokenKind() == TokenId.Sqlperf;
    }

    /// <summary>
    /// Tests the Dbcc kind itself rather than a command name after it. IsStatementStart also lists
    /// Dbcc.
    /// </summary>
    private bool IsDbccToken()
    {
        return GetLookAheadTokenKind() == TokenId.Dbcc;
    }

    private bool IsTraceoffToken()
    {
        return GetLookAheadTokenKind() == TokenId.Traceoff;
    }

    private bool IsTraceonToken()
    {
        return GetLookAheadTokenKind() == TokenId.Traceon;
    }

    private bool IsTracestatusToken()
    {
        return GetLookAheadTokenKind() == TokenId.Tracestatus;
    }

    private bool IsUpdateusageToken()
    {
        return GetLookAheadTokenKind() == TokenId.Updateusage;
    }

    private bool IsUseroptionsToken()
    {
        return GetLookAheadTokenKind() == TokenId.Useroptions;
    }

    private bool IsDeallocateToken()
    {
        return GetLookAheadTokenKind() == TokenId.Deallocate;
    }

    private bool IsDeclareToken()
    {
        return GetLookAheadTokenKind() == TokenId.Declare;
    }

    private bool IsDefaultKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Default;
    }

    /// <summary>
    /// Makes the same comparison as IsDefaultKeyword and IsDefaultToken.
    /// </summary>
    private bool IsDefaultKeywordAlt()
    {
        return GetLookAheadTokenKind() == TokenId.Default;
    }

    private bool IsDeleteToken()
    {
        return GetLookAheadTokenKind() == TokenId.Delete;
    }

    /// <summary>
    /// Dense_Rank is a single token kind, so one exact comparison covers it, as Cume_Dist does in
    /// IsCumeDistToken.
    /// </summary>
    private bool IsDenseRankToken()
    {
        return GetLookAheadTokenKind() == TokenId.Dense_Rank;
    }

    private bool IsDenyToken()
    {
        return GetLookAheadTokenKind() == TokenId.Deny;
    }

    private bool IsDisableToken()
    {
        return GetLookAheadTokenKind() == TokenId.Disable;
    }

    /// <summary>
    /// Distribution and Distributed are separate kinds. This check and IsDistributedToken each
    /// match only their own kind.
    /// </summary>
    private bool IsDistributionToken()
    {
        return GetLookAheadTokenKind() == TokenId.Distribution;
    }

    private bool IsDropToken()
    {
        return GetLookAheadTokenKind() == TokenId.Drop;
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

    private bool IsEncryptionKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Encryption;
    }

    /// <summary>
    /// The fourth predicate that compares against Master.
    /// </summary>
    private bool IsMasterDatabaseKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Master;
    }

    /// <summary>
    /// Gives the same answer as IsContractToken. IsSecurableKeyword also accepts Contract, among
    /// its other kinds.
    /// </summary>
    private bool IsContractKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Contract;
    }
}
