/*
 * Boolean predicates that a grammar consults before it picks an alternative: each reads the kind
 * of the upcoming token through GetLookAheadTokenKind and reports whether that token can start a
 * given construct. Most compare against a single token kind or a fixed set. IsExpression,
 * IsSimpleCaseSwitchValue, IsStatement and IsUdtOrColumnReference fall back to the multi-token
 * Ahead... checks when the single-token test fails. Many predicates have identical bodies (for
 * example IsWith, IsTableHintClause, IsViewOptions and IsWithOptions all accept only WITH), so the
 * grammar rule that asks decides what a match means, and editing one predicate does not change its
 * twins.
 */
using Parser.TSQL.Base;
using TI = Parser.TSQL.Base.TokenId;


// ReSharper disable InconsistentNaming
internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    /// <summary>
    /// Accepts keywords that can name a permission. The set mixes statement verbs such as ALTER,
    /// SELECT and EXECUTE with permission-only words such as CONTROL, IMPERSONATE and UNMASK. Many
    /// of these also satisfy IsStatement, so the two can only be told apart by the rule that calls
    /// them.
    /// </summary>
    bool IsPermission()
    {
        return GetLookAheadTokenKind() switch
        {
            TI.Alter         or
            TI.Backup        or
            TI.Checkpoint    or
            TI.Create        or
            TI.Delete        or
            TI.Exec          or
            TI.Execute       or
            TI.Insert        or
            TI.Kill          or
            TI.References    or
            TI.Select        or
            TI.Shutdown      or
            TI.Update        or
            TI.View          or
            TI.Administer    or
            TI.Authenticate  or
            TI.Connect       or
            TI.Control       or
            TI.Impersonate   or
            TI.Receive       or
            TI.Send          or
            TI.Showplan      or
            TI.Subscribe     or
            TI.Take          or
            TI.Unmask        or
            TI.Unsafe
                => true,
            _   => false
        };
    }

    /// <summary>
    /// Only PRINT qualifies here; no other statement keyword is accepted.
    /// </summary>
    bool IsYieldStatement()
    {
        return GetLookAheadTokenKind() == TI.Print;
    }
    bool IsWith()
    {
        return GetLookAheadTokenKind() == TI.With;
    }
    /// <summary>
    /// IsDeclaration and IsAssignment perform this same LocalVar test.
    /// </summary>
    bool IsLocalVar()
    {
        return GetLookAheadTokenKind() == TI.LocalVar;
    }


    /// <summary>
    /// Returns the same result as IsOpenParenOrSelect and IsSubquery. An open parenthesis is
    /// accepted without looking further, so a parenthesised scalar expression also passes this
    /// test.
    /// </summary>
    bool IsSubqueryOrQueryExpression()
    {
        var ti = GetLookAheadTokenKind();
        return ti switch
        {
            TI.OpenParen or TI.Select => true,
            _                         => false
        };
    }
    bool IsSelectNoParensToken()
    {
        return GetLookAheadTokenKind() == TI.Select;
    }
    /// <summary>
    /// Accepts only MOVE, REBUILD and REORGANIZE.
    /// </summary>
    bool IsOnlineElement()
    {
        var ti = GetLookAheadTokenKind();
        return
            ti switch
            {
                TI.Move or TI.Rebuild or TI.Reorganize => true,
                _                                      => false,
            };
    }

    bool IsRaiseErrorStatement()
    {
        return GetLookAheadTokenKind() == TI.Raiserror;
    }
    /// <summary>
    /// Checks a cheap fixed set of operand-starting tokens first, and only falls back to the helper
    /// checks when that set misses. The set includes unary signs, NOT, NULL, CASE and the niladic
    /// user and timestamp keywords. Multiplication is included so that a bare `*` counts as an
    /// operand. For example, `-5` matches Subtraction and returns true without any helper being
    /// called.
    /// </summary>
    bool IsExpression()
    {
        var ti = GetLookAheadTokenKind();
        var isOperandToken = ti switch
        {
            TI.Dot      or
            TI.HexIntegerLiteral or
            TI.LocalVar     or
            TI.MoneyLiteral or
            TI.OpenBrace    or
            TI.OpenParen    or
            TI.StringLiteral or
            TI.TempVar      or
            TI.Addition     or
            TI.BitwiseNot   or
            TI.IntegerLiteral or
            TI.Multiplication or
            TI.RealLiteral  or
            TI.Subtraction or
            TI.Case        or
            TI.Current_Timestamp or
            TI.Current_User  or
            TI.Not          or
            TI.Null         or
            TI.Session_User or
            TI.System_User  or
            TI.User => true,
            _ => false
        };

        // The `||` chain runs left to right and stops at the first helper that returns true, so
        // the helpers run only for tokens outside the fixed set.
        return isOperandToken ||
            AheadIsIdentifier() ||
            AheadIsTableFunctionCall() ||
            AheadIsExpressionStart() ||
            AheadIsStatementKeyword() ||
            AheadIsRankingFunctionCall();
    }

    /// <summary>
    /// RANK is the only token accepted; other ranking functions go through IsRankingFunction.
    /// </summary>
    bool IsFunctionLike()
    {
        return GetLookAheadTokenKind() == TI.Rank;
    }
    bool IsReal()
    {
        return GetLookAheadTokenKind() == TI.RealLiteral;
    }
    /// <summary>
    /// Option names that may appear in an index option list. MAXDOP is also accepted by
    /// IsStatisticsOption, so one token can satisfy both predicates.
    /// </summary>
    bool IsIndexOption()
    {
        var ti = GetLookAheadTokenKind();
        return ti switch
        {
            TI.Fillfactor or
            TI.Allow_Page_Locks or
            TI.Allow_Row_Locks or
            TI.Data_Compression or
            TI.Ignore_Dup_Key or
            TI.Max_Duration or
            TI.Maxdop or
            TI.Online or
            TI.Pad_Index or
            TI.Resumable or
            TI.Sort_In_Tempdb or
            TI.Statistics_Incremental or
            TI.Statistics_Norecompute or
            TI.Xml_Compression => true,
            _ => false
        };
    }

    bool IsReceiveStatement()
    {
        return GetLookAheadTokenKind() == TI.Receive;
    }
    bool IsReconfigure()
    {
        return GetLookAheadTokenKind() == TI.Reconfigure;
    }
    bool IsRenameStatement()
    {
        return GetLookAheadTokenKind() == TI.Rename;
    }
    bool IsRestore()
    {
        return GetLookAheadTokenKind() == TI.Restore;
    }
    bool IsReturnStatement()
    {
        return GetLookAheadTokenKind() == TI.Return;
    }
    bool IsRevert()
    {
        return GetLookAheadTokenKind() == TI.Revert;
    }
    bool IsRevoke()
    {
        return GetLookAheadTokenKind() == TI.Revoke;
    }
    bool IsRight()
    {
        return GetLookAheadTokenKind() == TI.Right;
    }
    bool IsRollbackStatement()
    {
        return GetLookAheadTokenKind() == TI.Rollback;
    }
    /// <summary>
    /// Accepts CUBE as well as ROLLUP, whereas IsSimpleRollup accepts ROLLUP alone.
    /// </summary>
    bool IsRollup()
    {
        var ti = GetLookAheadTokenKind();
        return ti is TI.Cube or TI.Rollup;
    }
    bool IsSimpleRollup()
    {
        var ti = GetLookAheadTokenKind();
        return ti == TI.Rollup;
    }
    bool IsRowNumber()
    {
        var ti = GetLookAheadTokenKind();
        return ti == TI.Row_Number;
    }
    bool IsRowsOrRange()
    {
        var ti = GetLookAheadTokenKind();
        return ti is TI.Range or TI.Rows;
    }
    /// <summary>
    /// Accepts SAVEPOINT, and TRAN or TRANSACTION in both their short and long spellings.
    /// </summary>
    bool IsSavepointReference()
    {
        var ti = GetLookAheadTokenKind();
        return ti is TI.Savepoint or TI.Tran or TI.Transaction;
    }
    bool IsSave()
    {
        return GetLookAheadTokenKind() == TI.Save;
    }
    /// <summary>
    /// Makes the same CASE test as IsSimpleWhen, so a true result from either one does not tell the
    /// two forms apart.
    /// </summary>
    bool IsSearchedWhen()
    {
        return GetLookAheadTokenKind() == TI.Case;
    }
    /// <summary>
    /// Accepts DATABASE, SCHEMA and USER, plus a fixed list of object-class keywords such as
    /// ASSEMBLY, CERTIFICATE, LOGIN and XML.
    /// </summary>
    bool IsOptionalSchemaOrDatabase()
    {
        var ti = GetLookAheadTokenKind();
        return ti switch
        {
            TI.Database or TI.Schema or TI.User or
            TI.Application or TI.Assembly or TI.Asymmetric or TI.Availability or TI.Certificate or TI.Contract or TI.Endpoint or
            TI.Fulltext or TI.Login or TI.Message or TI.Object or TI.Remote or TI.Role or TI.Route or TI.Search or TI.Server or
            TI.Service or TI.Symmetric or TI.Type or TI.Xml => true,
            _ => false
        };
    }
    /// <summary>
    /// Uses the same fixed token set as IsExpression. The helper chain additionally tries
    /// named-argument and compound-assignment forms before the statement-keyword check, so every
    /// lookahead that IsExpression accepts is accepted here too.
    /// </summary>
    bool IsSimpleCaseSwitchValue()
    {
        var ti = GetLookAheadTokenKind();
        return ti switch
        {
            TI.Dot      or
            TI.HexIntegerLiteral or
            TI.LocalVar     or
            TI.MoneyLiteral or
            TI.OpenBrace    or
            TI.OpenParen    or
            TI.StringLiteral or
            TI.TempVar      or
            TI.Addition     or
            TI.BitwiseNot   or
            TI.IntegerLiteral or
            TI.Multiplication or
            TI.RealLiteral  or
            TI.Subtraction or
            TI.Case        or
            TI.Current_Timestamp or
            TI.Current_User  or
            TI.Not          or
            TI.Null         or
            TI.Session_User or
            TI.System_User or
            TI.User => true,
            _ => false
        } ||
            AheadIsIdentifier() ||
            AheadIsTableFunctionCall() ||
            AheadIsExpressionStart() ||
            AheadIsNamedArgument() ||
            AheadIsCompoundAssignment() ||
            AheadIsStatementKeyword() ||
            AheadIsRankingFunctionCall();
    }
    bool IsOpenParenOrSelect()
    {
        var ti = GetLookAheadTokenKind();
        return ti is TI.OpenParen or TI.Select;
    }
    bool IsSend()
    {
        return GetLookAheadTokenKind() == TI.Send;
    }
    /// <summary>
    /// NO is included so that the negated forms can be recognised by their first token, as in NO
    /// CACHE, NO CYCLE, NO MAXVALUE and NO MINVALUE.
    /// </summary>
    bool IsSequenceParameter()
    {
        var ti = GetLookAheadTokenKind();
        return ti switch
        {
            TI.Cache or TI.Cycle or TI.Increment or TI.Maxvalue or TI.Minvalue or TI.No or TI.Restart or TI.Start => true,
            _ => false
        };
    }
    bool IsServiceCredential()
    {
        var ti = GetLookAheadTokenKind();
        return ti is TI.Certificate or TI.Windows;
    }
    bool IsSet()
    {
        return GetLookAheadTokenKind() == TI.Set;
    }
    /// <summary>
    /// The session SET option names, from ANSI_DEFAULTS through XACT_ABORT. A token outside this
    /// list returns false even when it is a valid SET target.
    /// </summary>
    bool IsSpecialOption()
    {
        var ti = GetLookAheadTokenKind();
        return ti switch
        {
            TI.Ansi_Defaults or TI.Ansi_Null_Dflt_Off or TI.Ansi_Null_Dflt_On or TI.Ansi_Nulls or TI.Ansi_Padding or TI.Ansi_Warnings or TI.Arithabort or TI.Arithignore or TI.Concat_Null_Yields_Null or TI.Cursor_Close_On_Commit or TI.Fmtonly or TI.Forceplan or TI.Implicit_Transactions or TI.Nocount or TI.Noexec or TI.Numeric_Roundabort or TI.Parseonly or TI.Quoted_Identifier or TI.Remote_Proc_Transactions or TI.Showplan_All or TI.Showplan_Text or TI.Showplan_Xml or TI.Xact_Abort => true,
            _ => false
        };
    }
    bool IsSetuser()
    {
        return GetLookAheadTokenKind() == TI.Setuser;
    }
    bool IsShutdown()
    {
        return GetLookAheadTokenKind() == TI.Shutdown;
    }
    /// <summary>
    /// Besides the sign tokens, a plain integer literal also passes, so an unsigned integer is
    /// accepted. Real, money and hex literals are not, which is unlike IsSignedConstant.
    /// </summary>
    bool IsSignedConstantOperator()
    {
        var ti = GetLookAheadTokenKind();
        return ti switch
        {
            TI.Addition     or
            TI.BitwiseNot   or
            TI.IntegerLiteral or
            TI.Subtraction => true,
            _ => false
        };
    }
    /// <summary>
    /// A superset of IsSignedConstantOperator that adds hex, money and real literals.
    /// </summary>
    bool IsSignedConstant()
    {
        var ti = GetLookAheadTokenKind();
        return ti switch
        {
            TI.HexIntegerLiteral or
            TI.MoneyLiteral or
            TI.Addition     or
            TI.BitwiseNot   or
            TI.IntegerLiteral or
            TI.RealLiteral  or
            TI.Subtraction => true,
            _ => false
        };
    }
    bool IsSimpleWhen()
    {
        return GetLookAheadTokenKind() == TI.Case;
    }
    bool IsRankingFunction()
    {
        return AheadIsRankingFunctionCall();
    }
    /// <summary>
    /// Statement-starting tokens, including a label, an open parenthesis and a bare semicolon. If
    /// none of them matches, the fallback requires a bracketed identifier ahead that
    /// HasNoTrailingStatement also accepts. `&amp;&amp;` binds tighter than `||`, so both parts of
    /// the fallback must hold, and they are evaluated only when the list misses.
    /// </summary>
    bool IsStatement()
    {
        return GetLookAheadTokenKind() switch
        {
            TI.LabelName     or
            TI.OpenParen     or
            TI.Semicolon     or
            TI.Add           or
            TI.Alter         or
            TI.Backup        or
            TI.Begin         or
            TI.Break         or
            TI.Bulk          or
            TI.Checkpoint    or
            TI.Close         or
            TI.Commit        or
            TI.Continue      or
            TI.Create        or
            TI.Dbcc          or
            TI.Deallocate    or
            TI.Declare       or
            TI.Delete        or
            TI.Deny          or
            TI.Drop          or
            TI.End           or
            TI.Exec          or
            TI.Execute       or
            TI.Fetch         or
            TI.Goto          or
            TI.Grant         or
            TI.If            or
            TI.Insert        or
            TI.Kill          or
            TI.Merge         or
            TI.Open          or
            TI.Print         or
            TI.Raiserror     or
            TI.Reconfigure   or
            TI.Rename        or
            TI.Restore       or
            TI.Return        or
            TI.Revert        or
            TI.Revoke        or
            TI.Rollback      or
            TI.Save          or
            TI.Select        or
            TI.Set           or
            TI.Setuser       or
            TI.Shutdown      or
            TI.Truncate      or
            TI.Update        or
            TI.Use           or
            TI.Waitfor       or
            TI.While         or
            TI.With          or
            TI.Copy          or
            TI.Disable       or
            TI.Enable        or
            TI.Get           or
            TI.Go            or
            TI.Send          or
            TI.Throw
                => true,
            _   => false
        } || AheadIsTokenSequence(TI.BracketedIdentifier) && HasNoTrailingStatement();
    }
    /// <summary>
    /// Delegates entirely to IsStatement, so any change there changes which tokens can open a
    /// block.
    /// </summary>
    bool IsStatementBlock()
    {
        return IsStatement();
    }
    /// <summary>
    /// MAXDOP here overlaps with IsIndexOption.
    /// </summary>
    bool IsStatisticsOption()
    {
        var ti = GetLookAheadTokenKind();
        return ti switch
        {
            TI.Rowcount or TI.Auto_Drop or TI.Fullscan or TI.Incremental or TI.Maxdop or TI.Norecompute or TI.Pagecount or TI.Sample or TI.Stats_Stream => true,
            _ => false
        };
    }
    bool IsStringAgg()
    {
        return GetLookAheadTokenKind() == TI.String_Agg;
    }
    bool IsStringLiteral()
    {
        return GetLookAheadTokenKind() == TI.StringLiteral;
    }
    bool IsSubquery()
    {
        var ti = GetLookAheadTokenKind();
        return ti is TI.OpenParen or TI.Select;
    }
    /// <summary>
    /// Accepts the option names ALGORITHM, CREATION_DISPOSITION, IDENTITY_VALUE, KEY_SOURCE and
    /// PROVIDER_KEY_NAME.
    /// </summary>
    bool IsSymmetricKeyOption()
    {
        var ti = GetLookAheadTokenKind();
        return ti switch
        {
            TI.Algorithm or TI.Creation_Disposition or TI.Identity_Value or TI.Key_Source or TI.Provider_Key_Name => true,
            _ => false
        };
    }
    /// <summary>
    /// A named constraint starts with CONSTRAINT, and an unnamed one with PRIMARY or UNIQUE. Other
    /// constraint keywords are not accepted here.
    /// </summary>
    bool IsTableConstraint()
    {
        var ti = GetLookAheadTokenKind();
        return ti is TI.Constraint or TI.Primary or TI.Unique;
    }
    bool IsTableHintClause()
    {
        return GetLookAheadTokenKind() == TI.With;
    }
    bool IsTableOptionsClause()
    {
        return GetLookAheadTokenKind() == TI.With;
    }
    bool IsTableIndex()
    {
        return GetLookAheadTokenKind() == TI.Index;
    }
    /// <summary>
    /// Accepts both CLUSTERED and CLUSTER as distinct tokens, along with DISTRIBUTION, HEAP,
    /// LOCATION and PARTITION.
    /// </summary>
    bool IsTableOption()
    {
        var ti = GetLookAheadTokenKind();
        return ti switch
        {
            TI.Clustered or TI.Cluster or TI.Distribution or TI.Heap or TI.Location or TI.Partition => true,
            _ => false
        };
    }
    bool IsTableWithClause()
    {
        return GetLookAheadTokenKind() == TI.With;
    }
    bool IsTablesample()
    {
        return GetLookAheadTokenKind() == TI.Tablesample;
    }
    bool IsTableValueConstructor()
    {
        return GetLookAheadTokenKind() == TI.Values;
    }
    bool IsTempVar()
    {
        return GetLookAheadTokenKind() == TI.TempVar;
    }
    bool IsThrow()
    {
        return GetLookAheadTokenKind() == TI.Throw;
    }
    bool IsTop()
    {
        return GetLookAheadTokenKind() == TI.Top;
    }
    bool IsTopClause()
    {
        return GetLookAheadTokenKind() == TI.Top;
    }
    bool IsTrim()
    {
        return GetLookAheadTokenKind() == TI.Trim;
    }
    bool IsTruncateTable()
    {
        return GetLookAheadTokenKind() == TI.Truncate;
    }
    bool IsTryCast()
    {
        return GetLookAheadTokenKind() == TI.Try_Cast;
    }
    bool IsTryConvert()
    {
        return GetLookAheadTokenKind() == TI.Try_Convert;
    }
    bool IsTryParse()
    {
        return GetLookAheadTokenKind() == TI.Try_Parse;
    }
    /// <summary>
    /// Accepts a fixed set first: `.`, variables, `*`, and the function keywords COALESCE, LEFT,
    /// NULLIF and RIGHT. It then tries two-token sequences of identifier followed by identifier
    /// (either bare or quoted first), then any identifier. The last term is grouped as data type
    /// name `&amp;&amp;` an open parenthesis in the second lookahead position, because `&amp;&amp;`
    /// binds tighter than `||`.
    /// </summary>
    bool IsUdtOrColumnReference()
    {
        var ti = GetLookAheadTokenKind();
        return ti switch
        {
            TI.Dot or TI.LocalVar or TI.TempVar or TI.Multiplication or TI.Coalesce or TI.Left or TI.Nullif or TI.Right => true,
            _ => false
        } ||
            AheadIsTokenSequence(TI.Identifier, TI.Identifier) ||
            AheadIsTokenSequence(TI.BracketedIdentifier, TI.Identifier) ||
            AheadIsIdentifier() ||
            AheadIsDataTypeName() && AheadTwoIs(TI.OpenParen);
    }
    bool IsUnpivot()
    {
        return GetLookAheadTokenKind() == TI.Unpivot;
    }
    /// <summary>
    /// IsUpdate, IsUpdateStatement and IsUpdateClause all perform this same UPDATE test.
    /// </summary>
    bool IsUpdate()
    {
        return GetLookAheadTokenKind() == TI.Update;
    }
    bool IsUpdateStatement()
    {
        return GetLookAheadTokenKind() == TI.Update;
    }
    bool IsUpdateClause()
    {
        return GetLookAheadTokenKind() == TI.Update;
    }
    bool IsUseStatement()
    {
        return GetLookAheadTokenKind() == TI.Use;
    }
    bool IsDeclaration()
    {
        return GetLookAheadTokenKind() == TI.LocalVar;
    }
    bool IsAssignment()
    {
        return GetLookAheadTokenKind() == TI.LocalVar;
    }
    bool IsViewOptions()
    {
        return GetLookAheadTokenKind() == TI.With;
    }
    bool IsWaitForStatement()
    {
        return GetLookAheadTokenKind() == TI.Waitfor;
    }
    bool IsWhereClause()
    {
        return GetLookAheadTokenKind() == TI.Where;
    }
    bool IsWhile()
    {
        return GetLookAheadTokenKind() == TI.While;
    }
    /// <summary>
    /// Accepts an integer literal (an offset bound), CURRENT or UNBOUNDED. Any other token returns
    /// false.
    /// </summary>
    bool IsWindowFrameBoundaryEndPredicate()
    {
        var ti = GetLookAheadTokenKind();
        return ti switch
        {
            TI.IntegerLiteral or TI.Current or TI.Unbounded => true,
            _ => false
        };
    }
    bool IsWithExternalAccessApp()
    {
        return GetLookAheadTokenKind() == TI.With;
    }
    bool IsWithOptions()
    {
        return GetLookAheadTokenKind() == TI.With;
    }
    /// <summary>
    /// Checks for the XMLNAMESPACES token itself, not WITH, unlike the other With-named predicates.
    /// </summary>
    bool IsWithXmlNamespaces()
    {
        return GetLookAheadTokenKind() == TI.Xmlnamespaces;
    }
}
