/*
 * Reports whether the next token can begin a given grammar branch: an expression or operand, a
 * literal, a variable, an option list, or a particular keyword clause. Every method reads the next
 * token's kind once through GetLookAheadTokenKind and compares it with a fixed set of TokenId
 * values. The broader expression checks then fall back to helper predicates such as
 * AheadIsIdentifier and AheadIsTableFunctionCall for cases the kind list leaves out. None of these
 * methods writes any state, so they can be called in any order and any number of times. Several
 * checks repeat the same long token list, so a change to what may start an expression has to be
 * made in each copy.
 */
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead {
    // Lookahead token checks.

    // tokens that can begin an expression
    private bool IsExpressionStart() {
        // Read once into a local so every comparison below tests the same token kind, rather than
        // asking for the lookahead again for each one.
        TokenId token = GetLookAheadTokenKind();
        // These are the one-token starts: literals, local and temp variables, the prefix operators
        // Addition, Subtraction and BitwiseNot, Multiplication, Dot, an opening paren or brace,
        // CASE, NOT, NULL and the user and timestamp keywords. The identical list appears in
        // IsScalarExpressionStart, IsExpressionOperandStart and IsFullExpressionStart.
        bool isDotOrLiteral =
            token == TokenId.Dot ||
            token == TokenId.HexIntegerLiteral ||
            token == TokenId.LocalVar ||
            token == TokenId.MoneyLiteral ||
            token == TokenId.OpenBrace ||
            token == TokenId.OpenParen ||
            token == TokenId.StringLiteral ||
            token == TokenId.TempVar ||
            token == TokenId.Addition ||
            token == TokenId.BitwiseNot ||
            token == TokenId.IntegerLiteral ||
            token == TokenId.Multiplication ||
            token == TokenId.RealLiteral ||
            token == TokenId.Subtraction ||
            token == TokenId.Case ||
            token == TokenId.Current_Timestamp ||
            token == TokenId.Current_User ||
            token == TokenId.Not ||
            token == TokenId.Null ||
            token == TokenId.Session_User ||
            token == TokenId.System_User ||
            token == TokenId.User;
        // If no listed kind matches, the helpers are tried left to right and || stops at the first
        // that returns true. For example, an identifier token is accepted by AheadIsIdentifier
        // before the table-function, statement-keyword or ranking-function checks are reached.
        return isDotOrLiteral || AheadIsIdentifier() ||
               AheadIsTableFunctionCall() || AheadIsExpressionStart() ||
               AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }

    // GROUPING keyword check
    private bool IsGrouping() => GetLookAheadTokenKind() == TokenId.Grouping;

    // HEX integer literal
    private bool IsHexIntegerLiteral() => GetLookAheadTokenKind() == TokenId.HexIntegerLiteral;

    // identifier ahead
    private bool IsBareLookahead() => AheadIsIdentifier();

    // local/temp variable
    private bool IsVariableReference() {
        TokenId token = GetLookAheadTokenKind();
        // Accepts LocalVar or TempVar by kind, and otherwise whatever AheadIsIdentifier accepts.
        // Unlike IsVariableOrGlobal, a Global token returns false here.
        return token == TokenId.LocalVar || token == TokenId.TempVar ||
               AheadIsIdentifier();
    }

    // IDENTITY keyword
    private bool IsIdentity() => GetLookAheadTokenKind() == TokenId.Identity;

    // IDENTITY keyword (alternative check)
    private bool IsIdentitySpec() => GetLookAheadTokenKind() == TokenId.Identity;

    // IF keyword
    private bool IsIfKeyword() => GetLookAheadTokenKind() == TokenId.If;

    // index option keyword
    private bool IsIndexOption() {
        // There are seventeen option keywords here. IsIndexRebuildOption holds a subset that
        // leaves out Compression_Delay, Drop_Existing and Optimize_For_Sequential_Key, so those
        // three pass this check but fail that one.
        TokenId token = GetLookAheadTokenKind();
        return token == TokenId.Fillfactor ||
               token == TokenId.Allow_Page_Locks ||
               token == TokenId.Allow_Row_Locks ||
               token == TokenId.Compression_Delay ||
               token == TokenId.Data_Compression ||
               token == TokenId.Drop_Existing ||
               token == TokenId.Ignore_Dup_Key ||
               token == TokenId.Max_Duration ||
               token == TokenId.Maxdop ||
               token == TokenId.Online ||
               token == TokenId.Optimize_For_Sequential_Key ||
               token == TokenId.Pad_Index ||
               token == TokenId.Resumable ||
               token == TokenId.Sort_In_Tempdb ||
               token == TokenId.Statistics_Incremental ||
               token == TokenId.Statistics_Norecompute ||
               token == TokenId.Xml_Compression;
    }

    // operand start
    private bool IsOperandStart() {
        // The kind is read before the chain so all comparisons share one read.
        // AheadIsTokenSequence and the later helpers run only when none of the listed kinds
        // matched.
        TokenId token = GetLookAheadTokenKind();
        // This is the same one-token list as IsExpressionStart except that Not is absent, so a NOT
        // token passes only if a helper accepts it. The extra AheadIsTokenSequence call receives
        // the raw value 206 cast to TokenId, not a named member, and it runs before
        // AheadIsIdentifier.
        return token == TokenId.Dot ||
               token == TokenId.HexIntegerLiteral ||
               token == TokenId.LocalVar ||
               token == TokenId.MoneyLiteral ||
               token == TokenId.OpenBrace ||
               token == TokenId.OpenParen ||
               token == TokenId.StringLiteral ||
               token == TokenId.TempVar ||
               token == TokenId.Addition ||
               token == TokenId.BitwiseNot ||
               token == TokenId.IntegerLiteral ||
               token == TokenId.Multiplication ||
               token == TokenId.RealLiteral ||
               token == TokenId.Subtraction ||
               token == TokenId.Case ||
               token == TokenId.Current_Timestamp ||
               token == TokenId.Current_User ||
               token == TokenId.Null ||
               token == TokenId.Session_User ||
               token == TokenId.System_User ||
               token == TokenId.User ||
               AheadIsTokenSequence((TokenId)206) ||
               AheadIsIdentifier() ||
               AheadIsTableFunctionCall() || AheadIsExpressionStart() ||
               AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }

    // INSERT keyword
    private bool IsInsertKeyword() => GetLookAheadTokenKind() == TokenId.Insert;

    // integer literal
    private bool IsIntegerLiteral() => GetLookAheadTokenKind() == TokenId.IntegerLiteral;

    // ISJSON keyword
    private bool IsJsonPredicate() => GetLookAheadTokenKind() == TokenId.Isjson;

    // string literal
    private bool IsStringLiteral() => GetLookAheadTokenKind() == TokenId.StringLiteral;

    // JSON_OBJECT keyword
    private bool IsJsonObjectKeyword() => GetLookAheadTokenKind() == TokenId.Json_Object;

    // scalar expression begin
    private bool IsScalarExpressionStart() {
        TokenId token = GetLookAheadTokenKind();
        // The token set and the helper calls, in the same order, are identical to
        // IsExpressionStart and IsFullExpressionStart. Editing one copy does not change the
        // others.
        return token == TokenId.Dot ||
               token == TokenId.HexIntegerLiteral ||
               token == TokenId.LocalVar ||
               token == TokenId.MoneyLiteral ||
               token == TokenId.OpenBrace ||
               token == TokenId.OpenParen ||
               token == TokenId.StringLiteral ||
               token == TokenId.TempVar ||
               token == TokenId.Addition ||
               token == TokenId.BitwiseNot ||
               token == TokenId.IntegerLiteral ||
               token == TokenId.Multiplication ||
               token == TokenId.RealLiteral ||
               token == TokenId.Subtraction ||
               token == TokenId.Case ||
               token == TokenId.Current_Timestamp ||
               token == TokenId.Current_User ||
               token == TokenId.Not ||
               token == TokenId.Null ||
               token == TokenId.Session_User ||
               token == TokenId.System_User ||
               token == TokenId.User ||
               AheadIsIdentifier() ||
               AheadIsTableFunctionCall() || AheadIsExpressionStart() ||
               AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }

    // QUERY keyword
    private bool IsQueryKeyword() => GetLookAheadTokenKind() == TokenId.Query;

    // STATS keyword
    private bool IsStatsKeyword() => GetLookAheadTokenKind() == TokenId.Stats;

    // label name
    private bool IsLabelName() => GetLookAheadTokenKind() == TokenId.LabelName;

    // LAG keyword
    private bool IsLagFunction() => GetLookAheadTokenKind() == TokenId.Lag;

    // LAST_VALUE keyword
    private bool IsLastValueFunction() => GetLookAheadTokenKind() == TokenId.Last_Value;

    // LEAD keyword
    private bool IsLeadFunction() => GetLookAheadTokenKind() == TokenId.Lead;

    // LEDGER keyword
    private bool IsLedgerKeyword() => GetLookAheadTokenKind() == TokenId.Ledger;

    // LEFT keyword
    private bool IsLeftKeyword() => GetLookAheadTokenKind() == TokenId.Left;

    // LOCAL_VAR
    private bool IsLocalVariable() => GetLookAheadTokenKind() == TokenId.LocalVar;

    // LOCAL_VAR
    private bool IsLocalVariableToken() => GetLookAheadTokenKind() == TokenId.LocalVar;

    // DURABILITY / MEMORY_OPTIMIZED / SYSTEM_VERSIONING keyword
    private bool IsTableStorageOption() {
        TokenId token = GetLookAheadTokenKind();
        // Exactly three kinds pass: Durability, Memory_Optimized and System_Versioning. Any other
        // kind returns false, including an identifier.
        return token == TokenId.Durability ||
               token == TokenId.Memory_Optimized ||
               token == TokenId.System_Versioning;
    }

    // MERGE keyword
    private bool IsMergeKeyword() => GetLookAheadTokenKind() == TokenId.Merge;

    // MIRROR keyword
    private bool IsMirrorKeyword() => GetLookAheadTokenKind() == TokenId.Mirror;

    // MONEY_LITERAL
    private bool IsMoneyLiteral() => GetLookAheadTokenKind() == TokenId.MoneyLiteral;

    // NEXT keyword
    private bool IsNextKeyword() => GetLookAheadTokenKind() == TokenId.Next;

    // NTILE keyword
    private bool IsNtileFunction() => GetLookAheadTokenKind() == TokenId.Ntile;

    // numeric literal (hex, money, integer, real)
    private bool IsNumericLiteral() {
        TokenId token = GetLookAheadTokenKind();
        // Only unsigned literal kinds pass. For input -1 the next token is Subtraction, so this
        // returns false, while IsNumericOrSignedStart returns true.
        return token == TokenId.HexIntegerLiteral ||
               token == TokenId.MoneyLiteral ||
               token == TokenId.IntegerLiteral ||
               token == TokenId.RealLiteral;
    }

    // OPEN_BRACE
    private bool IsOpenBrace() => GetLookAheadTokenKind() == TokenId.OpenBrace;

    // ON keyword
    private bool IsOnKeyword() => GetLookAheadTokenKind() == TokenId.On;

    // ON/OFF toggle
    private bool IsOnOrOff() {
        TokenId token = GetLookAheadTokenKind();
        // Only the two switch keywords pass. A string literal such as 'ON' or an integer such as 1
        // returns false.
        return token == TokenId.Off || token == TokenId.On;
    }

    // OPEN keyword
    private bool IsOpenKeyword() => GetLookAheadTokenKind() == TokenId.Open;

    // variable reference (LOCAL_VAR, TEMP_VAR, GLOBAL)
    private bool IsVariableOrGlobal() {
        TokenId token = GetLookAheadTokenKind();
        // This is IsVariableReference plus TokenId.Global. A name accepted by AheadIsIdentifier
        // also passes, so a true result does not by itself mean a variable token follows.
        return token == TokenId.LocalVar || token == TokenId.TempVar ||
               token == TokenId.Global || AheadIsIdentifier();
    }

    // OPENDATASOURCE keyword
    private bool IsOpenDataSourceKeyword() => GetLookAheadTokenKind() == TokenId.Opendatasource;

    // MASTER keyword
    private bool IsMasterKeyword2() => GetLookAheadTokenKind() == TokenId.Master;

    // OPENQUERY keyword
    private bool IsOpenQueryKeyword() => GetLookAheadTokenKind() == TokenId.Openquery;

    // OPENROWSET keyword
    private bool IsOpenRowsetKeyword() => GetLookAheadTokenKind() == TokenId.Openrowset;

    // SYMMETRIC keyword
    private bool IsSymmetricKeyword2() => GetLookAheadTokenKind() == TokenId.Symmetric;

    // OPTION keyword
    private bool IsOptionKeyword() => GetLookAheadTokenKind() == TokenId.Option;

    // OUTPUT keyword
    private bool IsOutputKeyword() => GetLookAheadTokenKind() == TokenId.Output;

    // OVER keyword
    private bool IsOverKeyword() => GetLookAheadTokenKind() == TokenId.Over;

    // OPEN_PAREN
    private bool IsOpenParen2() => GetLookAheadTokenKind() == TokenId.OpenParen;

    // OPEN_PAREN
    private bool IsOpenParenToken() => GetLookAheadTokenKind() == TokenId.OpenParen;

    // PARSE keyword
    private bool IsParseKeyword() => GetLookAheadTokenKind() == TokenId.Parse;

    // PARTITION keyword
    private bool IsPartitionKeyword() => GetLookAheadTokenKind() == TokenId.Partition;

    // DOLLAR_PARTITION
    private bool IsDollarPartition() => GetLookAheadTokenKind() == TokenId.DollarPartition;

    // MUST_CHANGE or UNLOCK keyword (password option)
    private bool IsPasswordOption() {
        TokenId token = GetLookAheadTokenKind();
        // Either Must_Change or Unlock alone makes this true; nothing about the tokens after it is
        // examined.
        return token == TokenId.Must_Change || token == TokenId.Unlock;
    }

    /// <summary>
    /// Unlike the equality checks, this accepts every TokenId whose underlying value lies between
    /// Date and Timestamp inclusive. The result therefore depends on the enum's declaration order:
    /// adding or moving members between those two changes which tokens pass.
    /// </summary>
    private bool IsTokenPairRange() {
        TokenId token = GetLookAheadTokenKind();
        return token >= TokenId.Date && token <= TokenId.Timestamp;
    }

    // PERCENT_RANK keyword
    private bool IsPercentRankFunction() => GetLookAheadTokenKind() == TokenId.Percent_Rank;

    // PERIOD keyword
    private bool IsPeriod() => GetLookAheadTokenKind() == TokenId.Period;

    // permission keyword
    private bool IsStatementKeyword() {
        TokenId token = GetLookAheadTokenKind();
        // Twenty-six statement and permission keywords are matched by kind alone. Insert, Select,
        // Receive, Send, Shutdown and Create also have their own single-keyword checks, so those
        // tokens satisfy both this method and the narrower one.
        return token == TokenId.Alter || token == TokenId.Backup || token == TokenId.Checkpoint ||
               token == TokenId.Create || token == TokenId.Delete || token == TokenId.Exec ||
               token == TokenId.Execute || token == TokenId.Insert || token == TokenId.Kill ||
               token == TokenId.References || token == TokenId.Select || token == TokenId.Shutdown ||
               token == TokenId.Update || token == TokenId.View ||
               token == TokenId.Administer || token == TokenId.Authenticate ||
               token == TokenId.Connect || token == TokenId.Control || token == TokenId.Impersonate ||
               token == TokenId.Receive || token == TokenId.Send || token == TokenId.Showplan ||
               token == TokenId.Subscribe || token == TokenId.Take || token == TokenId.Unmask ||
               token == TokenId.Unsafe;
    }

    // PRINT keyword
    private bool IsPrintKeyword() => GetLookAheadTokenKind() == TokenId.Print;

    // WITH keyword
    private bool IsWithKeyword() => GetLookAheadTokenKind() == TokenId.With;

    // LOCAL_VAR
    private bool IsLocalVariableStart() => GetLookAheadTokenKind() == TokenId.LocalVar;

    // OPEN_PAREN or SELECT
    private bool IsSubqueryStart() {
        TokenId token = GetLookAheadTokenKind();
        // OpenParen is accepted as well as Select, so a parenthesized expression also makes this
        // true. IsParenthesizedOrSelect tests exactly the same two kinds.
        return token == TokenId.OpenParen || token == TokenId.Select;
    }

    // SELECT keyword
    private bool IsSelectKeyword() => GetLookAheadTokenKind() == TokenId.Select;

    // MOVE/REBUILD/REORGANIZE
    private bool IsIndexOperation() {
        TokenId token = GetLookAheadTokenKind();
        // Move, Rebuild or Reorganize each passes on the first token alone, whatever follows.
        return token == TokenId.Move || token == TokenId.Rebuild || token == TokenId.Reorganize;
    }

    // RAISERROR keyword
    private bool IsRaiserrorKeyword() => GetLookAheadTokenKind() == TokenId.Raiserror;

    // expression operand begin
    private bool IsExpressionOperandStart() {
        TokenId token = GetLookAheadTokenKind();
        // This has the same token list and helper calls as IsExpressionStart, including Not. It
        // differs from IsOperandStart, which omits Not and adds AheadIsTokenSequence.
        return token == TokenId.Dot ||
               token == TokenId.HexIntegerLiteral ||
               token == TokenId.LocalVar ||
               token == TokenId.MoneyLiteral ||
               token == TokenId.OpenBrace ||
               token == TokenId.OpenParen ||
               token == TokenId.StringLiteral ||
               token == TokenId.TempVar ||
               token == TokenId.Addition ||
               token == TokenId.BitwiseNot ||
               token == TokenId.IntegerLiteral ||
               token == TokenId.Multiplication ||
               token == TokenId.RealLiteral ||
               token == TokenId.Subtraction ||
               token == TokenId.Case ||
               token == TokenId.Current_Timestamp ||
               token == TokenId.Current_User ||
               token == TokenId.Not ||
               token == TokenId.Null ||
               token == TokenId.Session_User ||
               token == TokenId.System_User ||
               token == TokenId.User ||
               AheadIsIdentifier() ||
               AheadIsTableFunctionCall() || AheadIsExpressionStart() ||
               AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }

    // RANK keyword
    private bool IsRankFunction() => GetLookAheadTokenKind() == TokenId.Rank;

    // REAL_LITERAL
    private bool IsRealLiteral() => GetLookAheadTokenKind() == TokenId.RealLiteral;

    // index rebuild option keyword
    private bool IsIndexRebuildOption() {
        TokenId token = GetLookAheadTokenKind();
        // All fourteen kinds here also pass IsIndexOption, so a token accepted by this check is
        // always accepted there too, but not the reverse.
        return token == TokenId.Fillfactor ||
               token == TokenId.Allow_Page_Locks ||
               token == TokenId.Allow_Row_Locks ||
               token == TokenId.Data_Compression ||
               token == TokenId.Ignore_Dup_Key ||
               token == TokenId.Max_Duration ||
               token == TokenId.Maxdop ||
               token == TokenId.Online ||
               token == TokenId.Pad_Index ||
               token == TokenId.Resumable ||
               token == TokenId.Sort_In_Tempdb ||
               token == TokenId.Statistics_Incremental ||
               token == TokenId.Statistics_Norecompute ||
               token == TokenId.Xml_Compression;
    }

    // RECEIVE keyword
    private bool IsReceiveKeyword() => GetLookAheadTokenKind() == TokenId.Receive;

    // RECONFIGURE keyword
    private bool IsReconfigureKeyword() => GetLookAheadTokenKind() == TokenId.Reconfigure;

    // REMOTE_DATA_ARCHIVE keyword
    private bool IsRemoteDataArchiveKeyword() => GetLookAheadTokenKind() == TokenId.Remote_Data_Archive;

    // RESTORE keyword
    private bool IsRestoreKeyword() => GetLookAheadTokenKind() == TokenId.Restore;

    // RETURN keyword
    private bool IsReturnKeyword() => GetLookAheadTokenKind() == TokenId.Return;

    // REVERT keyword
    private bool IsRevertKeyword() => GetLookAheadTokenKind() == TokenId.Revert;

    // REVOKE keyword
    private bool IsRevokeKeyword() => GetLookAheadTokenKind() == TokenId.Revoke;

    // RIGHT keyword
    private bool IsRightKeyword() => GetLookAheadTokenKind() == TokenId.Right;

    // ROLLBACK keyword
    private bool IsRollbackKeyword() => GetLookAheadTokenKind() == TokenId.Rollback;

    // CUBE/ROLLUP keyword
    private bool IsGroupingSetKeyword() {
        TokenId token = GetLookAheadTokenKind();
        // Cube or Rollup passes. IsRollupKeyword accepts only Rollup, so a CUBE token passes here
        // and fails there.
        return token == TokenId.Cube || token == TokenId.Rollup;
    }

    // ROLLUP keyword
    private bool IsRollupKeyword() => GetLookAheadTokenKind() == TokenId.Rollup;

    // ROW_NUMBER keyword
    private bool IsRowNumberFunction() => GetLookAheadTokenKind() == TokenId.Row_Number;

    // RANGE/ROWS keyword
    private bool IsFrameUnit() {
        TokenId token = GetLookAheadTokenKind();
        // Only Range or Rows passes; every other kind returns false.
        return token == TokenId.Range || token == TokenId.Rows;
    }

    /// <summary>
    /// This makes three exact comparisons against Current, Following and Row. Unlike
    /// IsTokenPairRange, no TokenId ordering is involved, so reordering the enum does not change
    /// the result.
    /// </summary>
    private bool IsTokenCodeRange() {
        TokenId token = GetLookAheadTokenKind();
        return token == TokenId.Current || token == TokenId.Following || token == TokenId.Row;
    }

    // SAVE keyword
    private bool IsSaveKeyword() => GetLookAheadTokenKind() == TokenId.Save;

    // CREATE keyword
    private bool IsCreateKeyword2() => GetLookAheadTokenKind() == TokenId.Create;

    // CASE keyword
    private bool IsCaseKeyword() => GetLookAheadTokenKind() == TokenId.Case;

    // securable object type keyword
    private bool IsSecurableObjectKeyword() {
        TokenId token = GetLookAheadTokenKind();
        // Twenty-three class keywords are matched. User also appears in the expression-start
        // lists, Certificate also passes IsCertificateOrWindowsAuth, and Symmetric also passes
        // IsSymmetricKeyword2, so one token can satisfy several checks.
        return token == TokenId.Database || token == TokenId.Schema || token == TokenId.User ||
               token == TokenId.Application || token == TokenId.Assembly || token == TokenId.Asymmetric ||
               token == TokenId.Availability || token == TokenId.Certificate || token == TokenId.Contract ||
               token == TokenId.Endpoint || token == TokenId.Fulltext || token == TokenId.Login ||
               token == TokenId.Message || token == TokenId.Object || token == TokenId.Remote ||
               token == TokenId.Role || token == TokenId.Route || token == TokenId.Search ||
               token == TokenId.Server || token == TokenId.Service || token == TokenId.Symmetric ||
               token == TokenId.Type || token == TokenId.Xml;
    }

    // expression or subquery begin
    private bool IsExpressionOrSubqueryStart() {
        TokenId token = GetLookAheadTokenKind();
        // This is the broadest expression check. It uses the shared one-token list plus two
        // helpers no other check here calls, AheadIsNamedArgument and AheadIsCompoundAssignment.
        // They are tried after AheadIsExpressionStart and before AheadIsStatementKeyword. No
        // Select kind is tested directly, so a SELECT token passes only if a helper accepts it.
        return token == TokenId.Dot ||
               token == TokenId.HexIntegerLiteral ||
               token == TokenId.LocalVar ||
               token == TokenId.MoneyLiteral ||
               token == TokenId.OpenBrace ||
               token == TokenId.OpenParen ||
               token == TokenId.StringLiteral ||
               token == TokenId.TempVar ||
               token == TokenId.Addition ||
               token == TokenId.BitwiseNot ||
               token == TokenId.IntegerLiteral ||
               token == TokenId.Multiplication ||
               token == TokenId.RealLiteral ||
               token == TokenId.Subtraction ||
               token == TokenId.Case ||
               token == TokenId.Current_Timestamp ||
               token == TokenId.Current_User ||
               token == TokenId.Not ||
               token == TokenId.Null ||
               token == TokenId.Session_User ||
               token == TokenId.System_User ||
               token == TokenId.User ||
               AheadIsIdentifier() ||
               AheadIsTableFunctionCall() || AheadIsExpressionStart() ||
               AheadIsNamedArgument() || AheadIsCompoundAssignment() ||
               AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }

    // OPEN_PAREN or SELECT
    private bool IsParenthesizedOrSelect() {
        TokenId token = GetLookAheadTokenKind();
        // This is the same test as IsSubqueryStart: true for OpenParen or Select, false for
        // anything else.
        return token == TokenId.OpenParen || token == TokenId.Select;
    }

    // SEND keyword
    private bool IsSendKeyword() => GetLookAheadTokenKind() == TokenId.Send;

    // sequence option keyword
    private bool IsSequenceOption() {
        TokenId token = GetLookAheadTokenKind();
        // Eight kinds are matched. No is matched by itself, so for NO MAXVALUE or NO CYCLE this
        // succeeds on the first token, and the following keyword is not examined here.
        return token == TokenId.Cache || token == TokenId.Cycle || token == TokenId.Increment ||
               token == TokenId.Maxvalue || token == TokenId.Minvalue || token == TokenId.No ||
               token == TokenId.Restart || token == TokenId.Start;
    }

    // CERTIFICATE or WINDOWS keyword
    private bool IsCertificateOrWindowsAuth() {
        TokenId token = GetLookAheadTokenKind();
        // Only Certificate or Windows passes; any other kind, such as an identifier, returns
        // false.
        return token == TokenId.Certificate || token == TokenId.Windows;
    }

    // SET keyword
    private bool IsSetKeyword() => GetLookAheadTokenKind() == TokenId.Set;

    // SET option keyword
    private bool IsSetOption() {
        TokenId token = GetLookAheadTokenKind();
        // Twenty-three SET option kinds are matched. The plain Showplan kind is not among them,
        // although it passes IsStatementKeyword; only Showplan_All, Showplan_Text and Showplan_Xml
        // pass here.
        return token == TokenId.Ansi_Defaults || token == TokenId.Ansi_Null_Dflt_Off ||
               token == TokenId.Ansi_Null_Dflt_On || token == TokenId.Ansi_Nulls ||
               token == TokenId.Ansi_Padding || token == TokenId.Ansi_Warnings ||
               token == TokenId.Arithabort || token == TokenId.Arithignore ||
               token == TokenId.Concat_Null_Yields_Null || token == TokenId.Cursor_Close_On_Commit ||
               token == TokenId.Fmtonly || token == TokenId.Forceplan ||
               token == TokenId.Implicit_Transactions || token == TokenId.Nocount ||
               token == TokenId.Noexec || token == TokenId.Numeric_Roundabort ||
               token == TokenId.Parseonly || token == TokenId.Quoted_Identifier ||
               token == TokenId.Remote_Proc_Transactions || token == TokenId.Showplan_All ||
               token == TokenId.Showplan_Text || token == TokenId.Showplan_Xml ||
               token == TokenId.Xact_Abort;
    }

    // SETUSER keyword
    private bool IsSetuserKeyword() => GetLookAheadTokenKind() == TokenId.Setuser;

    // SHUTDOWN keyword
    private bool IsShutdownKeyword() => GetLookAheadTokenKind() == TokenId.Shutdown;

    // sign or integer literal
    private bool IsSignedNumberStart() {
        TokenId token = GetLookAheadTokenKind();
        // A leading Addition, Subtraction or BitwiseNot passes, or an unsigned IntegerLiteral. For
        // -5 the first token is Subtraction, so this is true. For 1.5 the first token is
        // RealLiteral, so it is false. The operator is not checked against what follows it.
        return token == TokenId.Addition || token == TokenId.BitwiseNot ||
               token == TokenId.IntegerLiteral || token == TokenId.Subtraction;
    }

    // sign or numeric literal
    private bool IsNumericOrSignedStart() {
        TokenId token = GetLookAheadTokenKind();
        // This adds HexIntegerLiteral, MoneyLiteral and RealLiteral to the set in
        // IsSignedNumberStart, so 1.5 passes here. IsNumericLiteral is this set minus the three
        // prefix operators.
        return token == TokenId.HexIntegerLiteral || token == TokenId.MoneyLiteral ||
               token == TokenId.Addition || token == TokenId.BitwiseNot ||
               token == TokenId.IntegerLiteral || token == TokenId.RealLiteral ||
               token == TokenId.Subtraction;
    }

    // CASE keyword
    private bool IsCaseExpressionStart() => GetLookAheadTokenKind() == TokenId.Case;

    // full expression begin
    private bool IsFullExpressionStart() {
        TokenId token = GetLookAheadTokenKind();
        // This matches IsExpressionStart and IsScalarExpressionStart exactly. A change to what may
        // begin an expression has to be made in each of these lists, and in the variants
        // IsOperandStart and IsExpressionOrSubqueryStart.
        return token == TokenId.Dot ||
               token == TokenId.HexIntegerLiteral ||
               token == TokenId.LocalVar ||
               token == TokenId.MoneyLiteral ||
               token == TokenId.OpenBrace ||
               token == TokenId.OpenParen ||
               token == TokenId.StringLiteral ||
               token == TokenId.TempVar ||
               token == TokenId.Addition ||
               token == TokenId.BitwiseNot ||
               token == TokenId.IntegerLiteral ||
               token == TokenId.Multiplication ||
               token == TokenId.RealLiteral ||
               token == TokenId.Subtraction ||
               token == TokenId.Case ||
               token == TokenId.Current_Timestamp ||
               token == TokenId.Current_User ||
               token == TokenId.Not ||
               token == TokenId.Null ||
               token == TokenId.Session_User ||
               token == TokenId.System_User ||
               token == TokenId.User ||
               AheadIsIdentifier() ||
               AheadIsTableFunctionCall() || AheadIsExpressionStart() ||
               AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }

    // ranking function call ahead
    private bool IsLookaheadMatch() => AheadIsRankingFunctionCall();
}
