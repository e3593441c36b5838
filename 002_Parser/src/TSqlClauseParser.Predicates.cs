/*
 * Each predicate reads the token kind at the current lookahead position through
 * GetLookAheadTokenKind, inherited from TSqlSemanticLookahead, and compares it with one kind, a
 * pair of kinds, an inclusive enum range or a switch list, so the clause parser can choose a
 * grammar branch from the result. None of the shown bodies assigns any field or state. The broader
 * start checks accept a fixed set of kinds at once and otherwise fall back to base helpers such as
 * AheadIsIdentifier, AheadIsTableFunctionCall, AheadIsExpressionStart, AheadIsStatementKeyword and
 * AheadIsRankingFunctionCall, tried left to right until one returns true. Several predicates test
 * exactly the same condition under different names, and the range checks depend on the declaration
 * order of TokenId.
 */
using Parser.TSQL.Base;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Like the other one-keyword checks below, this returns true only when the lookahead kind is
    /// exactly TokenId.Route, and every other kind yields false.
    /// </summary>
    private bool IsRoute()
    {
        return this.GetLookAheadTokenKind() == TokenId.Route;
    }

    private bool IsRule()
    {
        return this.GetLookAheadTokenKind() == TokenId.Rule;
    }

    /// <summary>
    /// Matches only TokenId.Schema. An identifier or quoted name that the lexer gave another kind
    /// does not count here.
    /// </summary>
    private bool IsSchema()
    {
        return this.GetLookAheadTokenKind() == TokenId.Schema;
    }

    private bool IsSearch()
    {
        return this.GetLookAheadTokenKind() == TokenId.Search;
    }

    private bool IsSecurity()
    {
        return this.GetLookAheadTokenKind() == TokenId.Security;
    }

    private bool IsSensitivity()
    {
        return this.GetLookAheadTokenKind() == TokenId.Sensitivity;
    }

    private bool IsSequence()
    {
        return this.GetLookAheadTokenKind() == TokenId.Sequence;
    }

    /// <summary>
    /// Leaves the whole decision to AheadIsIdentifier. IsPlainIdentifier further down makes the
    /// same call, so the two always agree unless one of them is edited.
    /// </summary>
    private bool IsIdentifier()
    {
        return this.AheadIsIdentifier();
    }

    private bool IsSpecification()
    {
        return this.GetLookAheadTokenKind() == TokenId.Specification;
    }

    private bool IsRole()
    {
        return this.GetLookAheadTokenKind() == TokenId.Role;
    }

    private bool IsService()
    {
        return this.GetLookAheadTokenKind() == TokenId.Service;
    }

    /// <summary>
    /// The "is A or B" pattern is true when the kind is either Counter or Signature. No other kind
    /// passes, and the order of the two alternatives does not matter.
    /// </summary>
    private bool IsCounterOrSignature()
    {
        return this.GetLookAheadTokenKind() is TokenId.Counter or TokenId.Signature;
    }

    private bool IsStatistics()
    {
        return this.GetLookAheadTokenKind() == TokenId.Statistics;
    }

    private bool IsSymmetric()
    {
        return this.GetLookAheadTokenKind() == TokenId.Symmetric;
    }

    private bool IsSynonym()
    {
        return this.GetLookAheadTokenKind() == TokenId.Synonym;
    }

    /// <summary>
    /// Matches only TokenId.Table. IsStatementKeyword does not list Table, so a true result here
    /// says nothing about that check.
    /// </summary>
    private bool IsTable()
    {
        return this.GetLookAheadTokenKind() == TokenId.Table;
    }

    private bool IsTrigger()
    {
        return this.GetLookAheadTokenKind() == TokenId.Trigger;
    }

    private bool IsType()
    {
        return this.GetLookAheadTokenKind() == TokenId.Type;
    }

    private bool IsUser()
    {
        return this.GetLookAheadTokenKind() == TokenId.User;
    }

    /// <summary>
    /// TokenId.View is also in the IsStatementKeyword list, so whenever this returns true that
    /// check returns true as well.
    /// </summary>
    private bool IsView()
    {
        return this.GetLookAheadTokenKind() == TokenId.View;
    }

    private bool IsClassifier()
    {
        return this.GetLookAheadTokenKind() == TokenId.Classifier;
    }

    private bool IsGroup()
    {
        return this.GetLookAheadTokenKind() == TokenId.Group;
    }

    private bool IsXml()
    {
        return this.GetLookAheadTokenKind() == TokenId.Xml;
    }

    private bool IsEnable()
    {
        return this.GetLookAheadTokenKind() == TokenId.Enable;
    }

    /// <summary>
    /// Matches only TokenId.End.
    /// </summary>
    private bool IsEnd()
    {
        return this.GetLookAheadTokenKind() == TokenId.End;
    }

    /// <summary>
    /// True for Add or Drop, so one call lets the caller enter a branch that begins with either
    /// keyword.
    /// </summary>
    private bool IsAddOrDrop()
    {
        return this.GetLookAheadTokenKind() is TokenId.Add or TokenId.Drop;
    }

    /// <summary>
    /// Dot, LocalVar, TempVar and Multiplication are accepted immediately, and any other kind is
    /// decided by AheadIsIdentifier alone. Literals, OpenParen and unary operators are never
    /// accepted, so a lookahead of 1 or ( returns false. IsSimpleVariableStart has the same body.
    /// </summary>
    private bool IsSimpleExpressionStart()
    {
        switch (this.GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.LocalVar:
            case TokenId.TempVar:
            case TokenId.Multiplication:
            {
                return true;
            }
            default:
            {
                return this.AheadIsIdentifier();
            }
        }
    }

    /// <summary>
    /// This is the widest expression-start test in the class. It is the only one whose direct list
    /// includes All, Distinct and Default, and the only one whose fallback also tries
    /// AheadIsLocalVariableAssign.
    /// </summary>
    private bool IsExpressionStart()
    {
        switch (this.GetLookAheadTokenKind())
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
            case TokenId.All:
            case TokenId.Case:
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Default:
            case TokenId.Distinct:
            case TokenId.Not:
            case TokenId.Null:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
            {
                return true;
            }
            default:
            {
                // The or-chain runs left to right and stops at the first helper that returns true,
                // so later helpers run only when earlier ones fail. Moving a helper changes which
                // checks run, though the combined result stays the same.
                return (this.AheadIsIdentifier()
                    || (this.AheadIsTableFunctionCall()
                    || (this.AheadIsExpressionStart()
                    || (this.AheadIsLocalVariableAssign()
                    || (this.AheadIsStatementKeyword()
                    || this.AheadIsRankingFunctionCall()))))) ? true : false;
            }
        }
    }

    /// <summary>
    /// The relational pattern is inclusive at both ends and covers every TokenId member declared
    /// between Some and Unknown. Reordering or inserting enum members therefore changes which
    /// tokens match.
    /// </summary>
    private bool IsShortTokenRangeA()
    {
        return this.GetLookAheadTokenKind() is >= TokenId.Some and <= TokenId.Unknown;
    }

    /// <summary>
    /// The case list is the IsExpressionStart list without All, Default and Distinct, and the
    /// fallback drops AheadIsLocalVariableAssign. For example, a DEFAULT lookahead returns true
    /// from IsExpressionStart but is not accepted by this switch.
    /// </summary>
    private bool IsExpressionStartWithoutDefault()
    {
        switch (this.GetLookAheadTokenKind())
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
            {
                return true;
            }
            default:
            {
                return (this.AheadIsIdentifier()
                    || (this.AheadIsTableFunctionCall()
                    || (this.AheadIsExpressionStart()
                    || (this.AheadIsStatementKeyword()
                    || this.AheadIsRankingFunctionCall())))) ? true : false;
            }
        }
    }

    /// <summary>
    /// Compared with IsExpressionStartWithoutDefault, this list also leaves out Addition,
    /// Subtraction, BitwiseNot and Not. For -1 the first kind is Subtraction, which is not listed,
    /// so the answer depends only on the fallback helpers.
    /// </summary>
    private bool IsExpressionStartWithoutUnary()
    {
        switch (this.GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.HexIntegerLiteral:
            case TokenId.LocalVar:
            case TokenId.MoneyLiteral:
            case TokenId.OpenBrace:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.TempVar:
            case TokenId.IntegerLiteral:
            case TokenId.Multiplication:
            case TokenId.RealLiteral:
            case TokenId.Case:
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Null:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
            {
                return true;
            }
            default:
            {
                return (this.AheadIsIdentifier()
                    || (this.AheadIsTableFunctionCall()
                    || (this.AheadIsExpressionStart()
                    || (this.AheadIsStatementKeyword()
                    || this.AheadIsRankingFunctionCall())))) ? true : false;
            }
        }
    }

    /// <summary>
    /// Accepts Default directly but, unlike IsExpressionStart, not All or Distinct, and its
    /// fallback omits AheadIsLocalVariableAssign.
    /// </summary>
    private bool IsExpressionStartWithDefault()
    {
        switch (this.GetLookAheadTokenKind())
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
            case TokenId.Default:
            case TokenId.Not:
            case TokenId.Null:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
            {
                return true;
            }
            default:
            {
                return (this.AheadIsIdentifier()
                    || (this.AheadIsTableFunctionCall()
                    || (this.AheadIsExpressionStart()
                    || (this.AheadIsStatementKeyword()
                    || this.AheadIsRankingFunctionCall())))) ? true : false;
            }
        }
    }

    /// <summary>
    /// UNTIL (the token kinds hold no Until_Done, so the range from Until to it is Until alone).
    /// </summary>
    private bool IsShortTokenRangeB()
    {
        return this.GetLookAheadTokenKind() is TokenId.Until;
    }

    private bool IsFetch()
    {
        return this.GetLookAheadTokenKind() == TokenId.Fetch;
    }

    /// <summary>
    /// True for either Filegroup or File.
    /// </summary>
    private bool IsFileOrFilegroup()
    {
        return this.GetLookAheadTokenKind() is TokenId.Filegroup or TokenId.File;
    }

    /// <summary>
    /// Matches only TokenId.First_Value. The related window-function checks IsLag, IsLead,
    /// IsLastValue, IsNtile and IsPercentRank each test a single kind of their own.
    /// </summary>
    private bool IsFirstValue()
    {
        return this.GetLookAheadTokenKind() == TokenId.First_Value;
    }

    private bool IsFor()
    {
        return this.GetLookAheadTokenKind() == TokenId.For;
    }

    private bool IsFreetext()
    {
        return this.GetLookAheadTokenKind() == TokenId.Freetext;
    }

    private bool IsFreetexttable()
    {
        return this.GetLookAheadTokenKind() == TokenId.Freetexttable;
    }

    private bool IsFrom()
    {
        return this.GetLookAheadTokenKind() == TokenId.From;
    }

    /// <summary>
    /// Same accepted kinds and same AheadIsIdentifier fallback as IsSimpleExpressionStart. It
    /// differs from IsVariable because it also takes Dot and Multiplication.
    /// </summary>
    private bool IsSimpleVariableStart()
    {
        switch (this.GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.LocalVar:
            case TokenId.TempVar:
            case TokenId.Multiplication:
            {
                return true;
            }
            default:
            {
                return this.AheadIsIdentifier();
            }
        }
    }

    /// <summary>
    /// Besides the simple-start kinds, the keywords Coalesce, Left, Nullif and Right are accepted
    /// directly. Left is also tested alone by IsLeft, so a LEFT lookahead satisfies both checks.
    /// </summary>
    private bool IsFunctionStart()
    {
        switch (this.GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.LocalVar:
            case TokenId.TempVar:
            case TokenId.Multiplication:
            case TokenId.Coalesce:
            case TokenId.Left:
            case TokenId.Nullif:
            case TokenId.Right:
            {
                return true;
            }
            default:
            {
                // The inner && makes a data type name count only when the second lookahead token
                // is OpenParen. A type name followed by ( returns true, while a type name followed
                // by any other token returns true only if an earlier alternative, such as
                // AheadIsIdentifier, already matched.
                return (this.AheadIsTokenSequence(TokenId.Dot, TokenId.Dot)
                    || (this.AheadIsTokenSequence(TokenId.Multiplication, TokenId.Dot)
                    || (this.AheadIsIdentifier()
                    || (this.AheadIsDataTypeName()
                    && this.AheadTwoIs(TokenId.OpenParen))))) ? true : false;
            }
        }
    }

    private bool IsGet()
    {
        return this.GetLookAheadTokenKind() == TokenId.Get;
    }

    private bool IsGoto()
    {
        return this.GetLookAheadTokenKind() == TokenId.Goto;
    }

    private bool IsGrant()
    {
        return this.GetLookAheadTokenKind() == TokenId.Grant;
    }

    /// <summary>
    /// Starts from the IsValueStart list and adds Cube, Grouping and Rollup, so a grouping element
    /// such as ROLLUP ( or GROUPING ( is accepted without calling any fallback helper.
    /// </summary>
    private bool IsGroupingStart()
    {
        switch (this.GetLookAheadTokenKind())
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
            case TokenId.Cube:
            case TokenId.Grouping:
            case TokenId.Rollup:
            {
                return true;
            }
            default:
            {
                return (this.AheadIsIdentifier()
                    || (this.AheadIsTableFunctionCall()
                    || (this.AheadIsExpressionStart()
                    || (this.AheadIsStatementKeyword()
                    || this.AheadIsRankingFunctionCall())))) ? true : false;
            }
        }
    }

    /// <summary>
    /// Matches only TokenId.Grouping. IsGroupingToken performs the identical test.
    /// </summary>
    private bool IsGrouping()
    {
        return this.GetLookAheadTokenKind() == TokenId.Grouping;
    }

    /// <summary>
    /// Its case list and fallback are identical to those of IsExpressionStartWithoutDefault,
    /// IsOperandStart and IsOperandStartWithoutDefault, so these four always return the same
    /// result. Editing one does not change the others.
    /// </summary>
    private bool IsValueStart()
    {
        switch (this.GetLookAheadTokenKind())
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
            {
                return true;
            }
            default:
            {
                return (this.AheadIsIdentifier()
                    || (this.AheadIsTableFunctionCall()
                    || (this.AheadIsExpressionStart()
                    || (this.AheadIsStatementKeyword()
                    || this.AheadIsRankingFunctionCall())))) ? true : false;
            }
        }
    }

    /// <summary>
    /// Accepts the same kinds as IsValueStart and uses the same fallback chain, so it returns the
    /// same result.
    /// </summary>
    private bool IsOperandStart()
    {
        switch (this.GetLookAheadTokenKind())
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
            {
                return true;
            }
            default:
            {
                return (this.AheadIsIdentifier()
                    || (this.AheadIsTableFunctionCall()
                    || (this.AheadIsExpressionStart()
                    || (this.AheadIsStatementKeyword()
                    || this.AheadIsRankingFunctionCall())))) ? true : false;
            }
        }
    }

    private bool IsGroupingToken()
    {
        return this.GetLookAheadTokenKind() == TokenId.Grouping;
    }

    /// <summary>
    /// Matches only HexIntegerLiteral. IsNumericLiteral accepts this kind too, along with three
    /// other literal kinds.
    /// </summary>
    private bool IsHexLiteral()
    {
        return this.GetLookAheadTokenKind() == TokenId.HexIntegerLiteral;
    }

    private bool IsPlainIdentifier()
    {
        return this.AheadIsIdentifier();
    }

    /// <summary>
    /// True for TempVar or LocalVar without calling any helper; otherwise AheadIsIdentifier
    /// decides. Dot and Multiplication are rejected here, unlike in IsSimpleVariableStart.
    /// </summary>
    private bool IsVariable()
    {
        return (this.GetLookAheadTokenKind() is TokenId.TempVar or TokenId.LocalVar
            || this.AheadIsIdentifier()) ? true : false;
    }

    /// <summary>
    /// IsIdentity and IsIdentityKeyword both test TokenId.Identity and return the same result.
    /// </summary>
    private bool IsIdentity()
    {
        return this.GetLookAheadTokenKind() == TokenId.Identity;
    }

    private bool IsIdentityKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Identity;
    }

    private bool IsIf()
    {
        return this.GetLookAheadTokenKind() == TokenId.If;
    }

    /// <summary>
    /// Leaves Not out of the direct list, unlike IsValueStart, so a NOT lookahead is decided by the
    /// fallback chain. In the fallback, the Null sequence test runs before the other helpers.
    /// </summary>
    private bool IsCaseOrValueStart()
    {
        switch (this.GetLookAheadTokenKind())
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
            {
                return true;
            }
            default:
            {
                return (this.AheadIsTokenSequence(TokenId.Null)
                    || (this.AheadIsIdentifier()
                    || (this.AheadIsTableFunctionCall()
                    || (this.AheadIsExpressionStart()
                    || (this.AheadIsStatementKeyword()
                    || this.AheadIsRankingFunctionCall()))))) ? true : false;
            }
        }
    }

    /// <summary>
    /// Insert is also in the IsStatementKeyword list, so a true result here implies that check is
    /// true as well.
    /// </summary>
    private bool IsInsert()
    {
        return this.GetLookAheadTokenKind() == TokenId.Insert;
    }

    private bool IsIntegerLiteral()
    {
        return this.GetLookAheadTokenKind() == TokenId.IntegerLiteral;
    }

    /// <summary>
    /// The test uses the Isjson token kind, which no other predicate in this class checks.
    /// </summary>
    private bool IsJsonFunction()
    {
        return this.GetLookAheadTokenKind() == TokenId.Isjson;
    }

    /// <summary>
    /// Same case list and fallback as IsOperandStart. Neither of them lists Default, so DEFAULT is
    /// accepted only if one of the fallback helpers accepts it.
    /// </summary>
    private bool IsOperandStartWithoutDefault()
    {
        switch (this.GetLookAheadTokenKind())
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
            {
                return true;
            }
            default:
            {
                return (this.AheadIsIdentifier()
                    || (this.AheadIsTableFunctionCall()
                    || (this.AheadIsExpressionStart()
                    || (this.AheadIsStatementKeyword()
                    || this.AheadIsRankingFunctionCall())))) ? true : false;
            }
        }
    }

    private bool IsQuery()
    {
        return this.GetLookAheadTokenKind() == TokenId.Query;
    }

    private bool IsStats()
    {
        return this.GetLookAheadTokenKind() == TokenId.Stats;
    }

    /// <summary>
    /// Matches only the LabelName kind. Any distinction between a label and an ordinary identifier
    /// is made before this check runs.
    /// </summary>
    private bool IsLabelName()
    {
        return this.GetLookAheadTokenKind() == TokenId.LabelName;
    }

    private bool IsLag()
    {
        return this.GetLookAheadTokenKind() == TokenId.Lag;
    }

    private bool IsLastValue()
    {
        return this.GetLookAheadTokenKind() == TokenId.Last_Value;
    }

    private bool IsLead()
    {
        return this.GetLookAheadTokenKind() == TokenId.Lead;
    }

    private bool IsLeft()
    {
        return this.GetLookAheadTokenKind() == TokenId.Left;
    }

    /// <summary>
    /// IsLocalVar, IsLocalVarToken and IsLocalVarAlt all compare the kind with LocalVar and always
    /// agree. TempVar is not accepted by any of them.
    /// </summary>
    private bool IsLocalVar()
    {
        return this.GetLookAheadTokenKind() == TokenId.LocalVar;
    }

    private bool IsLocalVarToken()
    {
        return this.GetLookAheadTokenKind() == TokenId.LocalVar;
    }

    private bool IsLocation()
    {
        return this.GetLookAheadTokenKind() == TokenId.Location;
    }

    /// <summary>
    /// IsWith and IsWithKeyword make the identical test against TokenId.With.
    /// </summary>
    private bool IsWith()
    {
        return this.GetLookAheadTokenKind() == TokenId.With;
    }

    private bool IsMerge()
    {
        return this.GetLookAheadTokenKind() == TokenId.Merge;
    }

    private bool IsMirror()
    {
        return this.GetLookAheadTokenKind() == TokenId.Mirror;
    }

    private bool IsMoneyLiteral()
    {
        return this.GetLookAheadTokenKind() == TokenId.MoneyLiteral;
    }

    private bool IsNext()
    {
        return this.GetLookAheadTokenKind() == TokenId.Next;
    }

    private bool IsNtile()
    {
        return this.GetLookAheadTokenKind() == TokenId.Ntile;
    }

    /// <summary>
    /// Accepts the four numeric literal kinds. Every other kind, StringLiteral included, leaves the
    /// switch through break and reaches the final false, so a quoted '1' is not numeric here.
    /// </summary>
    private bool IsNumericLiteral()
    {
        switch (this.GetLookAheadTokenKind())
        {
            case TokenId.HexIntegerLiteral:
            case TokenId.MoneyLiteral:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            {
                return true;
            }
            default:
            {
                break;
            }
        }

        return false;
    }

    private bool IsOpenBrace()
    {
        return this.GetLookAheadTokenKind() == TokenId.OpenBrace;
    }

    /// <summary>
    /// True for On or Off, which lets the caller read a two-state ON/OFF setting with one test.
    /// </summary>
    private bool IsOffOrOn()
    {
        return this.GetLookAheadTokenKind() is TokenId.On or TokenId.Off;
    }

    private bool IsOpen()
    {
        return this.GetLookAheadTokenKind() == TokenId.Open;
    }

    /// <summary>
    /// Like IsVariable, but the Global kind is accepted as well. Other kinds are decided by
    /// AheadIsIdentifier.
    /// </summary>
    private bool IsVariableOrGlobal()
    {
        switch (this.GetLookAheadTokenKind())
        {
            case TokenId.LocalVar:
            case TokenId.TempVar:
            case TokenId.Global:
            {
                return true;
            }
            default:
            {
                return this.AheadIsIdentifier();
            }
        }
    }

    private bool IsOpendatasource()
    {
        return this.GetLookAheadTokenKind() == TokenId.Opendatasource;
    }

    /// <summary>
    /// Matches only TokenId.Master.
    /// </summary>
    private bool IsMaster()
    {
        return this.GetLookAheadTokenKind() == TokenId.Master;
    }

    private bool IsOpenquery()
    {
        return this.GetLookAheadTokenKind() == TokenId.Openquery;
    }

    private bool IsOpenrowset()
    {
        return this.GetLookAheadTokenKind() == TokenId.Openrowset;
    }

    /// <summary>
    /// The same comparison as IsSymmetric, against TokenId.Symmetric.
    /// </summary>
    private bool IsSymmetricName()
    {
        return this.GetLookAheadTokenKind() == TokenId.Symmetric;
    }

    private bool IsOption()
    {
        return this.GetLookAheadTokenKind() == TokenId.Option;
    }

    private bool IsOutput()
    {
        return this.GetLookAheadTokenKind() == TokenId.Output;
    }

    private bool IsOver()
    {
        return this.GetLookAheadTokenKind() == TokenId.Over;
    }

    /// <summary>
    /// IsOpenParen and IsParenOpen both test OpenParen and return the same result.
    /// </summary>
    private bool IsOpenParen()
    {
        return this.GetLookAheadTokenKind() == TokenId.OpenParen;
    }

    private bool IsParenOpen()
    {
        return this.GetLookAheadTokenKind() == TokenId.OpenParen;
    }

    private bool IsParse()
    {
        return this.GetLookAheadTokenKind() == TokenId.Parse;
    }

    /// <summary>
    /// IsPartition and IsPartitionKeyword test the same kind. DollarPartition, checked by
    /// IsDollarPartition, is a separate kind and matches neither.
    /// </summary>
    private bool IsPartition()
    {
        return this.GetLookAheadTokenKind() == TokenId.Partition;
    }

    private bool IsDollarPartition()
    {
        return this.GetLookAheadTokenKind() == TokenId.DollarPartition;
    }

    private bool IsPartitionKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.Partition;
    }

    /// <summary>
    /// True for Must_Change or Unlock.
    /// </summary>
    private bool IsMustChangeOrUnlock()
    {
        return this.GetLookAheadTokenKind() is TokenId.Must_Change or TokenId.Unlock;
    }

    /// <summary>
    /// An inclusive enum range from Percentile_Cont to Percentile_Disc, so it also depends on the
    /// declaration order of TokenId.
    /// </summary>
    private bool IsShortTokenRangeC()
    {
        return this.GetLookAheadTokenKind() is >= TokenId.Percentile_Cont and <= TokenId.Percentile_Disc;
    }

    private bool IsPercentRank()
    {
        return this.GetLookAheadTokenKind() == TokenId.Percent_Rank;
    }

    private bool IsPeriod()
    {
        return this.GetLookAheadTokenKind() == TokenId.Period;
    }

    /// <summary>
    /// Uses only its own fixed case list and does not call the AheadIsStatementKeyword helper used
    /// by the expression checks. Besides statement verbs such as Select and Update, the list
    /// includes words such as View, References, Control and Impersonate, so each of these counts as
    /// a statement keyword.
    /// </summary>
    private bool IsStatementKeyword()
    {
        switch (this.GetLookAheadTokenKind())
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
            {
                return true;
            }
            default:
            {
                break;
            }
        }

        // Reached for every kind that is not in the list, because the default case only breaks out
        // of the switch.
        return false;
    }

    private bool IsPrint()
    {
        return this.GetLookAheadTokenKind() == TokenId.Print;
    }

    private bool IsWithKeyword()
    {
        return this.GetLookAheadTokenKind() == TokenId.With;
    }

    private bool IsLocalVarAlt()
    {
        return this.GetLookAheadTokenKind() == TokenId.LocalVar;
    }

    /// <summary>
    /// True when the next token is Select or OpenParen, so a caller can accept a bare SELECT or a
    /// parenthesised form with one check.
    /// </summary>
    private bool IsOpenParenOrSelect()
    {
        return this.GetLookAheadTokenKind() is TokenId.Select or TokenId.OpenParen;
    }

    private bool IsSelect()
    {
        return this.GetLookAheadTokenKind() == TokenId.Select;
    }

    /// <summary>
    /// True for Move, Rebuild or Reorganize. Every other kind breaks out of the switch and the
    /// method returns false.
    /// </summary>
    private bool IsIndexOperation()
    {
        switch (this.GetLookAheadTokenKind())
        {
            case TokenId.Move:
            case TokenId.Rebuild:
            case TokenId.Reorganize:
            {
                return true;
            }
            default:
            {
                break;
            }
        }

        return false;
    }

    /// <summary>
    /// Matches only TokenId.Raiserror.
    /// </summary>
    private bool IsRaiserror()
    {
        return this.GetLookAheadTokenKind() == TokenId.Raiserror;
    }
}
