internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
    private bool IsCredentialToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Credential;
    }
    private bool IsCryptographicToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Cryptographic;
    }
    /// <summary>
    /// True when the lookahead kind is If; otherwise the result is whatever AheadIsIdentifier
    /// returns. Because || short-circuits, AheadIsIdentifier is called only when the kind is not
    /// If, so a branch guarded here accepts an IF prefix or anything AheadIsIdentifier accepts.
    /// </summary>
    private bool IsIfOrEmptyToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.If || AheadIsIdentifier();
    }
    private bool IsAuditToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Audit;
    }
    private bool IsEncryptionToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Encryption;
    }
    private bool IsScopedToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Scoped;
    }
    /// <summary>
    /// Matches only a bare Default kind. IsExpressionStartToken and IsDefaultOperandToken also
    /// accept Default, but there it is just one of many operand alternatives.
    /// </summary>
    private bool IsDefaultToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Default;
    }
    private bool IsEndpointToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Endpoint;
    }
    private bool IsNotificationToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Notification;
    }
    private bool IsSessionToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Session;
    }
    private bool IsDataToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Data;
    }
    /// <summary>
    /// Accepts File alone. IsFileOrFilegroupToken also accepts Filegroup, so use the check that
    /// fits the branch being guarded.
    /// </summary>
    private bool IsFileToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.File;
    }
    private bool IsLanguageToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Language;
    }
    private bool IsLibraryToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Library;
    }
    private bool IsResourceToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Resource;
    }
    /// <summary>
    /// Tests the same Table kind as IsTableClauseToken, so both return the same answer for the same
    /// lookahead. Changing the kind in one leaves the other untouched, and the branches that use
    /// them would then diverge.
    /// </summary>
    private bool IsTableToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Table;
    }
    private bool IsCatalogToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Catalog;
    }
    /// <summary>
    /// Tests the same Index kind as IsIndexClauseToken, so the two are interchangeable for the same
    /// lookahead.
    /// </summary>
    private bool IsIndexToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Index;
    }
    private bool IsStoplistToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Stoplist;
    }
    /// <summary>
    /// Tests the same Function kind as IsFunctionClauseToken, so both return the same result for
    /// the same lookahead.
    /// </summary>
    private bool IsFunctionToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Function;
    }
    private bool IsIndexClauseToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Index;
    }
    private bool IsLoginToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Login;
    }
    /// <summary>
    /// Tests the same Master kind as IsMasterKeywordToken; an edit to one is not reflected in the
    /// other.
    /// </summary>
    private bool IsMasterToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Master;
    }
    private bool IsMessageToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Message;
    }
    private bool IsFunctionClauseToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Function;
    }
    /// <summary>
    /// Tests Scheme, which is a separate TokenId member from the Schema kind tested by
    /// IsSchemaToken2. The two method names differ by one letter, so check which one a branch
    /// needs.
    /// </summary>
    private bool IsSchemeToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Scheme;
    }
    private bool IsProcedureToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Procedure;
    }
    private bool IsQueueToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Queue;
    }
    private bool IsRemoteToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Remote;
    }
    /// <summary>
    /// Tests the same Resource kind as IsResourceToken2.
    /// </summary>
    private bool IsResourceClauseToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Resource;
    }
    /// <summary>
    /// Tests the same Role kind as IsRoleClauseToken, so both agree for any lookahead.
    /// </summary>
    private bool IsRoleToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Role;
    }
    private bool IsRouteToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Route;
    }
    private bool IsRuleToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Rule;
    }
    private bool IsSchemaToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Schema;
    }
    private bool IsSearchToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Search;
    }
    private bool IsSecurityToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Security;
    }
    private bool IsSensitivityToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Sensitivity;
    }
    private bool IsSequenceToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Sequence;
    }
    /// <summary>
    /// Makes no TokenId comparison at all and returns only the result of AheadIsIdentifier.
    /// IsAlternateTokenCheck has the identical body.
    /// </summary>
    private bool IsPlainTokenCheck()
    {
        return AheadIsIdentifier();
    }
    private bool IsSpecificationToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Specification;
    }
    private bool IsRoleClauseToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Role;
    }
    private bool IsServiceToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Service;
    }
    /// <summary>
    /// Reads the lookahead kind once into a local and accepts either Counter or Signature. For
    /// example, Counter passes the first comparison, Signature passes the second, and any other
    /// kind, Default included, gives false.
    /// </summary>
    private bool IsCounterOrSignatureToken()
    {
        var _x = GetLookAheadTokenKind();
        return _x == Parser.TSQL.Base.TokenId.Counter || _x == Parser.TSQL.Base.TokenId.Signature;
    }
    private bool IsStatisticsToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Statistics;
    }
    /// <summary>
    /// Tests the same Symmetric kind as IsSymmetricKeyToken.
    /// </summary>
    private bool IsSymmetricToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Symmetric;
    }
    private bool IsSynonymToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Synonym;
    }
    /// <summary>
    /// Tests the same Table kind as IsTableToken2.
    /// </summary>
    private bool IsTableClauseToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Table;
    }
    private bool IsTriggerToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Trigger;
    }
    /// <summary>
    /// Stores the kind in a local before a single comparison, so the result is the same as a direct
    /// equality test against Type.
    /// </summary>
    private bool IsTypeToken()
    {
        Parser.TSQL.Base.TokenId _x = GetLookAheadTokenKind();
        return _x == Parser.TSQL.Base.TokenId.Type;
    }
    private bool IsUserToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.User;
    }
    private bool IsViewToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.View;
    }
    private bool IsClassifierToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Classifier;
    }
    /// <summary>
    /// Tests Group, a separate TokenId member from Grouping, which is tested by IsGroupingToken and
    /// IsGroupingKeywordToken.
    /// </summary>
    private bool IsGroupToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Group;
    }
    private bool IsXmlToken2()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Xml;
    }
    private bool IsEnableToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Enable;
    }
    private bool IsEndToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.End;
    }
    /// <summary>
    /// Reads the kind once and accepts either Add or Drop; every other kind gives false.
    /// </summary>
    private bool IsAddOrDropToken()
    {
        Parser.TSQL.Base.TokenId _x = GetLookAheadTokenKind();
        return _x == Parser.TSQL.Base.TokenId.Add || _x == Parser.TSQL.Base.TokenId.Drop;
    }
    /// <summary>
    /// Accepts Dot, LocalVar, TempVar or Multiplication by kind, else falls back to
    /// AheadIsIdentifier. IsSimpleVariableToken accepts the same set, but this method calls
    /// GetLookAheadTokenKind again for each comparison instead of caching it.
    /// </summary>
    private bool IsVariableLikeToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Dot || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.LocalVar || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.TempVar
            || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Multiplication || AheadIsIdentifier();
    }
    /// <summary>
    /// The widest operand-start check. It takes the shared operand set: the literal kinds,
    /// LocalVar, TempVar, Dot, OpenBrace, OpenParen, Addition, Subtraction, Multiplication,
    /// BitwiseNot, Not, Case, Null and the Current_Timestamp, Current_User, Session_User,
    /// System_User and User kinds. It adds All, Distinct and Default, plus an extra
    /// AheadIsLocalVariableAssign probe that no other check here makes.
    /// </summary>
    private bool IsExpressionStartToken()
    {
        // All the kind comparisons come first. The AheadIs predicates run left to right only after
        // every kind test has failed, and the first one that returns true ends the evaluation. So
        // reordering these terms changes which probes are invoked for a given token.
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Dot || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.HexIntegerLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.LocalVar
            || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.MoneyLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenBrace || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen
            || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.StringLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.TempVar || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Addition
            || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.BitwiseNot || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.IntegerLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Multiplication
            || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.RealLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Subtraction || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.All
            || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Case || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Current_Timestamp || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Current_User
            || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Default || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Distinct || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Not
            || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Null || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Session_User || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.System_User
            || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.User || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart()
            || AheadIsLocalVariableAssign() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }
    /// <summary>
    /// Reads the kind once and accepts Aggregate or Assembly only.
    /// </summary>
    private bool IsBoundaryPairToken()
    {
        Parser.TSQL.Base.TokenId _x = GetLookAheadTokenKind();
        return _x == Parser.TSQL.Base.TokenId.Aggregate || _x == Parser.TSQL.Base.TokenId.Assembly;
    }
    /// <summary>
    /// Takes the shared operand set without All, Distinct, Default or the local-variable-assign
    /// probe. IsOperandStartToken, IsOperandBaseToken and IsSimpleOperandToken test exactly the
    /// same alternatives, so any change to the accepted set must be repeated in all four.
    /// </summary>
    private bool IsExpressionOperandToken()
    {
        Parser.TSQL.Base.TokenId _x = GetLookAheadTokenKind();
        // The kind is read once into _x, so every comparison sees the same value. For example,
        // kind Not returns true before any AheadIs probe runs. Kind Default fails every
        // comparison, so the result rests on the five AheadIs predicates.
        return _x == Parser.TSQL.Base.TokenId.Dot || _x == Parser.TSQL.Base.TokenId.HexIntegerLiteral || _x == Parser.TSQL.Base.TokenId.LocalVar
               || _x == Parser.TSQL.Base.TokenId.MoneyLiteral || _x == Parser.TSQL.Base.TokenId.OpenBrace || _x == Parser.TSQL.Base.TokenId.OpenParen
               || _x == Parser.TSQL.Base.TokenId.StringLiteral || _x == Parser.TSQL.Base.TokenId.TempVar || _x == Parser.TSQL.Base.TokenId.Addition
               || _x == Parser.TSQL.Base.TokenId.BitwiseNot || _x == Parser.TSQL.Base.TokenId.IntegerLiteral || _x == Parser.TSQL.Base.TokenId.Multiplication
               || _x == Parser.TSQL.Base.TokenId.RealLiteral || _x == Parser.TSQL.Base.TokenId.Subtraction || _x == Parser.TSQL.Base.TokenId.Case
               || _x == Parser.TSQL.Base.TokenId.Current_Timestamp || _x == Parser.TSQL.Base.TokenId.Current_User || _x == Parser.TSQL.Base.TokenId.Not
               || _x == Parser.TSQL.Base.TokenId.Null || _x == Parser.TSQL.Base.TokenId.Session_User || _x == Parser.TSQL.Base.TokenId.System_User
               || _x == Parser.TSQL.Base.TokenId.User || AheadIsIdentifier()
               || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }
    /// <summary>
    /// Same as IsExpressionOperandToken minus Addition, Subtraction, BitwiseNot and Not. An operand
    /// that opens with one of those four kinds is rejected unless an AheadIs predicate accepts it.
    /// Multiplication is still accepted by kind.
    /// </summary>
    private bool IsLiteralOperandToken()
    {
        Parser.TSQL.Base.TokenId _x = GetLookAheadTokenKind();
        return _x == Parser.TSQL.Base.TokenId.Dot || _x == Parser.TSQL.Base.TokenId.HexIntegerLiteral || _x == Parser.TSQL.Base.TokenId.LocalVar
               || _x == Parser.TSQL.Base.TokenId.MoneyLiteral || _x == Parser.TSQL.Base.TokenId.OpenBrace || _x == Parser.TSQL.Base.TokenId.OpenParen
               || _x == Parser.TSQL.Base.TokenId.StringLiteral || _x == Parser.TSQL.Base.TokenId.TempVar || _x == Parser.TSQL.Base.TokenId.IntegerLiteral
               || _x == Parser.TSQL.Base.TokenId.Multiplication || _x == Parser.TSQL.Base.TokenId.RealLiteral || _x == Parser.TSQL.Base.TokenId.Case
               || _x == Parser.TSQL.Base.TokenId.Current_Timestamp || _x == Parser.TSQL.Base.TokenId.Current_User || _x == Parser.TSQL.Base.TokenId.Null
               || _x == Parser.TSQL.Base.TokenId.Session_User || _x == Parser.TSQL.Base.TokenId.System_User || _x == Parser.TSQL.Base.TokenId.User
               || AheadIsIdentifier()
               || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }
    /// <summary>
    /// Takes the shared operand set plus Default, without All or Distinct. For example, a Default
    /// lookahead is true by kind, while Distinct is true only if an AheadIs fallback accepts it.
    /// </summary>
    private bool IsDefaultOperandToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Dot || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.HexIntegerLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.LocalVar || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.MoneyLiteral
            || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenBrace || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.StringLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.TempVar
            || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Addition || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.BitwiseNot || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.IntegerLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Multiplication
            || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.RealLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Subtraction || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Case || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Current_Timestamp || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Current_User || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Default || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Not
            || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Null || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Session_User || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.System_User || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.User
            || AheadIsIdentifier()
            || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }
    /// <summary>
    /// Accepts any of the four unit kinds Kb, Mb, Gb and Tb. A number alone fails here;
    /// IsIntegerLiteralToken covers that case.
    /// </summary>
    private bool IsBlockRangeToken()
    {
        Parser.TSQL.Base.TokenId _x = GetLookAheadTokenKind();
        return _x == Parser.TSQL.Base.TokenId.Kb || _x == Parser.TSQL.Base.TokenId.Mb
               || _x == Parser.TSQL.Base.TokenId.Gb || _x == Parser.TSQL.Base.TokenId.Tb;
    }
    private bool IsFetchToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Fetch;
    }
    /// <summary>
    /// Reads the kind once and accepts File or Filegroup. IsFileToken2 is the narrower File-only
    /// test.
    /// </summary>
    private bool IsFileOrFilegroupToken()
    {
        Parser.TSQL.Base.TokenId _x = GetLookAheadTokenKind();
        return _x == Parser.TSQL.Base.TokenId.File || _x == Parser.TSQL.Base.TokenId.Filegroup;
    }
    /// <summary>
    /// Matches only First_Value. The sibling checks for Last_Value, Lag, Lead, Ntile and
    /// Percent_Rank each test a single kind too, so none of them looks at the token that follows.
    /// </summary>
    private bool IsFirstValueToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.First_Value;
    }
    private bool IsForToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.For;
    }
    private bool IsFreetextToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Freetext;
    }
    private bool IsFreetexttableToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Freetexttable;
    }
    private bool IsFromToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.From;
    }
    /// <summary>
    /// Accepts the same alternatives as IsVariableLikeToken but caches the kind. Because it also
    /// takes Dot and Multiplication, it accepts more than IsVariableToken, which takes only
    /// LocalVar, TempVar and whatever AheadIsIdentifier accepts.
    /// </summary>
    private bool IsSimpleVariableToken()
    {
        Parser.TSQL.Base.TokenId _x = GetLookAheadTokenKind();
        return _x == Parser.TSQL.Base.TokenId.Dot || _x == Parser.TSQL.Base.TokenId.LocalVar || _x == Parser.TSQL.Base.TokenId.TempVar
            || _x == Parser.TSQL.Base.TokenId.Multiplication || AheadIsIdentifier();
    }
    /// <summary>
    /// Mixes single-kind tests, two-token probes and a second-lookahead test. Dot, LocalVar,
    /// TempVar, Multiplication, Coalesce, Left, Nullif and Right are accepted by kind alone. The
    /// pairs Colon Colon and Identifier Colon are checked through AheadIsTokenSequence before
    /// AheadIsIdentifier is tried.
    /// </summary>
    private bool IsFunctionCallStartToken()
    {
        // Because && binds tighter than ||, the last term is (AheadIsDataTypeName() &&
        // AheadTwoIs(OpenParen)). A data type name therefore counts only when the second lookahead
        // is OpenParen: a type name then an open paren is true, while the same name then a comma
        // is false unless an earlier alternative already matched.
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Dot || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.LocalVar || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.TempVar
            || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Multiplication || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Coalesce || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Left || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Nullif || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Right
            || AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Colon, Parser.TSQL.Base.TokenId.Colon) || AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Identifier, Parser.TSQL.Base.TokenId.Colon)
            || AheadIsIdentifier() || AheadIsDataTypeName() && AheadTwoIs(Parser.TSQL.Base.TokenId.OpenParen);
    }
    private bool IsGetToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Get;
    }
    private bool IsGotoToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Goto;
    }
    private bool IsGrantToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Grant;
    }
    /// <summary>
    /// Takes the shared operand set plus Cube, Rollup and Grouping. Those three kinds pass here but
    /// fail IsExpressionOperandToken unless an AheadIs predicate accepts them.
    /// </summary>
    private bool IsGroupingOperandToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Dot || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.HexIntegerLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.LocalVar
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.MoneyLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenBrace || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.StringLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.TempVar || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Addition
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.BitwiseNot || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.IntegerLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Multiplication
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.RealLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Subtraction || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Case
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Current_Timestamp || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Current_User || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Not
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Null || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Session_User || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.System_User
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.User || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Cube || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Rollup || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Grouping || AheadIsIdentifier()
               || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword()
               || AheadIsRankingFunctionCall();
    }
    /// <summary>
    /// Tests the same Grouping kind as IsGroupingKeywordToken.
    /// </summary>
    private bool IsGroupingToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Grouping;
    }
    /// <summary>
    /// Accepts exactly the alternatives of IsExpressionOperandToken, but calls
    /// GetLookAheadTokenKind once per comparison instead of caching it in a local.
    /// </summary>
    private bool IsOperandStartToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Dot || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.HexIntegerLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.LocalVar
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.MoneyLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenBrace || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.StringLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.TempVar || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Addition
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.BitwiseNot || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.IntegerLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Multiplication
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.RealLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Subtraction || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Case
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Current_Timestamp || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Current_User || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Not
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Null || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Session_User || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.System_User
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.User || AheadIsIdentifier()
               || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword()
               || AheadIsRankingFunctionCall();
    }
    /// <summary>
    /// Accepts the same set as IsExpressionOperandToken, including the cached kind in _x. Keep the
    /// two in step when the operand grammar changes.
    /// </summary>
    private bool IsOperandBaseToken()
    {
        Parser.TSQL.Base.TokenId _x = GetLookAheadTokenKind();
        return _x == Parser.TSQL.Base.TokenId.Dot || _x == Parser.TSQL.Base.TokenId.HexIntegerLiteral || _x == Parser.TSQL.Base.TokenId.LocalVar
               || _x == Parser.TSQL.Base.TokenId.MoneyLiteral || _x == Parser.TSQL.Base.TokenId.OpenBrace || _x == Parser.TSQL.Base.TokenId.OpenParen
               || _x == Parser.TSQL.Base.TokenId.StringLiteral || _x == Parser.TSQL.Base.TokenId.TempVar || _x == Parser.TSQL.Base.TokenId.Addition
               || _x == Parser.TSQL.Base.TokenId.BitwiseNot || _x == Parser.TSQL.Base.TokenId.IntegerLiteral || _x == Parser.TSQL.Base.TokenId.Multiplication
               || _x == Parser.TSQL.Base.TokenId.RealLiteral || _x == Parser.TSQL.Base.TokenId.Subtraction || _x == Parser.TSQL.Base.TokenId.Case
               || _x == Parser.TSQL.Base.TokenId.Current_Timestamp || _x == Parser.TSQL.Base.TokenId.Current_User || _x == Parser.TSQL.Base.TokenId.Not
               || _x == Parser.TSQL.Base.TokenId.Null || _x == Parser.TSQL.Base.TokenId.Session_User || _x == Parser.TSQL.Base.TokenId.System_User
               || _x == Parser.TSQL.Base.TokenId.User || AheadIsIdentifier()
               || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
    }
    private bool IsGroupingKeywordToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Grouping;
    }
    /// <summary>
    /// Accepts only HexIntegerLiteral. IsNumericLiteralToken also accepts Money, Integer and Real
    /// literals.
    /// </summary>
    private bool IsHexLiteralToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.HexIntegerLiteral;
    }
    /// <summary>
    /// Body is identical to IsPlainTokenCheck: no kind test, only the result of AheadIsIdentifier.
    /// </summary>
    private bool IsAlternateTokenCheck()
    {
        return AheadIsIdentifier();
    }
    /// <summary>
    /// Accepts LocalVar or TempVar by kind, else whatever AheadIsIdentifier accepts. Unlike
    /// IsSimpleVariableToken, it rejects Dot and Multiplication.
    /// </summary>
    private bool IsVariableToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.LocalVar || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.TempVar
            || AheadIsIdentifier();
    }
    /// <summary>
    /// Tests the same Identity kind as IsIdentityKeywordToken.
    /// </summary>
    private bool IsIdentityToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Identity;
    }
    private bool IsIdentityKeywordToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Identity;
    }
    private bool IsIfToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.If;

    }
    /// <summary>
    /// Takes the shared operand set without Not, plus a one-element AheadIsTokenSequence probe for
    /// NAryScalarFunction1. For example, a Not lookahead is left to the trailing AheadIs probes
    /// here, whereas IsExpressionOperandToken returns true for it at once.
    /// </summary>
    private bool IsValueStartToken()
    {
        // The AheadIsTokenSequence call sits between the Subtraction and Case comparisons. Since
        // || runs left to right, it executes only after all earlier kind tests fail, and before
        // Case and the later kinds are tested.
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Dot || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.HexIntegerLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.LocalVar
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.MoneyLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenBrace || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.StringLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.TempVar || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Addition
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.BitwiseNot || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.IntegerLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Multiplication
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.RealLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Subtraction || AheadIsTokenSequence(Parser.TSQL.Base.TokenId.NAryScalarFunction1) || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Case
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Current_Timestamp || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Current_User
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Null || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Session_User || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.System_User
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.User || AheadIsIdentifier()
               || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword()
               || AheadIsRankingFunctionCall();
    }
    private bool IsInsertToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Insert;
    }
    private bool IsIntegerLiteralToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.IntegerLiteral;
    }
    private bool IsIsjsonToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Isjson;
    }
    /// <summary>
    /// Accepts exactly the alternatives of IsExpressionOperandToken and IsOperandStartToken, so the
    /// same maintenance rule applies: change all of them together.
    /// </summary>
    private bool IsSimpleOperandToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Dot || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.HexIntegerLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.LocalVar
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.MoneyLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenBrace || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.StringLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.TempVar || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Addition
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.BitwiseNot || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.IntegerLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Multiplication
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.RealLiteral || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Subtraction || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Case
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Current_Timestamp || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Current_User || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Not
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Null || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Session_User || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.System_User
               || GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.User || AheadIsIdentifier()
               || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword()
               || AheadIsRankingFunctionCall();
    }
    private bool IsQueryToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Query;
    }
    private bool IsStatsToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Stats;
    }
    /// <summary>
    /// Matches the LabelName kind only; no identifier fallback is consulted.
    /// </summary>
    private bool IsLabelNameToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.LabelName;
    }
    private bool IsLagToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Lag;
    }
    private bool IsLastValueToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Last_Value;
    }
    private bool IsLeadToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Lead;
    }
    private bool IsLeftToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Left;
    }
    /// <summary>
    /// Tests the same LocalVar kind as IsLocalVarKeywordToken. IsVariableToken and
    /// IsVariableOrGlobalToken also accept it among other kinds.
    /// </summary>
    private bool IsLocalVarToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.LocalVar;
    }
    private bool IsLocalVarKeywordToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.LocalVar;
    }
    private bool IsLocationToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Location;
    }
    private bool IsWithToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.With;
    }
    private bool IsMergeToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Merge;
    }
    private bool IsMirrorToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Mirror;
    }
    private bool IsMoneyLiteralToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.MoneyLiteral;
    }
    private bool IsNextToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Next;
    }
    private bool IsNtileToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Ntile;
    }

    /// <summary>
    /// Accepts the four numeric literal kinds and excludes StringLiteral. For example, MoneyLiteral
    /// gives true and StringLiteral gives false.
    /// </summary>
    private bool IsNumericLiteralToken()
    {
        Parser.TSQL.Base.TokenId _x = GetLookAheadTokenKind();
        return _x == Parser.TSQL.Base.TokenId.HexIntegerLiteral || _x == Parser.TSQL.Base.TokenId.MoneyLiteral
               || _x == Parser.TSQL.Base.TokenId.IntegerLiteral || _x == Parser.TSQL.Base.TokenId.RealLiteral;
    }
    private bool IsOpenBraceToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenBrace;
    }
    /// <summary>
    /// Reads the kind once and accepts Off or On.
    /// </summary>
    private bool IsOffOrOnToken()
    {
        Parser.TSQL.Base.TokenId _x = GetLookAheadTokenKind();
        return _x == Parser.TSQL.Base.TokenId.Off || _x == Parser.TSQL.Base.TokenId.On;
    }
    private bool IsOpenToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Open;
    }
    /// <summary>
    /// The switch returns true immediately for LocalVar, TempVar and Global. Any other kind falls
    /// out of the switch to false || AheadIsIdentifier(), which equals AheadIsIdentifier() alone.
    /// So the identifier probe is consulted only for kinds outside the three cases.
    /// </summary>
    private bool IsVariableOrGlobalToken()
    {
        switch (GetLookAheadTokenKind())
        {
            case Parser.TSQL.Base.TokenId.LocalVar:
            case Parser.TSQL.Base.TokenId.TempVar:
            case Parser.TSQL.Base.TokenId.Global:
                return true;
        }
        return false || AheadIsIdentifier();
    }
    /// <summary>
    /// Opendatasource, Openquery and Openrowset are each tested by their own single-kind check, so
    /// a branch wanting any of the three must call all three.
    /// </summary>
    private bool IsOpendatasourceToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Opendatasource;
    }
    /// <summary>
    /// Tests the same Master kind as IsMasterToken.
    /// </summary>
    private bool IsMasterKeywordToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Master;
    }
    private bool IsOpenqueryToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Openquery;
    }
    private bool IsOpenrowsetToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Openrowset;
    }
    /// <summary>
    /// Tests the same Symmetric kind as IsSymmetricToken2.
    /// </summary>
    private bool IsSymmetricKeyToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Symmetric;
    }
    private bool IsOptionToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Option;
    }
    private bool IsOutputToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Output;
    }
    private bool IsOverToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Over;
    }
    /// <summary>
    /// Tests OpenParen, as IsOpenParenKeywordToken does with an identical body.
    /// </summary>
    private bool IsOpenParenToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen;
    }
    private bool IsOpenParenKeywordToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.OpenParen;
    }
    private bool IsParseToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Parse;
    }
    /// <summary>
    /// Tests Partition. DollarPartition is a separate TokenId member tested by
    /// IsDollarPartitionToken, so each check accepts only its own kind.
    /// </summary>
    private bool IsPartitionToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Partition;
    }
    private bool IsDollarPartitionToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.DollarPartition;
    }
    /// <summary>
    /// Same comparison as IsPartitionToken, so both return the same result for a given lookahead.
    /// </summary>
    private bool IsPartitionKeywordToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Partition;
    }
    /// <summary>
    /// Reads the kind once and accepts Must_Change or Unlock; every other kind gives false.
    /// </summary>
    private bool IsMustChangeOrUnlockToken()
    {
        Parser.TSQL.Base.TokenId _x = GetLookAheadTokenKind();
        return _x == Parser.TSQL.Base.TokenId.Must_Change || _x == Parser.TSQL.Base.TokenId.Unlock;
    }
    /// <summary>
    /// Reads the kind once and accepts Lock_Escalation or Lock_Timeout.
    /// </summary>
    private bool IsLockRangeToken()
    {
        Parser.TSQL.Base.TokenId _x = GetLookAheadTokenKind();
        return _x == Parser.TSQL.Base.TokenId.Lock_Escalation || _x == Parser.TSQL.Base.TokenId.Lock_Timeout;
    }
    /// <summary>
    /// Matches Percent_Rank only. Like the other window-function checks, it does not look ahead for
    /// a following OVER; IsOverToken tests that separately.
    /// </summary>
    private bool IsPercentRankToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Percent_Rank;
    }
    /// <summary>
    /// Matches the Period kind only.
    /// </summary>
    private bool IsPeriodToken()
    {
        return GetLookAheadTokenKind() == Parser.TSQL.Base.TokenId.Period;
    }
}
