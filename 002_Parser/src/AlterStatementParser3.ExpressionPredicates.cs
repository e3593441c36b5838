/*
 * Decides from the kind of the upcoming token whether a given parse branch can begin there. Every
 * method calls GetLookAheadTokenKind once and tests the result in one of three ways: a single
 * equality, a two- or three-way comparison, or a switch whose listed cases set a local result to
 * true. The wider expression-start checks then fall through, by short-circuit ||, to helpers such
 * as AheadIsIdentifier and AheadIsTableFunctionCall. Those helpers are called only when the switch
 * rejects the kind. The methods keep no fields and never call one another, so they can be used in
 * any order.
 */
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead
{
    /// <summary>
    /// Returns true when the next token can open an expression. The switch holds the kinds that
    /// settle the answer alone: literals, LocalVar and TempVar, Dot, OpenParen, OpenBrace,
    /// Addition, Subtraction, BitwiseNot, Multiplication, Case, Not, Null and the user and
    /// timestamp keywords, 22 in all. Every other kind is left to the helper chain on the return
    /// line. IsSimpleExpressionStart2, IsPrimaryExpressionStart and IsScalarValueStart repeat the
    /// same cases and chain, so a kind added here does not reach them.
    /// </summary>
    private bool IsExpressionStart2()
    {
        TokenId token = GetLookAheadTokenKind();
        bool result;
        // A matching case only sets result instead of returning. This way every path leaves
        // through the one return line, and the helpers get their turn whenever no case matched.
        switch (token)
        {
            case TokenId.Dot:
            case TokenId.HexIntegerLiteral:
            case TokenId.LocalVar:
            case TokenId.MoneyLiteral:
            case TokenId.OpenBrace:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.TempVar:
            case TokenId.Addition:
            case TokenId.BitwiseNot:
            case TokenId.IntegerLiteral:
            case TokenId.Multiplication:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Not:
            case TokenId.Null:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        // For Subtraction, result is already true and none of the five helpers runs. For a kind
        // outside the switch, such as Select, the helpers are tried from left to right, and the
        // first one that returns true ends the chain. If all of them return false, the method
        // returns false. The order decides which helpers actually get called.
        return result || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }
    private bool IsGroupingToken()
    {
        // Tests the Grouping kind alone. Cube and Rollup are handled by IsGroupingSetKeyword
        // instead.
        return GetLookAheadTokenKind() == TokenId.Grouping;
    }
    private bool IsHexIntegerLiteral()
    {
        return GetLookAheadTokenKind() == TokenId.HexIntegerLiteral;
    }
    private bool IsIdentifierToken()
    {
        // Delegates entirely to AheadIsIdentifier, so its answer matches that helper's for every
        // token.
        return AheadIsIdentifier();
    }
    private bool IsVariableOrIdentifier()
    {
        // Two equality tests take the place of a switch. AheadIsIdentifier is called only when the
        // kind is neither LocalVar nor TempVar.
        TokenId token = GetLookAheadTokenKind();
        // Unlike IsVariableReference, Global is not listed here. A Global token is therefore
        // accepted only if AheadIsIdentifier accepts it.
        bool result = token == TokenId.LocalVar || token == TokenId.TempVar;
        return result || AheadIsIdentifier();
    }
    private bool IsIdentityKeyword()
    {
        // Tests the same Identity kind as IsIdentityKeywordToken. Editing one leaves the other
        // unchanged, so callers of both stay in step only if both are edited together.
        return GetLookAheadTokenKind() == TokenId.Identity;
    }
    private bool IsIdentityKeywordToken()
    {
        return GetLookAheadTokenKind() == TokenId.Identity;
    }
    private bool IsIfKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.If;
    }
    private bool IsIndexOption()
    {
        // Accepts 17 index option kinds and calls no helper, so every unlisted kind returns false.
        // This list is a superset of IsIndexStorageOption's: the three extra kinds are
        // Compression_Delay, Drop_Existing and Optimize_For_Sequential_Key.
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.Fillfactor:
            case TokenId.Allow_Page_Locks:
            case TokenId.Allow_Row_Locks:
            case TokenId.Compression_Delay:
            case TokenId.Data_Compression:
            case TokenId.Drop_Existing:
            case TokenId.Ignore_Dup_Key:
            case TokenId.Max_Duration:
            case TokenId.Maxdop:
            case TokenId.Online:
            case TokenId.Optimize_For_Sequential_Key:
            case TokenId.Pad_Index:
            case TokenId.Resumable:
            case TokenId.Sort_In_Tempdb:
            case TokenId.Statistics_Incremental:
            case TokenId.Statistics_Norecompute:
            case TokenId.Xml_Compression:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result;
    }
    /// <summary>
    /// Differs from IsExpressionStart2 in two ways. Not is absent from the switch, and
    /// AheadIsTokenSequence(TokenId.Next) is tried before the other helpers. For a Not token, the
    /// answer here rests only on the helpers, while IsExpressionStart2 returns true at once.
    /// </summary>
    private bool IsScalarExpressionStart()
    {
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.Dot:
            case TokenId.HexIntegerLiteral:
            case TokenId.LocalVar:
            case TokenId.MoneyLiteral:
            case TokenId.OpenBrace:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.TempVar:
            case TokenId.Addition:
            case TokenId.BitwiseNot:
            case TokenId.IntegerLiteral:
            case TokenId.Multiplication:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Null:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        // AheadIsTokenSequence receives the single kind Next. When it returns true, the five
        // helpers after it are skipped. The rest of the chain matches IsExpressionStart2 in both
        // content and order.
        return result || AheadIsTokenSequence(TokenId.Next) || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }
    private bool IsInsertKeyword()
    {
        // Accepts Insert alone. Insert also appears in IsStatementLeadKeyword's list, but the two
        // lists are kept separately.
        return GetLookAheadTokenKind() == TokenId.Insert;
    }
    private bool IsIntegerLiteral()
    {
        return GetLookAheadTokenKind() == TokenId.IntegerLiteral;
    }
    private bool IsIsJsonKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Isjson;
    }
    private bool IsStringLiteral()
    {
        return GetLookAheadTokenKind() == TokenId.StringLiteral;
    }
    private bool IsJsonObjectKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Json_Object;
    }
    /// <summary>
    /// Has the same 22 cases and the same helper chain as IsExpressionStart2, so both return equal
    /// results for every kind. Changing either list leaves the other as it was.
    /// </summary>
    private bool IsSimpleExpressionStart2()
    {
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.Dot:
            case TokenId.HexIntegerLiteral:
            case TokenId.LocalVar:
            case TokenId.MoneyLiteral:
            case TokenId.OpenBrace:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.TempVar:
            case TokenId.Addition:
            case TokenId.BitwiseNot:
            case TokenId.IntegerLiteral:
            case TokenId.Multiplication:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Not:
            case TokenId.Null:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        // The helper order matches IsExpressionStart2. No AheadIsTokenSequence call is made here.
        return result || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }
    private bool IsQueryKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Query;
    }
    private bool IsStatsKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Stats;
    }
    private bool IsLabelName()
    {
        return GetLookAheadTokenKind() == TokenId.LabelName;
    }
    private bool IsLagKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Lag;
    }
    private bool IsLastValueKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Last_Value;
    }
    private bool IsLeadKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Lead;
    }
    private bool IsLedgerKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Ledger;
    }
    private bool IsLeftKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Left;
    }
    /// <summary>
    /// Tests LocalVar alone, as IsLocalVariableToken and IsLocalVariableStart do. All three reject
    /// TempVar, which IsVariableOrIdentifier accepts.
    /// </summary>
    private bool IsLocalVariable()
    {
        return GetLookAheadTokenKind() == TokenId.LocalVar;
    }
    private bool IsLocalVariableToken()
    {
        return GetLookAheadTokenKind() == TokenId.LocalVar;
    }
    private bool IsTableStorageOption()
    {
        // Accepts exactly Durability, Memory_Optimized and System_Versioning. Any other kind
        // returns false, including the index options that IsIndexOption accepts.
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.Durability:
            case TokenId.Memory_Optimized:
            case TokenId.System_Versioning:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result;
    }
    private bool IsMergeKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Merge;
    }
    private bool IsMirrorKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Mirror;
    }
    private bool IsMoneyLiteral()
    {
        return GetLookAheadTokenKind() == TokenId.MoneyLiteral;
    }
    private bool IsNextKeyword()
    {
        // A single-kind test for Next. IsScalarExpressionStart reaches Next through
        // AheadIsTokenSequence instead, so changing this method does not affect that path.
        return GetLookAheadTokenKind() == TokenId.Next;
    }
    private bool IsNtileKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Ntile;
    }
    private bool IsNumericLiteral()
    {
        // Accepts only the four numeric literal kinds, with no sign operator. A Subtraction token
        // returns false here but true in IsNumericOperandStart.
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.HexIntegerLiteral:
            case TokenId.MoneyLiteral:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result;
    }
    private bool IsOpenBrace()
    {
        // Accepts only OpenBrace. The expression-start switches accept it as well.
        return GetLookAheadTokenKind() == TokenId.OpenBrace;
    }
    private bool IsOnKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.On;
    }
    private bool IsOnOffKeyword()
    {
        TokenId token = GetLookAheadTokenKind();
        // True for Off or On. IsOnKeyword accepts On alone, so only this check also admits Off.
        return token == TokenId.Off || token == TokenId.On;
    }
    private bool IsOpenKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Open;
    }
    private bool IsVariableReference()
    {
        // Accepts LocalVar, TempVar and Global from the switch. AheadIsIdentifier runs only when
        // none of them matched.
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.LocalVar:
            case TokenId.TempVar:
            // Global is the one kind that separates this check from IsVariableOrIdentifier.
            case TokenId.Global:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result || AheadIsIdentifier();
    }
    private bool IsOpenDataSourceKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Opendatasource;
    }
    private bool IsMasterKeyword2()
    {
        return GetLookAheadTokenKind() == TokenId.Master;
    }
    private bool IsOpenQueryKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Openquery;
    }
    private bool IsOpenRowsetKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Openrowset;
    }
    private bool IsSymmetricKeyword2()
    {
        // Tests Symmetric alone. Symmetric is also one of the 23 kinds that
        // IsSecurableObjectKeyword accepts.
        return GetLookAheadTokenKind() == TokenId.Symmetric;
    }
    private bool IsOptionKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Option;
    }
    private bool IsOutputKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Output;
    }
    private bool IsOverKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Over;
    }
    private bool IsOpenParen()
    {
        // Tests the same OpenParen kind as IsOpenParenToken, so both give equal answers.
        return GetLookAheadTokenKind() == TokenId.OpenParen;
    }
    private bool IsOpenParenToken()
    {
        return GetLookAheadTokenKind() == TokenId.OpenParen;
    }
    private bool IsParseKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Parse;
    }
    private bool IsPartitionKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Partition;
    }
    private bool IsDollarPartitionToken()
    {
        // DollarPartition is a separate kind from Partition, so IsPartitionKeyword returns false
        // for it.
        return GetLookAheadTokenKind() == TokenId.DollarPartition;
    }
    private bool IsPasswordOption()
    {
        TokenId token = GetLookAheadTokenKind();
        // True only for Must_Change or Unlock. Check_Expiration and Check_Policy are tested
        // separately by IsSpecialKeywordPair, so no single method here covers all four.
        return token == TokenId.Must_Change || token == TokenId.Unlock;
    }
    private bool IsSpecialKeywordPair()
    {
        TokenId token = GetLookAheadTokenKind();
        return token == TokenId.Check_Expiration || token == TokenId.Check_Policy;
    }
    private bool IsPercentRankKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Percent_Rank;
    }
    private bool IsPeriodToken()
    {
        return GetLookAheadTokenKind() == TokenId.Period;
    }
    private bool IsStatementLeadKeyword()
    {
        // Accepts 26 kinds from a fixed list and calls no helper, AheadIsStatementKeyword
        // included. Insert, Select, Receive, Send, Shutdown and Create also have single-kind
        // checks in this class, but those are separate lists. Removing a kind here does not change
        // them.
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.Alter:
            case TokenId.Backup:
            case TokenId.Checkpoint:
            case TokenId.Create:
            case TokenId.Delete:
            case TokenId.Exec:
            case TokenId.Execute:
            case TokenId.Insert:
            case TokenId.Kill:
            case TokenId.References:
            case TokenId.Select:
            case TokenId.Shutdown:
            case TokenId.Update:
            case TokenId.View:
            case TokenId.Administer:
            case TokenId.Authenticate:
            case TokenId.Connect:
            case TokenId.Control:
            case TokenId.Impersonate:
            case TokenId.Receive:
            case TokenId.Send:
            case TokenId.Showplan:
            case TokenId.Subscribe:
            case TokenId.Take:
            case TokenId.Unmask:
            case TokenId.Unsafe:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result;
    }
    private bool IsPrintKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Print;
    }
    private bool IsWithKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.With;
    }
    private bool IsLocalVariableStart()
    {
        return GetLookAheadTokenKind() == TokenId.LocalVar;
    }
    private bool IsParenOrSelect()
    {
        // True for OpenParen or Select, the same test as IsSubqueryStart. Only one kind is
        // examined, so OpenParen passes whatever follows it.
        TokenId token = GetLookAheadTokenKind();
        return token == TokenId.OpenParen || token == TokenId.Select;
    }
    private bool IsSelectKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Select;
    }
    private bool IsIndexOperation()
    {
        // Accepts exactly Move, Rebuild and Reorganize, with no helper fallback.
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.Move:
            case TokenId.Rebuild:
            case TokenId.Reorganize:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result;
    }
    private bool IsRaiserrorKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Raiserror;
    }
    /// <summary>
    /// Whatever its name suggests, this accepts the same 22 kinds and runs the same helper chain as
    /// IsExpressionStart2, including Not, Addition and Subtraction.
    /// </summary>
    private bool IsPrimaryExpressionStart()
    {
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.Dot:
            case TokenId.HexIntegerLiteral:
            case TokenId.LocalVar:
            case TokenId.MoneyLiteral:
            case TokenId.OpenBrace:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.TempVar:
            case TokenId.Addition:
            case TokenId.BitwiseNot:
            case TokenId.IntegerLiteral:
            case TokenId.Multiplication:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Not:
            case TokenId.Null:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        // A switch hit returns true without calling any of the five helpers.
        return result || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }
    private bool IsRankKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Rank;
    }
    private bool IsRealLiteral()
    {
        return GetLookAheadTokenKind() == TokenId.RealLiteral;
    }
    private bool IsIndexStorageOption()
    {
        // Accepts 14 of the 17 kinds that IsIndexOption accepts. It omits Compression_Delay,
        // Drop_Existing and Optimize_For_Sequential_Key. For Drop_Existing, this returns false
        // while IsIndexOption returns true.
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.Fillfactor:
            case TokenId.Allow_Page_Locks:
            case TokenId.Allow_Row_Locks:
            case TokenId.Data_Compression:
            case TokenId.Ignore_Dup_Key:
            case TokenId.Max_Duration:
            case TokenId.Maxdop:
            case TokenId.Online:
            case TokenId.Pad_Index:
            case TokenId.Resumable:
            case TokenId.Sort_In_Tempdb:
            case TokenId.Statistics_Incremental:
            case TokenId.Statistics_Norecompute:
            case TokenId.Xml_Compression:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result;
    }
    private bool IsReceiveKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Receive;
    }
    private bool IsReconfigureKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Reconfigure;
    }
    private bool IsRemoteDataArchiveKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Remote_Data_Archive;
    }
    private bool IsRestoreKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Restore;
    }
    private bool IsReturnKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Return;
    }
    private bool IsRevertKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Revert;
    }
    private bool IsRevokeKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Revoke;
    }
    private bool IsRightKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Right;
    }
    private bool IsRollbackKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Rollback;
    }
    private bool IsGroupingSetKeyword()
    {
        // True for Cube or Rollup. IsRollupKeyword answers for Rollup only, so a Cube token
        // separates the two.
        TokenId token = GetLookAheadTokenKind();
        return token == TokenId.Cube || token == TokenId.Rollup;
    }
    private bool IsRollupKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Rollup;
    }
    private bool IsRowNumberKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Row_Number;
    }
    private bool IsFrameUnitKeyword()
    {
        // True for Range or Rows, and no other kind.
        TokenId token = GetLookAheadTokenKind();
        return token == TokenId.Range || token == TokenId.Rows;
    }
    private bool IsSmallRangeToken()
    {
        // True for Following, Preceding or Unbounded. This is separate from IsFrameUnitKeyword's
        // Range and Rows test.
        TokenId token = GetLookAheadTokenKind();
        return token == TokenId.Following || token == TokenId.Preceding || token == TokenId.Unbounded;
    }
    private bool IsSaveKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Save;
    }
    private bool IsCreateKeyword2()
    {
        // Accepts Create alone. IsStatementLeadKeyword also lists Create among its 26 kinds.
        return GetLookAheadTokenKind() == TokenId.Create;
    }
    private bool IsCaseKeyword()
    {
        // Tests the same Case kind as IsCaseExpressionStart.
        return GetLookAheadTokenKind() == TokenId.Case;
    }
    private bool IsSecurableObjectKeyword()
    {
        // Accepts 23 kinds with no fallback. User is also in the expression-start switches, so a
        // User token passes both this check and IsExpressionStart2. Certificate likewise passes
        // IsCertificateOrWindowsKeyword.
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.Database:
            case TokenId.Schema:
            case TokenId.User:
            case TokenId.Application:
            case TokenId.Assembly:
            case TokenId.Asymmetric:
            case TokenId.Availability:
            case TokenId.Certificate:
            case TokenId.Contract:
            case TokenId.Endpoint:
            case TokenId.Fulltext:
            case TokenId.Login:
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
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result;
    }
    /// <summary>
    /// Uses the same 22 cases as IsExpressionStart2 but a longer chain. AheadIsNamedArgument and
    /// AheadIsCompoundAssignment are tried after AheadIsExpressionStart and before
    /// AheadIsStatementKeyword. Any token this accepts but IsExpressionStart2 rejects must have
    /// been accepted by one of those two helpers.
    /// </summary>
    private bool IsFullExpressionStart()
    {
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.Dot:
            case TokenId.HexIntegerLiteral:
            case TokenId.LocalVar:
            case TokenId.MoneyLiteral:
            case TokenId.OpenBrace:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.TempVar:
            case TokenId.Addition:
            case TokenId.BitwiseNot:
            case TokenId.IntegerLiteral:
            case TokenId.Multiplication:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Not:
            case TokenId.Null:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        // The seven helpers run in this order only while each earlier one returns false.
        return result || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsNamedArgument() || AheadIsCompoundAssignment() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }
    private bool IsSubqueryStart()
    {
        // Performs the same OpenParen or Select test as IsParenOrSelect.
        TokenId token = GetLookAheadTokenKind();
        return token == TokenId.OpenParen || token == TokenId.Select;
    }
    private bool IsSendKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Send;
    }
    private bool IsSequenceOption()
    {
        // Accepts eight kinds, including No. For No, the kind that comes after it is not examined
        // here.
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.Cache:
            case TokenId.Cycle:
            case TokenId.Increment:
            case TokenId.Maxvalue:
            case TokenId.Minvalue:
            case TokenId.No:
            case TokenId.Restart:
            case TokenId.Start:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result;
    }
    private bool IsCertificateOrWindowsKeyword()
    {
        TokenId token = GetLookAheadTokenKind();
        // True for Certificate or Windows. Certificate also passes IsSecurableObjectKeyword.
        return token == TokenId.Certificate || token == TokenId.Windows;
    }
    private bool IsSetKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Set;
    }
    private bool IsSetOption()
    {
        // Accepts 23 session setting kinds and calls no helper. Showplan_All, Showplan_Text and
        // Showplan_Xml are distinct kinds from the Showplan that IsStatementLeadKeyword lists.
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.Ansi_Defaults:
            case TokenId.Ansi_Null_Dflt_Off:
            case TokenId.Ansi_Null_Dflt_On:
            case TokenId.Ansi_Nulls:
            case TokenId.Ansi_Padding:
            case TokenId.Ansi_Warnings:
            case TokenId.Arithabort:
            case TokenId.Arithignore:
            case TokenId.Concat_Null_Yields_Null:
            case TokenId.Cursor_Close_On_Commit:
            case TokenId.Fmtonly:
            case TokenId.Forceplan:
            case TokenId.Implicit_Transactions:
            case TokenId.Nocount:
            case TokenId.Noexec:
            case TokenId.Numeric_Roundabort:
            case TokenId.Parseonly:
            case TokenId.Quoted_Identifier:
            case TokenId.Remote_Proc_Transactions:
            case TokenId.Showplan_All:
            case TokenId.Showplan_Text:
            case TokenId.Showplan_Xml:
            case TokenId.Xact_Abort:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result;
    }
    private bool IsSetUserKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Setuser;
    }
    private bool IsShutdownKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Shutdown;
    }
    private bool IsSignedNumberStart()
    {
        // Accepts only Addition, BitwiseNot, IntegerLiteral and Subtraction. RealLiteral,
        // MoneyLiteral and HexIntegerLiteral return false here. For example, RealLiteral gives
        // false here but true in IsNumericOperandStart.
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.Addition:
            case TokenId.BitwiseNot:
            case TokenId.IntegerLiteral:
            case TokenId.Subtraction:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result;
    }
    private bool IsNumericOperandStart()
    {
        // Accepts seven kinds. These are exactly the union of IsNumericLiteral's four literals and
        // IsSignedNumberStart's four, which share IntegerLiteral.
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.HexIntegerLiteral:
            case TokenId.MoneyLiteral:
            case TokenId.Addition:
            case TokenId.BitwiseNot:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result;
    }
    private bool IsCaseExpressionStart()
    {
        // Tests the Case kind alone, exactly as IsCaseKeyword does.
        return GetLookAheadTokenKind() == TokenId.Case;
    }
    /// <summary>
    /// Has the same 22 cases and helper chain as IsExpressionStart2. Unlike
    /// IsScalarExpressionStart, it keeps Not and makes no AheadIsTokenSequence call.
    /// </summary>
    private bool IsScalarValueStart()
    {
        TokenId token = GetLookAheadTokenKind();
        bool result;
        switch (token)
        {
            case TokenId.Dot:
            case TokenId.HexIntegerLiteral:
            case TokenId.LocalVar:
            case TokenId.MoneyLiteral:
            case TokenId.OpenBrace:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.TempVar:
            case TokenId.Addition:
            case TokenId.BitwiseNot:
            case TokenId.IntegerLiteral:
            case TokenId.Multiplication:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Not:
            case TokenId.Null:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }
    /// <summary>
    /// Tests no kind directly. Its result is AheadIsRankingFunctionCall's, the helper that comes
    /// last in every expression-start chain above.
    /// </summary>
    private bool IsTopLevelStart()
    {
        return AheadIsRankingFunctionCall();
    }
}
