/*
 * Answers yes/no questions about which SQL construct begins at the parser's current position, for
 * a DB2-style grammar. Each predicate on Db2SemanticParser reads the current token id through
 * CurrentTokenId. Some also use the lookahead helpers LookAheadSequence, LookAheadIs2,
 * IsSecondTokenId and NextTokenIn, or delegate to IsNonReservedWord, IsSpecialKeyword and
 * IsTypeStart. None of them advances or changes parser state itself, so callers can test several
 * alternatives in any order before committing to one. StatementWithChild is a syntax-tree
 * statement with one optional quoted-string child and a boolean flag.
 */
using Parser.Base;
using Parser.Db2;
using Parser.TSQL.Base.Ast;
using System;

internal sealed partial class Db2SemanticParser : BaseSemantic
{
    /// <summary>
    /// Single-keyword predicates like this one do nothing but compare the result of CurrentTokenId
    /// with one TokenId, so they carry no state and can be called repeatedly at the same position.
    /// </summary>
    private bool IsIntegerLiteral()
    {
        return CurrentTokenId() == TokenId.IntegerLiteral;
    }
    private bool IsWith()
    {
        return CurrentTokenId() == TokenId.With;
    }
    private bool IsIterate()
    {
        return CurrentTokenId() == TokenId.Iterate;
    }
    /// <summary>
    /// True for the three keywords that can join two queries; for example a current token of Union
    /// returns true, while a following ALL or DISTINCT is left for the caller to examine.
    /// </summary>
    private bool IsSetOperator()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Except:
            case TokenId.Intersect:
            case TokenId.Union:
                return true;
        }
        return false;
    }
    /// <summary>
    /// Accepts name-like tokens (Colon, Identifier, QuotedIdentifier), an opening parenthesis,
    /// Multiplication and a set of keywords that can open a table reference. Anything else is
    /// decided by IsSpecialKeyword, so that method can widen the accepted set. IsNameStart and
    /// IsColumnNameStart use exactly the same list and fallback.
    /// </summary>
    private bool IsTableReferenceStart()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.OpenParen:
            case TokenId.QuotedIdentifier:
            case TokenId.Multiplication:
            case TokenId.External:
            case TokenId.Final:
            case TokenId.Lateral:
            case TokenId.New:
            case TokenId.Old:
            case TokenId.Only:
            case TokenId.Outer:
            case TokenId.Table:
            case TokenId.Unnest:
                return true;
        }
        return IsSpecialKeyword();
    }
    /// <summary>
    /// Despite its name, the result is whatever IsNonReservedWord returns for the current position.
    /// IsNextTokenDelimiterAlt and the IsBoundaryMarker methods behave identically.
    /// </summary>
    private bool IsNextTokenDelimiter()
    {
        return IsNonReservedWord();
    }
    private bool IsLeave()
    {
        return CurrentTokenId() == TokenId.Leave;
    }
    /// <summary>
    /// Groups Not with Compact and Logged, so a caller can branch on any of these three leading
    /// keywords with one test.
    /// </summary>
    private bool IsNotModifier()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Not:
            case TokenId.Compact:
            case TokenId.Logged:
                return true;
        }
        return false;
    }
    private bool IsUse()
    {
        return CurrentTokenId() == TokenId.Use;
    }
    private bool IsLock()
    {
        return CurrentTokenId() == TokenId.Lock;
    }
    private bool IsLoop()
    {
        return CurrentTokenId() == TokenId.Loop;
    }
    private bool IsMerge()
    {
        return CurrentTokenId() == TokenId.Merge;
    }
    private bool IsWhen()
    {
        return CurrentTokenId() == TokenId.When;
    }
    /// <summary>
    /// Name-like tokens count as a data-type start alongside the built-in type keywords, so a type
    /// written as a plain or quoted name also passes. IsParameterStart repeats this list and adds
    /// the parameter-mode keywords.
    /// </summary>
    private bool IsDataTypeStart()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.QuotedIdentifier:
            case TokenId.Bigint:
            case TokenId.Binary:
            case TokenId.Blob:
            case TokenId.Boolean:
            case TokenId.Char:
            case TokenId.Character:
            case TokenId.Clob:
            case TokenId.Date:
            case TokenId.Dec:
            case TokenId.Decimal:
            case TokenId.Double:
            case TokenId.Float:
            case TokenId.Graphic:
            case TokenId.Int:
            case TokenId.Integer:
            case TokenId.National:
            case TokenId.Nchar:
            case TokenId.Numeric:
            case TokenId.Real:
            case TokenId.Smallint:
            case TokenId.Time:
            case TokenId.Timestamp:
            case TokenId.Varchar:
            case TokenId.Dbclob:
            case TokenId.Num:
            case TokenId.Nvarchar:
            case TokenId.Vargraphic:
            case TokenId.Xml:
                return true;
        }
        return false;
    }
    private bool IsMethodOrOverriding()
    {
        TokenId tokenId = CurrentTokenId();
        if (tokenId == TokenId.Method || tokenId == TokenId.Overriding)
        {
            return true;
        }
        return false;
    }
    private bool IsParenOrLateral()
    {
        TokenId tokenId = CurrentTokenId();
        if (tokenId == TokenId.OpenParen || tokenId == TokenId.Lateral)
        {
            return true;
        }
        return false;
    }
    private bool IsNot()
    {
        return CurrentTokenId() == TokenId.Not;
    }
    /// <summary>
    /// Covers hexadecimal, integer and real literal tokens; a leading sign is a separate Addition
    /// or Subtraction token and is not accepted here.
    /// </summary>
    private bool IsNumericLiteral()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.HexIntegerLiteral:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
                return true;
        }
        return false;
    }
    private bool IsOffset()
    {
        return CurrentTokenId() == TokenId.Offset;
    }
    private bool IsRef()
    {
        return CurrentTokenId() == TokenId.Ref;
    }
    private bool IsOnly()
    {
        return CurrentTokenId() == TokenId.Only;
    }
    private bool IsOpen()
    {
        return CurrentTokenId() == TokenId.Open;
    }
    private bool IsNextTokenDelimiterAlt()
    {
        return IsNonReservedWord();
    }
    private bool IsOrder()
    {
        return CurrentTokenId() == TokenId.Order;
    }
    /// <summary>
    /// The switch catches literals, an opening parenthesis, unary plus or minus, Case, Not and Null
    /// directly. For example "-5" is accepted at the Subtraction token before the literal is seen.
    /// After that, Exists counts only when LookAheadSequence sees it followed by an opening
    /// parenthesis. A non-reserved word or a type start also qualifies.
    /// IsExpressionStartWithExists, IsValueExpressionStart2 and IsOperandStart are identical, and
    /// each call allocates a new two-element array for the lookahead.
    /// </summary>
    private bool IsExpressionStart2()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.HexIntegerLiteral:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.Addition:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Not:
            case TokenId.Null:
                return true;
        }
        if (LookAheadSequence(new TokenId[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart())
        {
            return true;
        }
        return false;
    }
    private bool IsOrganize()
    {
        return CurrentTokenId() == TokenId.Organize;
    }
    private bool IsOpenParen2()
    {
        return CurrentTokenId() == TokenId.OpenParen;
    }
    private bool IsOuter()
    {
        return CurrentTokenId() == TokenId.Outer;
    }
    /// <summary>
    /// Extends the data-type start set with In, Inout and Out. A parameter may therefore open with
    /// a mode keyword, a name, or directly with a type keyword.
    /// </summary>
    private bool IsParameterStart()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.QuotedIdentifier:
            case TokenId.Bigint:
            case TokenId.Binary:
            case TokenId.Blob:
            case TokenId.Boolean:
            case TokenId.Char:
            case TokenId.Character:
            case TokenId.Clob:
            case TokenId.Date:
            case TokenId.Dec:
            case TokenId.Decimal:
            case TokenId.Double:
            case TokenId.Float:
            case TokenId.Graphic:
            case TokenId.Int:
            case TokenId.Integer:
            case TokenId.National:
            case TokenId.Nchar:
            case TokenId.Numeric:
            case TokenId.Real:
            case TokenId.Smallint:
            case TokenId.Time:
            case TokenId.Timestamp:
            case TokenId.Varchar:
            case TokenId.Dbclob:
            case TokenId.Num:
            case TokenId.Nvarchar:
            case TokenId.Vargraphic:
            case TokenId.Xml:
            case TokenId.In:
            case TokenId.Inout:
            case TokenId.Out:
                return true;
        }
        return false;
    }
    private bool IsOpeningParenthesis()
    {
        return CurrentTokenId() == TokenId.OpenParen;
    }
    /// <summary>
    /// The unsigned range check accepts exactly the two consecutive ids 365 and 366 in one
    /// comparison. Ids below 365 wrap to huge values after the subtraction; for example 364 - 365 =
    /// -1 becomes 4294967295, which fails the &lt;= 1 test. Ending and Starting are tested
    /// separately.
    /// </summary>
    private bool IsEndingOrStarting()
    {
        TokenId tokenId = CurrentTokenId();
        if (tokenId == TokenId.Ending || (uint)(tokenId - 365) <= 1u || tokenId == TokenId.Starting)
        {
            return true;
        }
        return false;
    }
    private bool IsExpressionStartWithExists()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.HexIntegerLiteral:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.Addition:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Not:
            case TokenId.Null:
                return true;
        }
        if (LookAheadSequence(new TokenId[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart())
        {
            return true;
        }
        return false;
    }
    private bool IsPartition()
    {
        return CurrentTokenId() == TokenId.Partition;
    }
    /// <summary>
    /// Same three-way test as IsInIndexOrLongAlt, and all three keywords also appear in
    /// IsTableOption.
    /// </summary>
    private bool IsInIndexOrLong()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.In:
            case TokenId.Index:
            case TokenId.Long:
                return true;
        }
        return false;
    }
    /// <summary>
    /// A string literal and a few register-like keywords (Current, Current_Path, System, User)
    /// return true at once. For any other token the result is the negation of LookAheadIs2 for a
    /// fixed token id, so it is true unless that lookahead matches.
    /// </summary>
    private bool IsSpecialValueStart()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.StringLiteral:
            case TokenId.Current:
            case TokenId.Current_Path:
            case TokenId.System:
            case TokenId.User:
                return true;
        }
        return !LookAheadIs2((TokenId)118);
    }
    private bool IsPeriod()
    {
        return CurrentTokenId() == TokenId.Period;
    }
    private bool IsFor()
    {
        return CurrentTokenId() == TokenId.For;
    }
    private bool IsPrepare()
    {
        return CurrentTokenId() == TokenId.Prepare;
    }
    /// <summary>
    /// Same accepted set and IsSpecialKeyword fallback as IsTableReferenceStart and
    /// IsColumnNameStart.
    /// </summary>
    private bool IsNameStart()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.OpenParen:
            case TokenId.QuotedIdentifier:
            case TokenId.Multiplication:
            case TokenId.External:
            case TokenId.Final:
            case TokenId.Lateral:
            case TokenId.New:
            case TokenId.Old:
            case TokenId.Only:
            case TokenId.Outer:
            case TokenId.Table:
            case TokenId.Unnest:
                return true;
        }
        return IsSpecialKeyword();
    }
    private bool IsProcedureOrSpecific()
    {
        TokenId tokenId = CurrentTokenId();
        if (tokenId == TokenId.Procedure || tokenId == TokenId.Specific)
        {
            return true;
        }
        return false;
    }
    private bool IsOpeningBracket()
    {
        return CurrentTokenId() == TokenId.OpenParen;
    }
    private bool IsForKeyword2()
    {
        return CurrentTokenId() == TokenId.For;
    }
    private bool IsReferences()
    {
        return CurrentTokenId() == TokenId.References;
    }
    private bool IsRelease()
    {
        return CurrentTokenId() == TokenId.Release;
    }
    private bool IsRename()
    {
        return CurrentTokenId() == TokenId.Rename;
    }
    private bool IsRepeat()
    {
        return CurrentTokenId() == TokenId.Repeat;
    }
    private bool IsReturn()
    {
        return CurrentTokenId() == TokenId.Return;
    }
    private bool IsRevoke()
    {
        return CurrentTokenId() == TokenId.Revoke;
    }
    private bool IsRollback()
    {
        return CurrentTokenId() == TokenId.Rollback;
    }
    private bool IsLeftParen()
    {
        return CurrentTokenId() == TokenId.OpenParen;
    }
    /// <summary>
    /// No and Not are included so that an option written in negated form is recognised from its
    /// first token. Several entries, such as External, Final, New and Old, also occur in the
    /// table-reference start set, so callers must use context to tell these uses apart.
    /// </summary>
    private bool IsRoutineOption()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Allow:
            case TokenId.Called:
            case TokenId.Commit:
            case TokenId.Contains:
            case TokenId.Dbinfo:
            case TokenId.Deterministic:
            case TokenId.Disallow:
            case TokenId.Dynamic:
            case TokenId.External:
            case TokenId.Fenced:
            case TokenId.Final:
            case TokenId.Inherit:
            case TokenId.Language:
            case TokenId.Modifies:
            case TokenId.New:
            case TokenId.No:
            case TokenId.Not:
            case TokenId.Old:
            case TokenId.Parameter:
            case TokenId.Reads:
            case TokenId.Result:
            case TokenId.Returns:
            case TokenId.Scratchpad:
            case TokenId.Specific:
            case TokenId.Sql:
            case TokenId.Version:
            case TokenId.Autonomous:
            case TokenId.Qualifier:
            case TokenId.Secured:
            case TokenId.Program:
                return true;
        }
        return false;
    }
    private bool IsSavepoint()
    {
        return CurrentTokenId() == TokenId.Savepoint;
    }
    private bool IsSecurity()
    {
        return CurrentTokenId() == TokenId.Security;
    }
    private bool IsValueExpressionStart2()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.HexIntegerLiteral:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.Addition:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Not:
            case TokenId.Null:
                return true;
        }
        if (LookAheadSequence(new TokenId[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart())
        {
            return true;
        }
        return false;
    }
    private bool IsOperandStart()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.HexIntegerLiteral:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.Addition:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Not:
            case TokenId.Null:
                return true;
        }
        if (LookAheadSequence(new TokenId[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart())
        {
            return true;
        }
        return false;
    }
    /// <summary>
    /// An opening parenthesis counts as a query start, so a parenthesised subquery passes this test
    /// as well as one beginning with Select or Values.
    /// </summary>
    private bool IsQueryStart2()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Select:
            case TokenId.Values:
            case TokenId.OpenParen:
                return true;
        }
        return false;
    }
    private bool IsParenthesisOpen2()
    {
        return CurrentTokenId() == TokenId.OpenParen;
    }
    private bool IsIdentifierToken()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.QuotedIdentifier:
                return true;
        }
        return false;
    }
    /// <summary>
    /// Includes No and Order, so the option list can accept negated forms and ordering options from
    /// their first token; the whole option has to be read by the caller.
    /// </summary>
    private bool IsSequenceOption()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Cache:
            case TokenId.Cycle:
            case TokenId.Increment:
            case TokenId.Maxvalue:
            case TokenId.Minvalue:
            case TokenId.No:
            case TokenId.Order:
            case TokenId.Start:
                return true;
        }
        return false;
    }
    private bool IsService()
    {
        return CurrentTokenId() == TokenId.Service;
    }
    private bool IsSet()
    {
        return CurrentTokenId() == TokenId.Set;
    }
    private bool IsOptionalParenthesis()
    {
        if (CurrentTokenId() == TokenId.OpenParen || true)
        {
            return true;
        }
        return false;
    }
    private bool IsSignalOrResignal()
    {
        TokenId tokenId = CurrentTokenId();
        if (tokenId == TokenId.Signal || tokenId == TokenId.Resignal)
        {
            return true;
        }
        return false;
    }
    private bool IsCase()
    {
        return CurrentTokenId() == TokenId.Case;
    }
    /// <summary>
    /// Name-like tokens plus Multiplication, matching IsQualifiedNameStart; IsIdentifierToken and
    /// IsIdentifierOrQuoted accept the same set without Multiplication.
    /// </summary>
    private bool IsSimpleIdentifier()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.QuotedIdentifier:
            case TokenId.Multiplication:
                return true;
        }
        return false;
    }
    private bool IsFederated()
    {
        return CurrentTokenId() == TokenId.Federated;
    }
    private bool IsUserFunctionStart()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Any:
            case TokenId.Current:
            case TokenId.User:
            case TokenId.Session_User:
            case TokenId.System_User:
                return true;
        }
        return true;
    }
    private bool IsStarting()
    {
        return CurrentTokenId() == TokenId.Starting;
    }
    /// <summary>
    /// Accepts any of the listed statement-opening keywords, including an opening parenthesis.
    /// Failing that, it needs two conditions together: the current token is a non-reserved word,
    /// and IsSecondTokenId reports a Colon. For example "name: ..." passes this way, while a lone
    /// non-reserved word without a following colon returns false.
    /// </summary>
    private bool IsStatementStart2()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.OpenParen:
            case TokenId.Alter:
            case TokenId.Begin:
            case TokenId.Call:
            case TokenId.Case:
            case TokenId.Close:
            case TokenId.Comment:
            case TokenId.Commit:
            case TokenId.Connect:
            case TokenId.Create:
            case TokenId.Declare:
            case TokenId.Delete:
            case TokenId.Describe:
            case TokenId.Disconnect:
            case TokenId.Drop:
            case TokenId.Execute:
            case TokenId.Fetch:
            case TokenId.For:
            case TokenId.Get:
            case TokenId.Go:
            case TokenId.Goto:
            case TokenId.Grant:
            case TokenId.If:
            case TokenId.Insert:
            case TokenId.Iterate:
            case TokenId.Leave:
            case TokenId.Lock:
            case TokenId.Loop:
            case TokenId.Merge:
            case TokenId.Open:
            case TokenId.Prepare:
            case TokenId.Release:
            case TokenId.Rename:
            case TokenId.Repeat:
            case TokenId.Resignal:
            case TokenId.Return:
            case TokenId.Revoke:
            case TokenId.Rollback:
            case TokenId.Savepoint:
            case TokenId.Select:
            case TokenId.Set:
            case TokenId.Signal:
            case TokenId.Truncate:
            case TokenId.Update:
            case TokenId.Values:
            case TokenId.While:
            case TokenId.With:
            case TokenId.Terminate:
            case TokenId.Transfer:
                return true;
        }
        if (IsNonReservedWord() && IsSecondTokenId(TokenId.Colon))
        {
            return true;
        }
        return false;
    }
    /// <summary>
    /// Depends only on LookAheadIs2 for a fixed token id, without looking at the current token id
    /// directly, and is true when that lookahead does not match.
    /// </summary>
    private bool IsNotSpecialToken()
    {
        return !LookAheadIs2((TokenId)179);
    }
    private bool IsStringLiteral()
    {
        return CurrentTokenId() == TokenId.StringLiteral;
    }
    private bool IsSelect()
    {
        return CurrentTokenId() == TokenId.Select;
    }
    private bool IsUnder()
    {
        return CurrentTokenId() == TokenId.Under;
    }
    private bool IsTableConstraintStart()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Check:
            case TokenId.Constraint:
            case TokenId.Foreign:
            case TokenId.Primary:
            case TokenId.Unique:
                return true;
        }
        return false;
    }
    private bool IsTable()
    {
        return CurrentTokenId() == TokenId.Table;
    }
    /// <summary>
    /// The constraint keywords return true in the switch. Otherwise the short-circuit tests
    /// IsNonReservedWord first. Period is accepted only when NextTokenIn finds System_Time or
    /// Business_Time after it, so "PERIOD SYSTEM_TIME" passes but Period followed by another token
    /// passes only if IsNonReservedWord accepts it.
    /// </summary>
    private bool IsConstraintOrPeriodTime()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Check:
            case TokenId.Constraint:
            case TokenId.Foreign:
            case TokenId.Primary:
            case TokenId.Unique:
                return true;
        }
        if (IsNonReservedWord() || (CurrentTokenId() == TokenId.Period && NextTokenIn(new TokenId[] { TokenId.System_Time, TokenId.Business_Time })))
        {
            return true;
        }
        return false;
    }
    private bool IsQualifiedNameStart()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.QuotedIdentifier:
            case TokenId.Multiplication:
                return true;
        }
        return false;
    }
    private bool IsIdentifierOrQuoted()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.QuotedIdentifier:
                return true;
        }
        return false;
    }
    private bool IsOptions()
    {
        return CurrentTokenId() == TokenId.Options;
    }
    private bool IsColumnNameStart()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.OpenParen:
            case TokenId.QuotedIdentifier:
            case TokenId.Multiplication:
            case TokenId.External:
            case TokenId.Final:
            case TokenId.Lateral:
            case TokenId.New:
            case TokenId.Old:
            case TokenId.Only:
            case TokenId.Outer:
            case TokenId.Table:
            case TokenId.Unnest:
                return true;
        }
        return IsSpecialKeyword();
    }
    private bool IsTablesample()
    {
        return CurrentTokenId() == TokenId.Tablesample;
    }
    private bool IsInIndexOrLongAlt()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.In:
            case TokenId.Index:
            case TokenId.Long:
                return true;
        }
        return false;
    }
    /// <summary>
    /// Accepts the first keyword of any table-level option; With and Not are included, so a caller
    /// that also treats these as other clause starts must check this predicate in the intended
    /// order.
    /// </summary>
    private bool IsTableOption()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Ccsid:
            case TokenId.Data:
            case TokenId.In:
            case TokenId.Index:
            case TokenId.Long:
            case TokenId.Not:
            case TokenId.Partition:
            case TokenId.Security:
            case TokenId.Value:
            case TokenId.With:
            case TokenId.Compress:
            case TokenId.Distribute:
            case TokenId.Options:
            case TokenId.Organize:
                return true;
        }
        return false;
    }
    private bool IsCardinality()
    {
        return CurrentTokenId() == TokenId.Cardinality;
    }
    private bool IsTerminate()
    {
        return CurrentTokenId() == TokenId.Terminate;
    }
    private bool IsTransfer()
    {
        return CurrentTokenId() == TokenId.Transfer;
    }
    private bool IsNewOrOld()
    {
        TokenId tokenId = CurrentTokenId();
        if (tokenId == TokenId.Old || tokenId == TokenId.New)
        {
            return true;
        }
        return false;
    }
    private bool IsTruncate()
    {
        return CurrentTokenId() == TokenId.Truncate;
    }
    private bool IsUnderKeyword()
    {
        return CurrentTokenId() == TokenId.Under;
    }
    /// <summary>
    /// Name-like tokens, an opening parenthesis, Multiplication and the Row keyword all begin a
    /// row; for example "ROW(" is accepted at Row and "(1, 2)" at the parenthesis.
    /// </summary>
    private bool IsRowStart()
    {
        TokenId tokenId = CurrentTokenId();
        switch (tokenId)
        {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.QuotedIdentifier:
            case TokenId.OpenParen:
            case TokenId.Multiplication:
            case TokenId.Row:
                return true;
        }
        return false;
    }
    private bool IsUpdate()
    {
        return CurrentTokenId() == TokenId.Update;
    }
    private bool IsValue()
    {
        return CurrentTokenId() == TokenId.Value;
    }
    private bool IsValues()
    {
        return CurrentTokenId() == TokenId.Values;
    }
    /// <summary>
    /// An opening parenthesis returns true at once. Otherwise the result is the negation of
    /// LookAheadIs2 for a fixed token id, so the method is false only when that lookahead matches.
    /// </summary>
    private bool IsOpenParenOrAllowed()
    {
        if (CurrentTokenId() == TokenId.OpenParen || !LookAheadIs2((TokenId)12))
        {
            return true;
        }
        return false;
    }
    private bool IsBoundaryMarker()
    {
        return IsNonReservedWord();
    }
    private bool IsWhere()
    {
        return CurrentTokenId() == TokenId.Where;
    }
    private bool IsWhile()
    {
        return CurrentTokenId() == TokenId.While;
    }
    private bool IsWithKeyword2()
    {
        return CurrentTokenId() == TokenId.With;
    }
    /// <summary>
    /// Either Scope or Read at the current position returns true; the order of the two comparisons
    /// does not affect the result.
    /// </summary>
    private bool IsReadOrScope()
    {
        TokenId tokenId = CurrentTokenId();
        if (tokenId == TokenId.Scope || tokenId == TokenId.Read)
        {
            return true;
        }
        return false;
    }
    private bool IsBoundaryMarkerTwo()
    {
        return IsNonReservedWord();
    }
    private bool IsBoundaryMarkerThree()
    {
        return IsNonReservedWord();
    }
    private bool IsWithClause()
    {
        return CurrentTokenId() == TokenId.With;
    }
    private bool IsWithOption()
    {
        return CurrentTokenId() == TokenId.With;
    }
    private bool IsGenerate()
    {
        return CurrentTokenId() == TokenId.Generate;
    }
}
/// <summary>
/// Statement node owning at most one QuotedStringLiteral child plus an independent boolean flag.
/// The child takes part in visitor traversal and gets this node as its parent when assigned.
/// </summary>
internal sealed class StatementWithChild : Statement
{
    /// <summary>
    /// Returns the flag set through SetEnabledFlag, which is false for a newly constructed node.
    /// </summary>
    internal bool GetEnabledFlag()
    {
        return enabledFlag;
    }
    internal void SetEnabledFlag(bool enabled)
    {
        enabledFlag = enabled;
    }
    /// <summary>
    /// The setter stores the new value and then points its parent back at this node. Assigning null
    /// is allowed: the null-conditional call skips SetParentNode and the node simply has no child.
    /// </summary>
    [Child]
    internal QuotedStringLiteral Body
    {
        get
        {
            return body;
        }
        set
        {
            body = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The name is looked up through StringResolver with a fixed integer key each time the property
    /// is read; nothing is cached here.
    /// </summary>
    public override string NodeName => StringResolver.GetString(-322562059);
    /// <summary>
    /// Body is visited before base.AcceptChildren runs, so visitors see this node's own child ahead
    /// of any children the base class reports; a null Body is skipped and never passed to Visit.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Body != null)
        {
            visitor.Visit(Body);
        }
        base.AcceptChildren(ref visitor);
    }

    /// <summary>
    /// Plain field with no effect on traversal or parent links; only the two accessor methods read
    /// or write it.
    /// </summary>
    private bool enabledFlag;
    private QuotedStringLiteral body;
    /// <summary>
    /// Only forwards the source range to the base Statement. Body starts null and the flag false
    /// until a caller sets them.
    /// </summary>
    public StatementWithChild(TextRange textRange) : base(textRange)
    {
    }
}
