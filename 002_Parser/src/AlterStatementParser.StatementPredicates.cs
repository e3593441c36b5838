/*
 * Answers yes-or-no lookahead questions for the T-SQL parser. Each method reads the kind of the
 * upcoming token through GetLookAheadTokenKind and tests it against one token or a fixed set, so a
 * caller can choose a statement, clause, option or expression branch. The methods take no
 * arguments and keep no state of their own; everything comes from the lookahead position inherited
 * from TSqlSemanticLookahead. Several checks test the same single token under different names, so
 * only the caller's context tells those cases apart. Only the statement-start and
 * expression-continuation checks can look past the first token.
 */
using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Returns true when a batch-level statement can begin at the lookahead. That is the case for a
    /// label, an opening parenthesis, a semicolon or any of the listed statement keywords. Its
    /// keyword set and fallback are currently identical to CanStartStatement, so editing one switch
    /// leaves the other unchanged.
    /// </summary>
    private bool CanStartBatchStatement()
    {
        var tokenId = GetLookAheadTokenKind();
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
                return true;
            default:
                // A token outside the keyword list still starts a statement when the lookahead is
                // an Identifier and HasNoTrailingStatement also holds. Both must be true, so an
                // identifier alone returns false.
                return AheadIsTokenSequence(TokenId.Identifier) && HasNoTrailingStatement();
        }
    }
    /// <summary>
    /// Accepts the same keyword list and the same identifier fallback as CanStartBatchStatement.
    /// The two checks agree only while both switches are edited together.
    /// </summary>
    private bool CanStartStatement()
    {
        var tokenId = GetLookAheadTokenKind();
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
                return true;
            default:
                return AheadIsTokenSequence(TokenId.Identifier) && HasNoTrailingStatement();
        }
    }
    /// <summary>
    /// Checks whether the lookahead is one of nine statistics option keywords, such as ROWCOUNT,
    /// FULLSCAN, SAMPLE or NORECOMPUTE. Any other token returns false.
    /// </summary>
    private bool IsStatisticsOption()
    {
        var tokenId = GetLookAheadTokenKind();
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
                return true;
            default:
                return false;
        }
    }
    private bool IsStringAgg()
    {
        return this.GetLookAheadTokenKind() == TokenId.String_Agg;
    }
    private bool IsStringLiteral2()
    {
        return this.GetLookAheadTokenKind() == TokenId.StringLiteral;
    }
    /// <summary>
    /// True for either an opening parenthesis or SELECT, so a parenthesized query and a bare SELECT
    /// take the same branch in the caller.
    /// </summary>
    private bool IsParenOrSelect()
    {
        var tokenId = GetLookAheadTokenKind();
        return tokenId == TokenId.OpenParen || tokenId == TokenId.Select;
    }
    /// <summary>
    /// Recognizes exactly five key option keywords: ALGORITHM, CREATION_DISPOSITION,
    /// IDENTITY_VALUE, KEY_SOURCE and PROVIDER_KEY_NAME. Anything else returns false.
    /// </summary>
    private bool IsKeyOption()
    {
        var tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            case TokenId.Algorithm:
            case TokenId.Creation_Disposition:
            case TokenId.Identity_Value:
            case TokenId.Key_Source:
            case TokenId.Provider_Key_Name:
                return true;
            default:
                return false;
        }
    }
    private bool IsSystemVersioning()
    {
        return this.GetLookAheadTokenKind() == TokenId.System_Versioning;
    }
    /// <summary>
    /// True when the token can open a table constraint: CONSTRAINT for a named one, or CHECK,
    /// FOREIGN, PRIMARY or UNIQUE directly.
    /// </summary>
    private bool IsConstraintKeyword()
    {
        var tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            case TokenId.Check:
            case TokenId.Constraint:
            case TokenId.Foreign:
            case TokenId.Primary:
            case TokenId.Unique:
                return true;
            default:
                return false;
        }
    }
    private bool IsForeignKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Foreign;
    }
    /// <summary>
    /// This check, IsWithClauseStart, IsWithHint, IsWithOptions and IsWithCte all test for the same
    /// With token and return the same result. Which meaning applies depends only on where the
    /// caller invokes them.
    /// </summary>
    private bool IsWithKeyword2()
    {
        return this.GetLookAheadTokenKind() == TokenId.With;
    }
    private bool IsWithClauseStart()
    {
        return this.GetLookAheadTokenKind() == TokenId.With;
    }
    private bool IsIndexKeyword2()
    {
        return this.GetLookAheadTokenKind() == TokenId.Index;
    }
    /// <summary>
    /// Covers twelve table option keywords. System_Versioning is in this set and is also tested
    /// alone by IsSystemVersioning, so a caller that tries this check first takes the general
    /// option branch for it.
    /// </summary>
    private bool IsTableOption()
    {
        var tokenId = GetLookAheadTokenKind();
        switch (tokenId)
        {
            case TokenId.Data_Compression:
            case TokenId.Data_Deletion:
            case TokenId.Durability:
            case TokenId.Filetable_Collate_Filename:
            case TokenId.Filetable_Directory:
            case TokenId.Filetable_Fullpath_Unique_Constraint_Name:
            case TokenId.Filetable_Primary_Key_Constraint_Name:
            case TokenId.Filetable_Streamid_Unique_Constraint_Name:
            case TokenId.Ledger:
            case TokenId.Memory_Optimized:
            case TokenId.Remote_Data_Archive:
            case TokenId.System_Versioning:
                return true;
            default:
                return false;
        }
    }
    private bool IsTablesampleKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Tablesample;
    }
    private bool IsValuesKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Values;
    }
    private bool IsTempVariable()
    {
        return this.GetLookAheadTokenKind() == TokenId.TempVar;
    }
    private bool IsTextImageOn()
    {
        return this.GetLookAheadTokenKind() == TokenId.Textimage_On;
    }
    private bool IsThrowKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Throw;
    }
    /// <summary>
    /// IsTopKeyword and IsTopClauseStart both test the Top token and give the same answer for any
    /// input.
    /// </summary>
    private bool IsTopKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Top;
    }
    private bool IsTopClauseStart()
    {
        return this.GetLookAheadTokenKind() == TokenId.Top;
    }
    private bool IsTrimKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Trim;
    }
    private bool IsTruncateKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Truncate;
    }
    private bool IsTryCastKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Try_Cast;
    }
    private bool IsTryConvertKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Try_Convert;
    }
    private bool IsTryParseKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Try_Parse;
    }
    /// <summary>
    /// Decides whether the upcoming tokens can continue or begin an operand. A dot, a local or temp
    /// variable, an asterisk, or the COALESCE, LEFT, NULLIF and RIGHT keywords qualify at once from
    /// the first token alone.
    /// </summary>
    private bool IsExpressionContinuation()
    {
        var tokenId = GetLookAheadTokenKind();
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
                return true;
            default:
                // Because && binds tighter than ||, the last term is (AheadIsDataTypeName() &&
                // AheadTwoIs(OpenParen)). A data type name followed by an opening parenthesis
                // qualifies, while a data type name alone qualifies only if AheadIsIdentifier
                // holds. Two consecutive Minus tokens, or Plus followed by Minus, also qualify.
                return AheadIsTokenSequence(TokenId.Subtraction, TokenId.Subtraction) || AheadIsTokenSequence(TokenId.Addition, TokenId.Subtraction) || AheadIsIdentifier() || AheadIsDataTypeName() && AheadTwoIs(TokenId.OpenParen);
        }
    }
    private bool IsUnpivotKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Unpivot;
    }
    /// <summary>
    /// IsUpdateKeyword, IsUpdateClauseStart and IsUpdateOption all compare against the same Update
    /// token.
    /// </summary>
    private bool IsUpdateKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Update;
    }
    private bool IsUpdateClauseStart()
    {
        return this.GetLookAheadTokenKind() == TokenId.Update;
    }
    private bool IsUpdateOption()
    {
        return this.GetLookAheadTokenKind() == TokenId.Update;
    }
    private bool IsUseKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Use;
    }
    /// <summary>
    /// IsLocalVariable2 and IsLocalVariableStart2 both test for a LocalVar token and give the same
    /// answer.
    /// </summary>
    private bool IsLocalVariable2()
    {
        return this.GetLookAheadTokenKind() == TokenId.LocalVar;
    }
    private bool IsLocalVariableStart2()
    {
        return this.GetLookAheadTokenKind() == TokenId.LocalVar;
    }
    private bool IsWithHint()
    {
        return this.GetLookAheadTokenKind() == TokenId.With;
    }
    private bool IsWaitForKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Waitfor;
    }
    private bool IsWhereKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Where;
    }
    private bool IsWhileKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.While;
    }
    /// <summary>
    /// A window frame bound starts with an integer literal (as in 5 PRECEDING), CURRENT (as in
    /// CURRENT ROW) or UNBOUNDED. Every other token returns false.
    /// </summary>
    private bool IsWindowFrameBound()
    {
        var tokenId = GetLookAheadTokenKind();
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
    private bool IsWithOptions()
    {
        return this.GetLookAheadTokenKind() == TokenId.With;
    }
    private bool IsWithCte()
    {
        return this.GetLookAheadTokenKind() == TokenId.With;
    }
    private bool IsXmlNamespacesKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Xmlnamespaces;
    }
}
