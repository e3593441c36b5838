/*
 * Reports whether the next T-SQL token opens a particular statement, clause, option or expression,
 * so the clause parser can pick a grammar branch from one token of lookahead. Every check reads
 * GetLookAheadTokenKind once and compares that kind with a single token or a switch set. The wider
 * checks then fall back, left to right, on the AheadIs helpers, AheadTwoIs and
 * HasNoTrailingStatement. These methods keep no state, and many share a body under different
 * names, such as the six that test only With.
 */
using Parser.TSQL.Base;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Decides whether an expression can begin here. The switch lists tokens that start an
    /// expression by themselves: literals, variables, signs, an opening parenthesis or brace, CASE,
    /// NOT, NULL, and the user and timestamp keywords. Every other kind is handed to the helper
    /// checks.
    /// </summary>
    private bool IsExpressionStart2()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        bool result;
        switch (tokenId)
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
        // Because || short-circuits, the helpers run only when the switch misses, and they run in
        // this order; an IntegerLiteral, for example, returns true without calling any of them.
        // Moving a helper earlier makes it run for every token the switch rejects.
        return result || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }

    /// <summary>
    /// IsRank, IsRowNumber and IsStringAgg each test one function keyword; the wider ranking-call
    /// test is AheadIsRankingFunctionCall, which the expression checks use.
    /// </summary>
    private bool IsRank()
    {
        return GetLookAheadTokenKind() == TokenId.Rank;
    }

    /// <summary>
    /// Only RealLiteral matches; IntegerLiteral, HexIntegerLiteral and MoneyLiteral return false,
    /// so a whole number such as 5 does not pass.
    /// </summary>
    private bool IsRealLiteral()
    {
        return GetLookAheadTokenKind() == TokenId.RealLiteral;
    }

    /// <summary>
    /// True when the next token is one of the index option names in the set, such as Fillfactor or
    /// Online. Only the option keyword is seen, so Fillfactor passes whatever follows it.
    /// </summary>
    private bool IsIndexOption()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        bool result;
        switch (tokenId)
        {
            case TokenId.Fillfactor:
            case TokenId.Allow_Page_Locks:
            case TokenId.Allow_Row_Locks:
            case TokenId.Data_Compression:
            case TokenId.Ignore_Dup_Key:
            case TokenId.Max_Duration:
            // Maxdop is also in IsStatisticsOption's set, so this token alone does not tell the
            // two option lists apart.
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

    /// <summary>
    /// IsReceive through IsRollback each match one keyword. Apart from Receive and Right, every
    /// kind tested here is also in IsStatementStart's set, so those statements pass either check.
    /// </summary>
    private bool IsReceive()
    {
        return GetLookAheadTokenKind() == TokenId.Receive;
    }

    private bool IsReconfigure()
    {
        return GetLookAheadTokenKind() == TokenId.Reconfigure;
    }

    private bool IsRename()
    {
        return GetLookAheadTokenKind() == TokenId.Rename;
    }

    private bool IsRestore()
    {
        return GetLookAheadTokenKind() == TokenId.Restore;
    }

    private bool IsReturn()
    {
        return GetLookAheadTokenKind() == TokenId.Return;
    }

    private bool IsRevert()
    {
        return GetLookAheadTokenKind() == TokenId.Revert;
    }

    private bool IsRevoke()
    {
        return GetLookAheadTokenKind() == TokenId.Revoke;
    }

    /// <summary>
    /// Right is also in IsFunctionCallStart's set, so a Right lookahead satisfies both this check
    /// and the function-call check.
    /// </summary>
    private bool IsRight()
    {
        return GetLookAheadTokenKind() == TokenId.Right;
    }

    private bool IsRollback()
    {
        return GetLookAheadTokenKind() == TokenId.Rollback;
    }

    /// <summary>
    /// Accepts Cube or Rollup, while IsRollup below accepts only Rollup, so Cube passes this check
    /// and fails that one.
    /// </summary>
    private bool IsCubeOrRollup()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        return tokenId == TokenId.Cube || tokenId == TokenId.Rollup;
    }

    private bool IsRollup()
    {
        return GetLookAheadTokenKind() == TokenId.Rollup;
    }

    private bool IsRowNumber()
    {
        return GetLookAheadTokenKind() == TokenId.Row_Number;
    }

    private bool IsRangeOrRows()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        return tokenId == TokenId.Range || tokenId == TokenId.Rows;
    }

    /// <summary>
    /// Matches any of the three TRY_ conversion keywords at once; IsTryCast, IsTryConvert and
    /// IsTryParse each match only one of them.
    /// </summary>
    private bool IsUnaryOperator()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        return tokenId == TokenId.Try_Cast || tokenId == TokenId.Try_Convert || tokenId == TokenId.Try_Parse;
    }

    private bool IsSave()
    {
        return GetLookAheadTokenKind() == TokenId.Save;
    }

    private bool IsCase()
    {
        return GetLookAheadTokenKind() == TokenId.Case;
    }

    /// <summary>
    /// True for the keywords listed as securable classes, such as Database, Schema, Certificate or
    /// Login. Only the first word is seen, so Asymmetric passes before the word after it is read.
    /// User is also an expression start, so this test alone does not separate the two.
    /// </summary>
    private bool IsSecurableKeyword()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        bool result;
        switch (tokenId)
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
    /// Uses the same switch set as IsExpressionStart2, but the fallback chain also accepts a named
    /// argument and a compound assignment. These are tried after AheadIsExpressionStart and before
    /// AheadIsStatementKeyword, and IsExpressionStart2 returns false for them unless another helper
    /// matches.
    /// </summary>
    private bool IsExpressionStartExtended()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        bool result;
        switch (tokenId)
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
        return result || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsNamedArgument() || AheadIsCompoundAssignment() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }

    /// <summary>
    /// True for an opening parenthesis or Select. Because only one token is seen, a parenthesis
    /// passes even when a plain expression such as (1 + 2) follows; IsSubqueryOrParen gives the
    /// same answer.
    /// </summary>
    private bool IsSubqueryStart()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        return tokenId == TokenId.OpenParen || tokenId == TokenId.Select;
    }

    private bool IsSend()
    {
        return GetLookAheadTokenKind() == TokenId.Send;
    }

    /// <summary>
    /// True for the words that can begin a sequence option, such as Start, Increment, Restart or
    /// Cache. No is accepted on its own, so in NO CACHE the check passes before the word after No
    /// is read.
    /// </summary>
    private bool IsSequenceOption()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        bool result;
        switch (tokenId)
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

    private bool IsCertificateOrWindows()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        return tokenId == TokenId.Certificate || tokenId == TokenId.Windows;
    }

    /// <summary>
    /// Tests only the Set keyword. IsSetOption tests the option names, and IsSetUser matches the
    /// separate Setuser token, which IsSet rejects.
    /// </summary>
    private bool IsSet()
    {
        return GetLookAheadTokenKind() == TokenId.Set;
    }

    /// <summary>
    /// True for the session option names in the set, such as Nocount, Xact_Abort or
    /// Quoted_Identifier. The ON or OFF after the name is not checked, and a kind outside the set,
    /// such as a LocalVar, returns false.
    /// </summary>
    private bool IsSetOption()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        bool result;
        switch (tokenId)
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

    private bool IsSetUser()
    {
        return GetLookAheadTokenKind() == TokenId.Setuser;
    }

    private bool IsShutdown()
    {
        return GetLookAheadTokenKind() == TokenId.Shutdown;
    }

    /// <summary>
    /// True for a sign or an integer: Addition, Subtraction, BitwiseNot or IntegerLiteral. Only the
    /// first token is seen, so in -5 the Subtraction passes and the 5 is never checked. RealLiteral
    /// and MoneyLiteral are missing from the set, so 1.5 returns false.
    /// </summary>
    private bool IsSignedNumber()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        bool result;
        switch (tokenId)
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

    /// <summary>
    /// Extends IsSignedNumber's set with HexIntegerLiteral, MoneyLiteral and RealLiteral, so 0x1F
    /// and 1.5 both pass. As in that check, a leading sign passes without the literal after it
    /// being seen.
    /// </summary>
    private bool IsNumericLiteral2()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        bool result;
        switch (tokenId)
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

    private bool IsCaseKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Case;
    }

    private bool IsAlias()
    {
        return AheadIsRankingFunctionCall();
    }

    /// <summary>
    /// True when the next token can open a statement: a label, a parenthesis, a semicolon, or one
    /// of the statement keywords in the set. Semicolon is included, so a bare separator also counts
    /// as a start.
    /// </summary>
    private bool IsStatementStart()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        bool result;
        switch (tokenId)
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
            case TokenId.Truncate:
            case TokenId.Update:
            case TokenId.Use:
            case TokenId.Waitfor:
            case TokenId.While:
            case TokenId.With:
            case TokenId.Disable:
            case TokenId.Enable:
            case TokenId.Get:
            case TokenId.Go:
            case TokenId.Send:
            case TokenId.Throw:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        // && binds tighter than ||, so this reads result || (AheadIsTokenSequence(...) &&
        // HasNoTrailingStatement()). The sequence counts only when HasNoTrailingStatement also
        // holds, and neither helper runs once the switch has matched. IsStatementStartWithLabel
        // repeats this set and fallback exactly.
        return result || AheadIsTokenSequence((TokenId)13) && HasNoTrailingStatement();
    }

    private bool IsStatementStartWithLabel()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        bool result;
        switch (tokenId)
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
            case TokenId.Truncate:
            case TokenId.Update:
            case TokenId.Use:
            case TokenId.Waitfor:
            case TokenId.While:
            case TokenId.With:
            case TokenId.Disable:
            case TokenId.Enable:
            case TokenId.Get:
            case TokenId.Go:
            case TokenId.Send:
            case TokenId.Throw:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result || AheadIsTokenSequence((TokenId)13) && HasNoTrailingStatement();
    }

    /// <summary>
    /// True for the statistics option keywords listed, such as Fullscan, Sample or Norecompute.
    /// Only the keyword is seen, so Sample passes before the amount after it is read.
    /// </summary>
    private bool IsStatisticsOption()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        bool result;
        switch (tokenId)
        {
            case TokenId.Rowcount:
            case TokenId.Auto_Drop:
            case TokenId.Fullscan:
            case TokenId.Incremental:
            case TokenId.Maxdop:
            case TokenId.Norecompute:
            case TokenId.Pagecount:
            case TokenId.Sample:
            case TokenId.Stats_Stream:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result;
    }

    private bool IsStringAgg()
    {
        return GetLookAheadTokenKind() == TokenId.String_Agg;
    }

    private bool IsStringLiteral()
    {
        return GetLookAheadTokenKind() == TokenId.StringLiteral;
    }

    private bool IsSubqueryOrParen()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        return tokenId == TokenId.OpenParen || tokenId == TokenId.Select;
    }

    /// <summary>
    /// True for the key option names listed, such as Algorithm, Key_Source or Identity_Value; the
    /// values after them are not looked at.
    /// </summary>
    private bool IsEncryptionOption()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        bool result;
        switch (tokenId)
        {
            case TokenId.Algorithm:
            case TokenId.Creation_Disposition:
            case TokenId.Identity_Value:
            case TokenId.Key_Source:
            case TokenId.Provider_Key_Name:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result;
    }

    /// <summary>
    /// True for Constraint, Primary or Unique. It returns from inside the switch instead of through
    /// a result variable, which gives the same outcome as the other checks.
    /// </summary>
    private bool IsConstraintKeyword()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            case TokenId.Constraint:
            case TokenId.Primary:
            case TokenId.Unique:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// IsWithKeyword2, IsWithClause, IsWithOption, IsWithCte, IsWithHint and IsWithOptions all
    /// match only With, so they agree on every token. Likewise IsTop and IsTopClause agree, and so
    /// do IsUpdate, IsUpdateClause and IsUpdateOption.
    /// </summary>
    private bool IsWithKeyword2()
    {
        return GetLookAheadTokenKind() == TokenId.With;
    }

    private bool IsWithClause()
    {
        return GetLookAheadTokenKind() == TokenId.With;
    }

    private bool IsIndexKeyword()
    {
        return GetLookAheadTokenKind() == TokenId.Index;
    }

    /// <summary>
    /// True for Clustered, Distribution, Heap, Location or Partition. Index is not among them, and
    /// IsIndexKeyword tests it on its own.
    /// </summary>
    private bool IsStorageOption()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        bool result;
        switch (tokenId)
        {
            case TokenId.Clustered:
            case TokenId.Distribution:
            case TokenId.Heap:
            case TokenId.Location:
            case TokenId.Partition:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        return result;
    }

    private bool IsWithOption()
    {
        return GetLookAheadTokenKind() == TokenId.With;
    }

    private bool IsTablesample()
    {
        return GetLookAheadTokenKind() == TokenId.Tablesample;
    }

    private bool IsValues()
    {
        return GetLookAheadTokenKind() == TokenId.Values;
    }

    private bool IsTempVar()
    {
        return GetLookAheadTokenKind() == TokenId.TempVar;
    }

    private bool IsThrow()
    {
        return GetLookAheadTokenKind() == TokenId.Throw;
    }

    private bool IsTop()
    {
        return GetLookAheadTokenKind() == TokenId.Top;
    }

    private bool IsTopClause()
    {
        return GetLookAheadTokenKind() == TokenId.Top;
    }

    private bool IsTrim()
    {
        return GetLookAheadTokenKind() == TokenId.Trim;
    }

    private bool IsTruncate()
    {
        return GetLookAheadTokenKind() == TokenId.Truncate;
    }

    private bool IsTryCast()
    {
        return GetLookAheadTokenKind() == TokenId.Try_Cast;
    }

    private bool IsTryConvert()
    {
        return GetLookAheadTokenKind() == TokenId.Try_Convert;
    }

    private bool IsTryParse()
    {
        return GetLookAheadTokenKind() == TokenId.Try_Parse;
    }

    /// <summary>
    /// Decides whether a function call or reference can begin here. The switch covers Dot,
    /// LocalVar, TempVar, Multiplication and the keywords Coalesce, Left, Nullif and Right, which
    /// have token kinds of their own.
    /// </summary>
    private bool IsFunctionCallStart()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        bool result;
        switch (tokenId)
        {
            case TokenId.Dot:
            case TokenId.LocalVar:
            case TokenId.TempVar:
            case TokenId.Multiplication:
            case TokenId.Coalesce:
            case TokenId.Left:
            case TokenId.Nullif:
            case TokenId.Right:
                result = true;
                break;
            default:
                result = false;
                break;
        }
        // && binds tighter than ||, so the last term is AheadIsDataTypeName() &&
        // AheadTwoIs(TokenId.OpenParen), and a data type name counts only together with that
        // second test. The two AheadIsTokenSequence calls test pairs of kinds given by number, and
        // they run before the identifier check.
        return result || AheadIsTokenSequence((TokenId)6, (TokenId)6) || AheadIsTokenSequence((TokenId)15, (TokenId)6) || AheadIsIdentifier() || AheadIsDataTypeName() && AheadTwoIs(TokenId.OpenParen);
    }

    private bool IsUnpivot()
    {
        return GetLookAheadTokenKind() == TokenId.Unpivot;
    }

    private bool IsUpdate()
    {
        return GetLookAheadTokenKind() == TokenId.Update;
    }

    private bool IsUpdateClause()
    {
        return GetLookAheadTokenKind() == TokenId.Update;
    }

    private bool IsUpdateOption()
    {
        return GetLookAheadTokenKind() == TokenId.Update;
    }

    private bool IsUse()
    {
        return GetLookAheadTokenKind() == TokenId.Use;
    }

    /// <summary>
    /// IsLocalVar2 and IsVariableStart both match only LocalVar. TempVar is not accepted; IsTempVar
    /// tests it separately.
    /// </summary>
    private bool IsLocalVar2()
    {
        return GetLookAheadTokenKind() == TokenId.LocalVar;
    }

    private bool IsVariableStart()
    {
        return GetLookAheadTokenKind() == TokenId.LocalVar;
    }

    private bool IsWithCte()
    {
        return GetLookAheadTokenKind() == TokenId.With;
    }

    private bool IsWaitfor()
    {
        return GetLookAheadTokenKind() == TokenId.Waitfor;
    }

    private bool IsWhere()
    {
        return GetLookAheadTokenKind() == TokenId.Where;
    }

    private bool IsWhile()
    {
        return GetLookAheadTokenKind() == TokenId.While;
    }

    private bool IsWindowBound()
    {
        TokenId tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            case TokenId.IntegerLiteral:
            case TokenId.Current:
            case TokenId.Unbounded:
                return true;
            default:
                return false;
        }
    }

    private bool IsWithHint()
    {
        return GetLookAheadTokenKind() == TokenId.With;
    }

    private bool IsWithOptions()
    {
        return GetLookAheadTokenKind() == TokenId.With;
    }

    private bool IsXmlNamespaces()
    {
        return GetLookAheadTokenKind() == TokenId.Xmlnamespaces;
    }
}
