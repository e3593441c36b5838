/*
 * Answers yes-or-no questions about the next token of a T-SQL script, with one predicate for each
 * place in the grammar where the parser must choose between alternatives. Every predicate reads
 * the token kind through the inherited GetLookAheadTokenKind. It then compares that kind with one
 * TokenId, tests it against a switch of kinds, or adds a fallback through other inherited helpers
 * such as AheadIsIdentifier. The file declares no fields and no predicate calls another, so they
 * share only the base class's lookahead state and can be asked in any order. Many predicates test
 * the same kind under different names, and each copy has to be edited on its own.
 */
#pragma warning disable 162
#pragma warning disable 219
#pragma warning disable 168
#pragma warning disable 108

using System;

using Parser.TSQL.Base;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Decides whether a statement can begin at the lookahead. A listed kind keeps result true; any
    /// other kind sets it false and leaves the answer to the fallback in the return. For example,
    /// Select gives true at once, and Semicolon and OpenParen count too, so an empty statement or a
    /// parenthesised query is accepted as a start.
    /// </summary>
    private bool IsStatementStartToken()
    {
        var result = true;
        var kind = GetLookAheadTokenKind();
        switch (kind)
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
        case TokenId.Disable:
        case TokenId.Enable:
        case TokenId.Get:
        case TokenId.Go:
        case TokenId.Send:
        case TokenId.Throw:
        case TokenId.Try:
            break;
        default:
            result = false;
            break;
        }

        // Because && binds tighter than ||, this reads result || (AheadIsTokenSequence(Identifier)
        // && HasNoTrailingStatement()). The two helpers run only when the kind was not in the
        // switch, and both must hold: an Identifier sequence is a start only if
        // HasNoTrailingStatement also returns true.
        return result || AheadIsTokenSequence(TokenId.Identifier) && HasNoTrailingStatement();
    }

    private bool IsConversationToken()
    {
        return GetLookAheadTokenKind() == TokenId.Conversation;
    }

    private bool IsDialogToken()
    {
        return GetLookAheadTokenKind() == TokenId.Dialog;
    }

    /// <summary>
    /// Distributed is a different kind from Distribution, which IsDistributionToken tests, so each
    /// of the two predicates returns false for the other's token.
    /// </summary>
    private bool IsDistributedToken()
    {
        return GetLookAheadTokenKind() == TokenId.Distributed;
    }

    private bool IsAfterOrBeforeToken()
    {
        var kind = GetLookAheadTokenKind();
        return kind == TokenId.After || kind == TokenId.Before;
    }

    private bool IsBreakToken()
    {
        return GetLookAheadTokenKind() == TokenId.Break;
    }

    /// <summary>
    /// True for the five user and timestamp kinds in the switch. For any other kind the answer
    /// comes from the inherited AheadIsStatementKeyword, which is called only on that path.
    /// Current_Timestamp is accepted here and not by IsDateTimeFunctionToken.
    /// </summary>
    private bool IsUserFunctionToken()
    {
        var result = true;
        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
        case TokenId.Current_Timestamp:
        case TokenId.Current_User:
        case TokenId.Session_User:
        case TokenId.System_User:
        case TokenId.User:
            break;
        default:
            result = false;
            break;
        }

        return result || AheadIsStatementKeyword();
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
    /// Accepts the LocalVar, TempVar and Global kinds directly and otherwise falls back to
    /// AheadIsIdentifier. IsVariableTokenOrFallback tests the same way but without Global, so a
    /// Global token passes here, while there it depends on AheadIsIdentifier.
    /// </summary>
    private bool IsVariableOrGlobalToken()
    {
        var result = true;
        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
        case TokenId.LocalVar:
        case TokenId.TempVar:
        case TokenId.Global:
            break;
        default:
            result = false;
            break;
        }

        return result || AheadIsIdentifier();
    }

    /// <summary>
    /// Compares with TokenId.Master, as IsMasterOptionToken, IsMasterSourceToken,
    /// IsMasterKeywordToken and IsMasterClauseToken also do.
    /// </summary>
    private bool IsMasterToken()
    {
        return GetLookAheadTokenKind() == TokenId.Master;
    }

    /// <summary>
    /// Both All and Symmetric pass here, while IsSymmetricToken accepts only Symmetric, so the two
    /// disagree on an All token.
    /// </summary>
    private bool IsAllOrSymmetricToken()
    {
        var kind = GetLookAheadTokenKind();
        return kind == TokenId.All || kind == TokenId.Symmetric;
    }

    /// <summary>
    /// Accepts only Clustered or Heap. IsClusteredOrNonclusteredIndexToken also accepts Clustered
    /// but not Heap.
    /// </summary>
    private bool IsClusteredOrHeapToken()
    {
        var kind = GetLookAheadTokenKind();
        return kind == TokenId.Clustered || kind == TokenId.Heap;
    }

    /// <summary>
    /// Accepts Constraint, Default, Primary and Unique, with no identifier fallback. It differs
    /// from IsConstraintIndexKeyOnlyToken by one kind, Default here and Index there, so an Index
    /// token gives false here and true there.
    /// </summary>
    private bool IsConstraintOrDefaultKeyToken()
    {
        var result = true;
        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
        case TokenId.Constraint:
        case TokenId.Default:
        case TokenId.Primary:
        case TokenId.Unique:
            break;
        default:
            result = false;
            break;
        }

        return result;
    }

    /// <summary>
    /// Ignores the token kind and forwards to AheadIsIdentifier. IsDelimitedOrFallbackToken and
    /// IsDbccFallbackToken have the same body.
    /// </summary>
    private bool IsIdentifierFallbackToken()
    {
        return AheadIsIdentifier();
    }

    /// <summary>
    /// Same test as IsIndexKeywordToken, IsIndexOptionToken and IsIndexClauseToken.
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
    /// Recognises six date and time function kinds. No fallback runs, so any other token, an
    /// identifier included, yields false.
    /// </summary>
    private bool IsDateTimeFunctionToken()
    {
        var result = true;
        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
        case TokenId.Current_Timezone:
        case TokenId.Getdate:
        case TokenId.Getutcdate:
        case TokenId.Sysdatetime:
        case TokenId.Sysdatetimeoffset:
        case TokenId.Sysutcdatetime:
            break;
        default:
            result = false;
            break;
        }

        return result;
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

    /// <summary>
    /// Same comparison as IsCreateKeywordToken.
    /// </summary>
    private bool IsCreateToken()
    {
        return GetLookAheadTokenKind() == TokenId.Create;
    }

    /// <summary>
    /// The predicates from Aggregate through Cryptographic are repeated later with a Keyword
    /// suffix, and each copy compares with the same TokenId as its counterpart here.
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

    /// <summary>
    /// Encryption is also tested by IsEncryptionKeywordToken and IsEncryptionOptionToken.
    /// </summary>
    private bool IsEncryptionToken()
    {
        return GetLookAheadTokenKind() == TokenId.Encryption;
    }

    private bool IsMasterOptionToken()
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
    /// Accepts Dot, LocalVar, TempVar and Multiplication, then falls back to AheadIsIdentifier.
    /// IsDataTypeOrVariableToken lists the same four kinds at the head of its switch and also falls
    /// back to AheadIsIdentifier.
    /// </summary>
    private bool IsDotOrVariableToken()
    {
        var result = true;
        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
        case TokenId.Dot:
        case TokenId.LocalVar:
        case TokenId.TempVar:
        case TokenId.Multiplication:
            break;
        default:
            result = false;
            break;
        }

        return result || AheadIsIdentifier();
    }

    /// <summary>
    /// Only Edition, Maxsize and Service_Objective pass. There is no fallback, so an option name
    /// without its own kind returns false.
    /// </summary>
    private bool IsDatabaseSizeOptionToken()
    {
        var result = true;
        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
        case TokenId.Edition:
        case TokenId.Maxsize:
        case TokenId.Service_Objective:
            break;
        default:
            result = false;
            break;
        }

        return result;
    }

    /// <summary>
    /// Same test as IsDefaultKeywordToken, IsDefaultOptionToken and IsDefaultClauseToken.
    /// </summary>
    private bool IsDefaultToken()
    {
        return GetLookAheadTokenKind() == TokenId.Default;
    }

    /// <summary>
    /// Most predicates from Endpoint through Role are repeated later in the same order with
    /// Keyword, Option or Clause suffixes. The exceptions are marked where they occur.
    /// </summary>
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

    /// <summary>
    /// Same test as IsTableKeywordToken and IsTableOptionToken.
    /// </summary>
    private bool IsTableToken()
    {
        return GetLookAheadTokenKind() == TokenId.Table;
    }

    private bool IsCatalogToken()
    {
        return GetLookAheadTokenKind() == TokenId.Catalog;
    }

    private bool IsIndexKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Index;
    }

    private bool IsStoplistToken()
    {
        return GetLookAheadTokenKind() == TokenId.Stoplist;
    }

    /// <summary>
    /// Same comparison as IsFunctionKeywordToken, IsFunctionOptionToken and IsFunctionClauseToken.
    /// </summary>
    private bool IsFunctionToken()
    {
        return GetLookAheadTokenKind() == TokenId.Function;
    }

    /// <summary>
    /// Accepts Clustered, Index or Nonclustered directly. For any other kind it is true only when
    /// AheadIsTokenSequence(Special) holds and AheadTwoIs(Columnstore) also holds; &amp;&amp; binds
    /// before ||, so those two helpers run only for unlisted kinds. Its later counterpart,
    /// IsIndexClauseToken, accepts only Index, so a Clustered token passes here and fails there.
    /// </summary>
    private bool IsClusteredOrNonclusteredIndexToken()
    {
        var result = true;
        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
        case TokenId.Clustered:
        case TokenId.Index:
        case TokenId.Nonclustered:
            break;
        default:
            result = false;
            break;
        }

        return result || AheadIsTokenSequence(TokenId.Special) && AheadTwoIs(TokenId.Columnstore);
    }

    private bool IsLoginToken()
    {
        return GetLookAheadTokenKind() == TokenId.Login;
    }

    private bool IsMasterSourceToken()
    {
        return GetLookAheadTokenKind() == TokenId.Master;
    }

    /// <summary>
    /// Materialized has no later copy, unlike the predicates around it.
    /// </summary>
    private bool IsMaterializedToken()
    {
        return GetLookAheadTokenKind() == TokenId.Materialized;
    }

    private bool IsMessageToken()
    {
        return GetLookAheadTokenKind() == TokenId.Message;
    }

    private bool IsFunctionKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Function;
    }

    private bool IsSchemeToken()
    {
        return GetLookAheadTokenKind() == TokenId.Scheme;
    }

    /// <summary>
    /// Accepts either Procedure or Proc. IsProcedureToken, in the matching later position, accepts
    /// only Procedure, so a Proc token gives true here and false there.
    /// </summary>
    private bool IsFirstOrSecondSpecialToken()
    {
        var kind = GetLookAheadTokenKind();
        return kind == TokenId.Procedure || kind == TokenId.Proc;
    }

    private bool IsQueueToken()
    {
        return GetLookAheadTokenKind() == TokenId.Queue;
    }

    private bool IsRemoteToken()
    {
        return GetLookAheadTokenKind() == TokenId.Remote;
    }

    /// <summary>
    /// Same test as IsResourceToken, IsResourceOptionToken and IsResourceClauseToken.
    /// </summary>
    private bool IsResourceKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Resource;
    }

    /// <summary>
    /// Same test as IsRoleKeywordToken and IsRoleClauseToken.
    /// </summary>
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

    /// <summary>
    /// Has the same body as IsIdentifierFallbackToken: the inherited identifier check alone
    /// decides.
    /// </summary>
    private bool IsDelimitedOrFallbackToken()
    {
        return AheadIsIdentifier();
    }

    private bool IsAddToken()
    {
        return GetLookAheadTokenKind() == TokenId.Add;
    }

    private bool IsRoleKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Role;
    }

    private bool IsServiceToken()
    {
        return GetLookAheadTokenKind() == TokenId.Service;
    }

    private bool IsCreateKeywordToken()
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

    private bool IsTableKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Table;
    }

    /// <summary>
    /// Accepts Constraint, Index, Primary and Unique, and falls back to AheadIsIdentifier.
    /// IsConstraintIndexKeyOnlyToken has the same switch but no fallback, so the two can differ
    /// whenever AheadIsIdentifier accepts the lookahead.
    /// </summary>
    private bool IsConstraintIndexKeyToken()
    {
        var result = true;
        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
        case TokenId.Constraint:
        case TokenId.Index:
        case TokenId.Primary:
        case TokenId.Unique:
            break;
        default:
            result = false;
            break;
        }

        return result || AheadIsIdentifier();
    }

    /// <summary>
    /// Returns the switch result alone. Any kind outside the four gives false, even where
    /// IsConstraintIndexKeyToken returns true through its fallback.
    /// </summary>
    private bool IsConstraintIndexKeyOnlyToken()
    {
        var result = true;
        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
        case TokenId.Constraint:
        case TokenId.Index:
        case TokenId.Primary:
        case TokenId.Unique:
            break;
        default:
            result = false;
            break;
        }

        return result;
    }

    private bool IsTriggerToken()
    {
        return GetLookAheadTokenKind() == TokenId.Trigger;
    }

    /// <summary>
    /// A User token passes this check and also IsUserFunctionToken, which accepts other kinds as
    /// well.
    /// </summary>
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
    /// Accepts Primary or Xml. IsXmlToken accepts only Xml, and Xml is also listed in the switch of
    /// IsDataTypeTokenNoVariables.
    /// </summary>
    private bool IsPrimaryOrXmlToken()
    {
        var kind = GetLookAheadTokenKind();
        return kind == TokenId.Primary || kind == TokenId.Xml;
    }

    private bool IsXmlToken()
    {
        return GetLookAheadTokenKind() == TokenId.Xml;
    }

    /// <summary>
    /// The comparisons run left to right, and AheadIsIdentifier runs only when neither variable
    /// kind matches.
    /// </summary>
    private bool IsVariableTokenOrFallback()
    {
        var kind = GetLookAheadTokenKind();
        return kind == TokenId.LocalVar || kind == TokenId.TempVar || AheadIsIdentifier();
    }

    private bool IsCumeDistToken()
    {
        return GetLookAheadTokenKind() == TokenId.Cume_Dist;
    }

    /// <summary>
    /// Cursor, Insensitive and Scroll pass, with no fallback. Cursor is also in the switch of
    /// IsDataTypeOrVariableToken, so both predicates are true for it.
    /// </summary>
    private bool IsCursorOptionToken()
    {
        var result = true;
        var kind = GetLookAheadTokenKind();
        switch (kind)
        {
        case TokenId.Cursor:
        case TokenId.Insensitive:
        case TokenId.Scroll:
            break;
        default:
            result = false;
            break;
        }

        return result;
    }

    /// <summary>
    /// The widest of the type checks. Its switch covers Dot, LocalVar, TempVar, Multiplication,
    /// Cursor, Table and the built-in type kinds. An unlisted kind falls through to
    /// AheadIsIdentifier and then to AheadIsDataTypeName, each called only if everything before it
    /// failed. For example, Sysname and Rowversion pass the switch, while Xml is not listed and
    /// depends on the two helpers.
    /// </summary>
    private bool IsDataTypeOrVariableToken()
    {
        var result = true;
        var kind = GetLookAheadTokenKind();
        switch (kind)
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
            break;
        default:
            result = false;
            break;
        }

        return result || AheadIsIdentifier() || AheadIsDataTypeName();
    }

    /// <summary>
    /// Narrower than IsDataTypeOrVariableToken: it has no Dot, variable, Multiplication, Cursor or
    /// Table kinds, and no identifier fallback. Its list also leaves out Character, Dec, Rowversion
    /// and Sysname but adds Xml. Unlisted kinds are left to AheadIsDataTypeName alone, so Dec
    /// passes only if that helper accepts it.
    /// </summary>
    private bool IsDataTypeTokenNoVariables()
    {
        var result = true;
        var kind = GetLookAheadTokenKind();
        switch (kind)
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
            break;
        default:
            result = false;
            break;
        }

        return result || AheadIsDataTypeName();
    }

    /// <summary>
    /// The predicates from Checkalloc to Useroptions each compare the lookahead with one DBCC
    /// command kind and have no fallback. IsDbccFallbackToken leaves any other command name to
    /// AheadIsIdentifier.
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
    /// Ignores the token kind and defers to AheadIsIdentifier, like IsIdentifierFallbackToken.
    /// </summary>
    private bool IsDbccFallbackToken()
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
    /// Tests a kind that IsStatementStartToken also lists in its switch, so a Dbcc token passes
    /// both.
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

    /// <summary>
    /// Deallocate, Declare, Delete, Deny, Disable and Drop are each tested alone by the predicates
    /// here, and all six are also listed in IsStatementStartToken's switch.
    /// </summary>
    private bool IsDeallocateToken()
    {
        return GetLookAheadTokenKind() == TokenId.Deallocate;
    }

    private bool IsDeclareToken()
    {
        return GetLookAheadTokenKind() == TokenId.Declare;
    }

    /// <summary>
    /// IsDefaultKeywordToken and IsDefaultOptionToken are two more copies of the Default
    /// comparison.
    /// </summary>
    private bool IsDefaultKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Default;
    }

    private bool IsDefaultOptionToken()
    {
        return GetLookAheadTokenKind() == TokenId.Default;
    }

    private bool IsDeleteToken()
    {
        return GetLookAheadTokenKind() == TokenId.Delete;
    }

    /// <summary>
    /// Dense_Rank is matched only by its own kind. Like IsCumeDistToken, this predicate has no
    /// fallback.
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

    private bool IsDistributionToken()
    {
        return GetLookAheadTokenKind() == TokenId.Distribution;
    }

    private bool IsDropToken()
    {
        return GetLookAheadTokenKind() == TokenId.Drop;
    }

    /// <summary>
    /// The Keyword copies of the Aggregate-to-Cryptographic predicates begin here, each comparing
    /// with the same TokenId as its earlier counterpart.
    /// </summary>
    private bool IsAggregateKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Aggregate;
    }

    private bool IsApplicationKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Application;
    }

    private bool IsAssemblyKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Assembly;
    }

    private bool IsAsymmetricKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Asymmetric;
    }

    private bool IsAvailabilityKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Availability;
    }

    private bool IsBrokerKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Broker;
    }

    private bool IsCertificateKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Certificate;
    }

    private bool IsEncryptionKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Encryption;
    }

    private bool IsMasterKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Master;
    }

    private bool IsContractKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Contract;
    }

    private bool IsCredentialKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Credential;
    }

    private bool IsCryptographicKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Cryptographic;
    }

    /// <summary>
    /// Accepts If or, failing that, whatever AheadIsIdentifier accepts. The helper runs only when
    /// the kind is not If.
    /// </summary>
    private bool IsIfOrFallbackToken()
    {
        return GetLookAheadTokenKind() == TokenId.If || AheadIsIdentifier();
    }

    private bool IsAuditToken()
    {
        return GetLookAheadTokenKind() == TokenId.Audit;
    }

    private bool IsEncryptionOptionToken()
    {
        return GetLookAheadTokenKind() == TokenId.Encryption;
    }

    private bool IsScopedToken()
    {
        return GetLookAheadTokenKind() == TokenId.Scoped;
    }

    private bool IsDefaultClauseToken()
    {
        return GetLookAheadTokenKind() == TokenId.Default;
    }

    /// <summary>
    /// The later copies of the Endpoint-to-Role predicates begin here. Materialized has no copy in
    /// this run.
    /// </summary>
    private bool IsEndpointKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Endpoint;
    }

    private bool IsNotificationKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Notification;
    }

    private bool IsSessionKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Session;
    }

    private bool IsDataKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Data;
    }

    private bool IsFileKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.File;
    }

    private bool IsLanguageKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Language;
    }

    private bool IsLibraryKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Library;
    }

    private bool IsResourceOptionToken()
    {
        return GetLookAheadTokenKind() == TokenId.Resource;
    }

    private bool IsTableOptionToken()
    {
        return GetLookAheadTokenKind() == TokenId.Table;
    }

    private bool IsCatalogKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Catalog;
    }

    private bool IsIndexOptionToken()
    {
        return GetLookAheadTokenKind() == TokenId.Index;
    }

    private bool IsStoplistKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Stoplist;
    }

    private bool IsFunctionOptionToken()
    {
        return GetLookAheadTokenKind() == TokenId.Function;
    }

    /// <summary>
    /// Only Index passes, unlike IsClusteredOrNonclusteredIndexToken in the matching earlier
    /// position, which also takes Clustered, Nonclustered and the Special-then-Columnstore
    /// sequence.
    /// </summary>
    private bool IsIndexClauseToken()
    {
        return GetLookAheadTokenKind() == TokenId.Index;
    }

    private bool IsLoginKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Login;
    }

    private bool IsMasterClauseToken()
    {
        return GetLookAheadTokenKind() == TokenId.Master;
    }

    private bool IsMessageKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Message;
    }

    private bool IsFunctionClauseToken()
    {
        return GetLookAheadTokenKind() == TokenId.Function;
    }

    private bool IsSchemeKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Scheme;
    }

    /// <summary>
    /// Only Procedure is compared, so a Proc token fails here even though
    /// IsFirstOrSecondSpecialToken accepts it.
    /// </summary>
    private bool IsProcedureToken()
    {
        return GetLookAheadTokenKind() == TokenId.Procedure;
    }

    private bool IsQueueKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Queue;
    }

    private bool IsRemoteKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Remote;
    }

    private bool IsResourceClauseToken()
    {
        return GetLookAheadTokenKind() == TokenId.Resource;
    }

    /// <summary>
    /// Same test as IsRoleToken and IsRoleKeywordToken.
    /// </summary>
    private bool IsRoleClauseToken()
    {
        return GetLookAheadTokenKind() == TokenId.Role;
    }
}
#pragma warning restore 108
#pragma warning restore 168
#pragma warning restore 219
#pragma warning restore 162
