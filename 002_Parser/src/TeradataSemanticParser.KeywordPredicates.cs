/*
 * Each method reads the upcoming token kind through PeekTokenKind or IsCurrentToken and returns
 * true when it is one of a fixed set of TokenId values. Some also test two tokens through
 * IsCurrentTokenPair or IsNextToken. The broader checks fall back to shared helpers such as
 * IsPlainColumnName, IsSelectItemStart and IsSubqueryStart. No method here keeps state or writes a
 * field, so the only state involved is whatever those token helpers read. Many token sets overlap,
 * so one token can satisfy several checks, and the order in which the caller tries them decides
 * the branch.
 */
using System;

using Parser.Base;
using Parser.Teradata;


internal sealed partial class TeradataSemanticParser : BaseSemantic
{
	/// <summary>
	/// True for Concurrent, Isolated or No. No is also accepted by IsSequenceOption and
	/// IsIndexOption, so a true result alone does not say which clause follows; the caller's
	/// context has to decide.
	/// </summary>
	private bool IsConcurrencyOrIsolationKeyword()
	{
		TokenId __token = this.PeekTokenKind();
		if (__token == TokenId.Concurrent || __token == TokenId.Isolated || __token == TokenId.No)
			return true;
		return false;
	}

	private bool IsIterate()
	{
		return this.PeekTokenKind() == TokenId.Iterate;
	}

	/// <summary>
	/// Accepts the bare Join and each keyword that can open a join (Cross, Full, Inner, Left,
	/// Right). Only the first token is tested, so for Left or Right the caller still has to read
	/// what follows.
	/// </summary>
	private bool IsJoinKeyword()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Cross:
			case TokenId.Full:
			case TokenId.Inner:
			case TokenId.Join:
			case TokenId.Left:
			case TokenId.Right:
				return true;
		}
		return false;
	}

	private bool IsLeave()
	{
		return this.PeekTokenKind() == TokenId.Leave;
	}

	/// <summary>
	/// Comma is in the set alongside the keywords, so a list separator answers true just as a
	/// keyword would. Select, Insert, Update and Delete are here too, so a true result does not by
	/// itself mean a DDL statement.
	/// </summary>
	private bool IsDdlOrUdtKeyword()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Comma:
			case TokenId.All:
			case TokenId.Checkpoint:
			case TokenId.Create:
			case TokenId.Database:
			case TokenId.Delete:
			case TokenId.Drop:
			case TokenId.Function:
			case TokenId.Grant:
			case TokenId.Insert:
			case TokenId.Macro:
			case TokenId.Procedure:
			case TokenId.Select:
			case TokenId.Update:
			case TokenId.User:
			case TokenId.Method:
			case TokenId.Override:
			case TokenId.Dump:
			case TokenId.Udttype:
			case TokenId.Udtusage:
			case TokenId.Udtmethod:
				return true;
		}
		return false;
	}

	private bool IsOn()
	{
		return this.PeekTokenKind() == TokenId.On;
	}

	/// <summary>
	/// The five single keywords answer at once. Otherwise In only counts when IsCurrentTokenPair
	/// pairs it with Xml or Csv: In Xml is true, but In followed by an identifier is false.
	/// </summary>
	private bool IsClauseKeyword()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.By:
			case TokenId.For:
			case TokenId.On:
			case TokenId.With:
			case TokenId.Denials:
				return true;
		}
		if (this.IsCurrentTokenPair(TokenId.In, TokenId.Xml) || this.IsCurrentTokenPair(TokenId.In, TokenId.Csv))
			return true;
		return false;
	}

	private bool IsMerge()
	{
		return this.PeekTokenKind() == TokenId.Merge;
	}

	private bool IsWhen()
	{
		return this.PeekTokenKind() == TokenId.When;
	}

	private bool IsAddOrDrop()
	{
		TokenId __token = this.PeekTokenKind();
		if (__token == TokenId.Add || __token == TokenId.Drop)
			return true;
		return false;
	}

	private bool IsModify()
	{
		return this.PeekTokenKind() == TokenId.Modify;
	}

	private bool IsNew()
	{
		return this.PeekTokenKind() == TokenId.New;
	}

	private bool IsNormalize()
	{
		return this.PeekTokenKind() == TokenId.Normalize;
	}

	/// <summary>
	/// Only IntegerLiteral and RealLiteral count; StringLiteral and the other literal kinds answer
	/// false.
	/// </summary>
	private bool IsNumericLiteral()
	{
		TokenId __token = this.PeekTokenKind();
		if (__token == TokenId.IntegerLiteral || __token == TokenId.RealLiteral)
			return true;
		return false;
	}

	private bool IsOpen()
	{
		return this.PeekTokenKind() == TokenId.Open;
	}

	private bool IsOrder()
	{
		return this.PeekTokenKind() == TokenId.Order;
	}

	/// <summary>
	/// Shares its first-token set with IsValueStart, IsExpressionOperandStart2 and
	/// IsValueOrPathStart: identifiers, literals, signs, Multiplication, an opening parenthesis and
	/// keywords such as Case, Exists or Not. When none match, HostVariable and UnicodeIdentifier
	/// are tried, then the column-name, select-item and subquery helpers in that order. The first
	/// true result wins and the later helpers are not called.
	/// </summary>
	private bool IsExpressionStart2()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Dot:
			case TokenId.Identifier:
			case TokenId.OpenParen:
			case TokenId.QuotedIdentifier:
			case TokenId.StringLiteral:
			case TokenId.Addition:
			case TokenId.IntegerLiteral:
			case TokenId.Multiplication:
			case TokenId.RealLiteral:
			case TokenId.Subtraction:
			case TokenId.Begin:
			case TokenId.Case:
			case TokenId.Date:
			case TokenId.Default:
			case TokenId.End:
			case TokenId.Interval:
			case TokenId.Not:
			case TokenId.Null:
			case TokenId.Period:
			case TokenId.Prior:
			case TokenId.Time:
			case TokenId.Timestamp:
			case TokenId.Exists:
			case TokenId.Extract:
			case TokenId.New:
				return true;
		}
		if (this.IsCurrentToken(TokenId.HostVariable) || this.IsCurrentToken(TokenId.UnicodeIdentifier))
			return true;
		if (this.IsPlainColumnName())
			return true;
		if (this.IsSelectItemStart())
			return true;
		if (this.IsSubqueryStart())
			return true;
		return false;
	}

	/// <summary>
	/// A subset of IsStatementKeyword covering utility and transaction-control keywords. Select,
	/// Insert, Create and the other data statements are absent, so they answer false here.
	/// </summary>
	private bool IsUtilityStatementKeyword()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Abort:
			case TokenId.Checkpoint:
			case TokenId.Comment:
			case TokenId.Commit:
			case TokenId.Database:
			case TokenId.Flush:
			case TokenId.Give:
			case TokenId.Grant:
			case TokenId.Locking:
			case TokenId.Logging:
			case TokenId.Rename:
			case TokenId.Revoke:
			case TokenId.Rollback:
			case TokenId.Using:
			case TokenId.Exec:
			case TokenId.Execute:
			case TokenId.Prepare:
			case TokenId.Restart:
				return true;
		}
		return false;
	}

	private bool IsOpenParen()
	{
		return this.PeekTokenKind() == TokenId.OpenParen;
	}

	private bool IsPartition()
	{
		return this.PeekTokenKind() == TokenId.Partition;
	}

	/// <summary>
	/// Same first-token set as IsValueStart, but it also accepts the character-literal forms. These
	/// are an Introducer alone or followed by a hex, byte, kanji, graphic, Unicode string or
	/// hex-byte literal; a bare UnicodeStringLiteral, HexByteLiteral or GraphicLiteral; and Graphic
	/// on its own or before a GraphicLiteral.
	/// </summary>
	private bool IsValueOrPathStart()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Dot:
			case TokenId.Identifier:
			case TokenId.OpenParen:
			case TokenId.QuotedIdentifier:
			case TokenId.StringLiteral:
			case TokenId.Addition:
			case TokenId.IntegerLiteral:
			case TokenId.Multiplication:
			case TokenId.RealLiteral:
			case TokenId.Subtraction:
			case TokenId.Begin:
			case TokenId.Case:
			case TokenId.Date:
			case TokenId.Default:
			case TokenId.End:
			case TokenId.Interval:
			case TokenId.Not:
			case TokenId.Null:
			case TokenId.Period:
			case TokenId.Prior:
			case TokenId.Time:
			case TokenId.Timestamp:
			case TokenId.Exists:
			case TokenId.Extract:
			case TokenId.New:
				return true;
		}
		if (this.IsCurrentToken(TokenId.HostVariable)
			|| this.IsCurrentToken(TokenId.UnicodeIdentifier)
			|| this.IsCurrentTokenPair(TokenId.Introducer, TokenId.HexLiteral)
			|| this.IsCurrentTokenPair(TokenId.Introducer, TokenId.ByteLiteral)
			|| this.IsCurrentTokenPair(TokenId.Introducer, TokenId.KanjiLiteral)
			|| this.IsCurrentTokenPair(TokenId.Introducer, TokenId.GraphicLiteral)
			|| this.IsCurrentTokenPair(TokenId.Introducer, TokenId.UnicodeStringLiteral)
			|| this.IsCurrentTokenPair(TokenId.Introducer, TokenId.HexByteLiteral)
			|| this.IsCurrentToken(TokenId.UnicodeStringLiteral)
			|| this.IsCurrentToken(TokenId.HexByteLiteral)
			|| this.IsCurrentToken(TokenId.Introducer)
			|| this.IsCurrentToken(TokenId.Graphic)
			|| this.IsCurrentToken(TokenId.GraphicLiteral)
			|| this.IsCurrentTokenPair(TokenId.Graphic, TokenId.GraphicLiteral))
		{
			return true;
		}
		// The helper fallbacks run only when no literal form matched, in the same order as in
		// IsValueStart.
		if (this.IsPlainColumnName())
			return true;
		if (this.IsSelectItemStart())
			return true;
		if (this.IsSubqueryStart())
			return true;
		return false;
	}

	private bool IsBegin()
	{
		return this.PeekTokenKind() == TokenId.Begin;
	}

	private bool IsPeriod()
	{
		return this.PeekTokenKind() == TokenId.Period;
	}

	/// <summary>
	/// Returns exactly what IsPeriod returns; both compare with TokenId.Period.
	/// </summary>
	private bool IsPeriodKeyword()
	{
		return this.PeekTokenKind() == TokenId.Period;
	}

	private bool IsEnd()
	{
		return this.PeekTokenKind() == TokenId.End;
	}

	private bool IsPrepare()
	{
		return this.PeekTokenKind() == TokenId.Prepare;
	}

	/// <summary>
	/// Besides ordinary and quoted identifiers, this also accepts the Ifpmode, Title and Uppercase
	/// tokens and anything IsPlainColumnName approves, so those keywords can stand as a name
	/// wherever this check gates one. IsNameToken is the narrower form without them.
	/// </summary>
	private bool IsIdentifier()
	{
		TokenId __token = this.PeekTokenKind();
		if (__token == TokenId.Identifier || __token == TokenId.QuotedIdentifier)
			return true;
		if (this.IsCurrentToken(TokenId.UnicodeIdentifier) || this.IsCurrentToken(TokenId.Ifpmode) || this.IsCurrentToken(TokenId.Title) || this.IsCurrentToken(TokenId.Uppercase))
			return true;
		if (this.IsPlainColumnName())
			return true;
		return false;
	}

	/// <summary>
	/// Starts with the same keyword switch as IsStatementKeyword, then widens it with Bt,
	/// Diagnostic, Declare, Echo, Et, Fetch, Close, Print, Return, Signal and Resignal. After that
	/// come the IsTokenOrAssignedToken tests and finally the declare helpers.
	/// </summary>
	private bool IsStatementStart2()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.OpenParen:
			case TokenId.Abort:
			case TokenId.Alter:
			case TokenId.Begin:
			case TokenId.Call:
			case TokenId.Checkpoint:
			case TokenId.Collect:
			case TokenId.Comment:
			case TokenId.Commit:
			case TokenId.Create:
			case TokenId.Database:
			case TokenId.Delete:
			case TokenId.Drop:
			case TokenId.End:
			case TokenId.Explain:
			case TokenId.Flush:
			case TokenId.Give:
			case TokenId.Grant:
			case TokenId.Help:
			case TokenId.Initiate:
			case TokenId.Insert:
			case TokenId.Locking:
			case TokenId.Logging:
			case TokenId.Merge:
			case TokenId.Modify:
			case TokenId.Rename:
			case TokenId.Replace:
			case TokenId.Revoke:
			case TokenId.Rollback:
			case TokenId.Select:
			case TokenId.Set:
			case TokenId.Show:
			case TokenId.Update:
			case TokenId.Using:
			case TokenId.With:
			case TokenId.Del:
			case TokenId.Exec:
			case TokenId.Execute:
			case TokenId.Ins:
			case TokenId.Prepare:
			case TokenId.Restart:
			case TokenId.Sel:
			case TokenId.Upd:
				return true;
		}
		if (this.IsCurrentToken(TokenId.Bt)
			|| this.IsCurrentToken(TokenId.Diagnostic)
			|| this.IsCurrentToken(TokenId.Declare)
			|| this.IsCurrentToken(TokenId.Echo)
			|| this.IsCurrentToken(TokenId.Et)
			|| this.IsCurrentToken(TokenId.Fetch)
			|| this.IsCurrentToken(TokenId.Close)
			|| this.IsCurrentToken(TokenId.Print)
			|| this.IsCurrentToken(TokenId.Return)
			|| this.IsCurrentToken(TokenId.Signal)
			|| this.IsCurrentToken(TokenId.Resignal))
		{
			return true;
		}
		if (this.IsTokenOrAssignedToken(TokenId.Begin) && !this.IsNextToken(TokenId.Transaction))
			return true;
		// Each test here runs only if everything before it failed. IsDeclareStatementStart is
		// tried last in this line, and IsDeclareCursorStart gives the final answer when all else
		// is false.
		if (this.IsTokenOrAssignedToken(TokenId.For) || this.IsTokenOrAssignedToken(TokenId.Loop) || this.IsTokenOrAssignedToken(TokenId.Repeat) || this.IsTokenOrAssignedToken(TokenId.While) || this.IsDeclareStatementStart())
			return true;
		return this.IsDeclareCursorStart();
	}

	/// <summary>
	/// True on For or whenever IsAssignmentStart is true. IsLoop, IsRepeat and IsWhile use the same
	/// fallback, so on an assignment start all four answer true, and the order in which the caller
	/// tries them must pick the loop form.
	/// </summary>
	private bool IsForOrLoopStart()
	{
		TokenId __token = this.PeekTokenKind();
		if (__token == TokenId.For || this.IsAssignmentStart())
			return true;
		return false;
	}

	private bool IsIf()
	{
		return this.PeekTokenKind() == TokenId.If;
	}

	private bool IsLoop()
	{
		TokenId __token = this.PeekTokenKind();
		if (__token == TokenId.Loop || this.IsAssignmentStart())
			return true;
		return false;
	}

	private bool IsRepeat()
	{
		TokenId __token = this.PeekTokenKind();
		if (__token == TokenId.Repeat || this.IsAssignmentStart())
			return true;
		return false;
	}

	private bool IsWhile()
	{
		TokenId __token = this.PeekTokenKind();
		if (__token == TokenId.While || this.IsAssignmentStart())
			return true;
		return false;
	}

	/// <summary>
	/// Accepts OpenParen, Select and Sel. With is excluded, unlike in IsQueryOrCteStart, so a query
	/// opened by With answers false here.
	/// </summary>
	private bool IsQueryStart()
	{
		TokenId __token = this.PeekTokenKind();
		if (__token == TokenId.OpenParen || __token == TokenId.Select || __token == TokenId.Sel)
			return true;
		return false;
	}

	/// <summary>
	/// Same token set as IsSubqueryStart2: OpenParen, Select, Sel and With.
	/// </summary>
	private bool IsQueryOrCteStart()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.OpenParen:
			case TokenId.Select:
			case TokenId.With:
			case TokenId.Sel:
				return true;
		}
		return false;
	}

	/// <summary>
	/// All and Explain sit in the set along with the option keywords, so these two also count as an
	/// option at this position.
	/// </summary>
	private bool IsExplainOption()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.All:
			case TokenId.Explain:
			case TokenId.Stepetthreshold:
			case TokenId.Sql:
			case TokenId.Objects:
			case TokenId.Stepinfo:
			case TokenId.Statsusage:
			case TokenId.Detailed:
			case TokenId.Verbose:
			case TokenId.Xmlplan:
			case TokenId.Usecount:
			case TokenId.Rules:
			case TokenId.Alldbql:
			case TokenId.Alltdwm:
			case TokenId.Detaildiag:
			case TokenId.Text:
				return true;
		}
		return false;
	}

	/// <summary>
	/// Besides name tokens, Dot and Multiplication, the set holds the keywords All, Into, On, With,
	/// Limit, Applname and Rules. A true result therefore does not guarantee an alias name; the
	/// next token may be one of these keywords.
	/// </summary>
	private bool IsTableAliasStart()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Dot:
			case TokenId.Identifier:
			case TokenId.QuotedIdentifier:
			case TokenId.Multiplication:
			case TokenId.All:
			case TokenId.Into:
			case TokenId.On:
			case TokenId.With:
			case TokenId.Limit:
			case TokenId.Applname:
			case TokenId.Rules:
				return true;
		}
		if (this.IsCurrentToken(TokenId.UnicodeIdentifier) || this.IsPlainColumnName())
			return true;
		return false;
	}

	private bool IsValueStart()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Dot:
			case TokenId.Identifier:
			case TokenId.OpenParen:
			case TokenId.QuotedIdentifier:
			case TokenId.StringLiteral:
			case TokenId.Addition:
			case TokenId.IntegerLiteral:
			case TokenId.Multiplication:
			case TokenId.RealLiteral:
			case TokenId.Subtraction:
			case TokenId.Begin:
			case TokenId.Case:
			case TokenId.Date:
			case TokenId.Default:
			case TokenId.End:
			case TokenId.Interval:
			case TokenId.Not:
			case TokenId.Null:
			case TokenId.Period:
			case TokenId.Prior:
			case TokenId.Time:
			case TokenId.Timestamp:
			case TokenId.Exists:
			case TokenId.Extract:
			case TokenId.New:
				return true;
		}
		if (this.IsCurrentToken(TokenId.HostVariable) || this.IsCurrentToken(TokenId.UnicodeIdentifier))
			return true;
		if (this.IsPlainColumnName())
			return true;
		if (this.IsSelectItemStart())
			return true;
		if (this.IsSubqueryStart())
			return true;
		return false;
	}

	private bool IsRangeN()
	{
		return this.PeekTokenKind() == TokenId.Range_N;
	}

	private bool IsReferences()
	{
		return this.PeekTokenKind() == TokenId.References;
	}

	private bool IsReplace()
	{
		return this.PeekTokenKind() == TokenId.Replace;
	}

	/// <summary>
	/// Narrower than IsIdentifier: it accepts only Identifier, QuotedIdentifier, UnicodeIdentifier
	/// and whatever IsPlainColumnName accepts.
	/// </summary>
	private bool IsNameToken()
	{
		TokenId __token = this.PeekTokenKind();
		if (__token == TokenId.Identifier || __token == TokenId.QuotedIdentifier)
			return true;
		if (this.IsCurrentToken(TokenId.UnicodeIdentifier) || this.IsPlainColumnName())
			return true;
		return false;
	}

	/// <summary>
	/// Accepts a numeric literal, With, Randomized or a QuestionMark. The first four come from the
	/// peeked kind; QuestionMark is tested through IsCurrentToken, which is reached only when the
	/// switch missed.
	/// </summary>
	private bool IsSamplingValue()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.IntegerLiteral:
			case TokenId.RealLiteral:
			case TokenId.With:
			case TokenId.Randomized:
				return true;
		}
		if (this.IsCurrentToken(TokenId.QuestionMark))
			return true;
		return false;
	}

	/// <summary>
	/// Same test as IsWhen.
	/// </summary>
	private bool IsWhenClause()
	{
		return this.PeekTokenKind() == TokenId.When;
	}

	private bool IsCase()
	{
		return this.PeekTokenKind() == TokenId.Case;
	}

	/// <summary>
	/// Same as IsValueStart with one extra form: an Introducer followed by a GraphicLiteral. It is
	/// tested as a pair, so an Introducer alone is not enough.
	/// </summary>
	private bool IsExpressionOperandStart2()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Dot:
			case TokenId.Identifier:
			case TokenId.OpenParen:
			case TokenId.QuotedIdentifier:
			case TokenId.StringLiteral:
			case TokenId.Addition:
			case TokenId.IntegerLiteral:
			case TokenId.Multiplication:
			case TokenId.RealLiteral:
			case TokenId.Subtraction:
			case TokenId.Begin:
			case TokenId.Case:
			case TokenId.Date:
			case TokenId.Default:
			case TokenId.End:
			case TokenId.Interval:
			case TokenId.Not:
			case TokenId.Null:
			case TokenId.Period:
			case TokenId.Prior:
			case TokenId.Time:
			case TokenId.Timestamp:
			case TokenId.Exists:
			case TokenId.Extract:
			case TokenId.New:
				return true;
		}
		if (this.IsCurrentToken(TokenId.HostVariable) || this.IsCurrentToken(TokenId.UnicodeIdentifier) || this.IsCurrentTokenPair(TokenId.Introducer, TokenId.GraphicLiteral))
			return true;
		if (this.IsPlainColumnName())
			return true;
		if (this.IsSelectItemStart())
			return true;
		if (this.IsSubqueryStart())
			return true;
		return false;
	}

	/// <summary>
	/// Same set as IsQueryOrCteStart, With included.
	/// </summary>
	private bool IsSubqueryStart2()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.OpenParen:
			case TokenId.Select:
			case TokenId.With:
			case TokenId.Sel:
				return true;
		}
		return false;
	}

	/// <summary>
	/// No is included, so No answers true here as well as in IsConcurrencyOrIsolationKeyword and
	/// IsIndexOption.
	/// </summary>
	private bool IsSequenceOption()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Increment:
			case TokenId.No:
			case TokenId.Start:
			case TokenId.Cycle:
			case TokenId.Maxvalue:
			case TokenId.Minvalue:
			case TokenId.Nomaxvalue:
			case TokenId.Nominvalue:
				return true;
		}
		return false;
	}

	/// <summary>
	/// Equality sits in the same set as the name tokens, so an equals sign ahead answers true just
	/// as a name, Dot or Multiplication does.
	/// </summary>
	private bool IsComparisonOrName()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Dot:
			case TokenId.Identifier:
			case TokenId.QuotedIdentifier:
			case TokenId.Equality:
			case TokenId.Multiplication:
				return true;
		}
		if (this.IsCurrentToken(TokenId.UnicodeIdentifier) || this.IsPlainColumnName())
			return true;
		return false;
	}

	/// <summary>
	/// Minus is accepted next to Except, Intersect and Union.
	/// </summary>
	private bool IsSetOperator()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Except:
			case TokenId.Intersect:
			case TokenId.Minus:
			case TokenId.Union:
				return true;
		}
		return false;
	}

	/// <summary>
	/// Names, Dot and Multiplication count, plus keywords such as Character, Database, For, Json or
	/// Debug. The IsNextToken test for Notation is tried only after the switch and the
	/// UnicodeIdentifier test have failed, and IsPlainColumnName only after that.
	/// </summary>
	private bool IsObjectNameStart()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Dot:
			case TokenId.Identifier:
			case TokenId.QuotedIdentifier:
			case TokenId.Multiplication:
			case TokenId.Character:
			case TokenId.Constraint:
			case TokenId.Database:
			case TokenId.For:
			case TokenId.Function:
			case TokenId.Json:
			case TokenId.Account:
			case TokenId.Calendar:
			case TokenId.Collation:
			case TokenId.Dateform:
			case TokenId.Isolation:
			case TokenId.Sequenced:
			case TokenId.Characteristics:
			case TokenId.Debug:
				return true;
		}
		if (this.IsCurrentToken(TokenId.UnicodeIdentifier) || this.IsNextToken(TokenId.Notation) || this.IsPlainColumnName())
			return true;
		return false;
	}

	private bool IsSet()
	{
		return this.PeekTokenKind() == TokenId.Set;
	}

	private bool IsShow()
	{
		return this.PeekTokenKind() == TokenId.Show;
	}

	/// <summary>
	/// Unlike most checks here, it skips PeekTokenKind and asks IsCurrentToken directly for
	/// Resignal or Signal; no other token answers true.
	/// </summary>
	private bool IsSpecialSymbol()
	{
		if (this.IsCurrentToken(TokenId.Resignal) || this.IsCurrentToken(TokenId.Signal))
			return true;
		return false;
	}

	/// <summary>
	/// Same test as IsCase.
	/// </summary>
	private bool IsCaseExpression()
	{
		return this.PeekTokenKind() == TokenId.Case;
	}

	/// <summary>
	/// Accepts Case_N and Range_N alongside the plain name tokens, so either of those keywords or a
	/// column name answers true.
	/// </summary>
	private bool IsCaseOrRangeName()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Dot:
			case TokenId.Identifier:
			case TokenId.QuotedIdentifier:
			case TokenId.Multiplication:
			case TokenId.Case_N:
			case TokenId.Range_N:
				return true;
		}
		if (this.IsCurrentToken(TokenId.UnicodeIdentifier) || this.IsPlainColumnName())
			return true;
		return false;
	}

	/// <summary>
	/// Close to IsValueStart, but the set holds Multiply where the others hold Not. A leading Not
	/// therefore answers true there and false here, unless one of the fallback helpers accepts it.
	/// </summary>
	private bool IsOperandStart2()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Dot:
			case TokenId.Identifier:
			case TokenId.OpenParen:
			case TokenId.QuotedIdentifier:
			case TokenId.StringLiteral:
			case TokenId.Addition:
			case TokenId.IntegerLiteral:
			case TokenId.Multiplication:
			case TokenId.RealLiteral:
			case TokenId.Subtraction:
			case TokenId.Begin:
			case TokenId.Case:
			case TokenId.Date:
			case TokenId.Default:
			case TokenId.End:
			case TokenId.Interval:
			case TokenId.Multiply:
			case TokenId.Null:
			case TokenId.Period:
			case TokenId.Prior:
			case TokenId.Time:
			case TokenId.Timestamp:
			case TokenId.Exists:
			case TokenId.Extract:
			case TokenId.New:
				return true;
		}
		if (this.IsCurrentToken(TokenId.HostVariable) || this.IsCurrentToken(TokenId.UnicodeIdentifier))
			return true;
		if (this.IsPlainColumnName())
			return true;
		if (this.IsSelectItemStart())
			return true;
		if (this.IsSubqueryStart())
			return true;
		return false;
	}

	/// <summary>
	/// The plain keyword switch that IsStatementStart2 begins with; none of its extra token tests
	/// or helper fallbacks run here.
	/// </summary>
	private bool IsStatementKeyword()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.OpenParen:
			case TokenId.Abort:
			case TokenId.Alter:
			case TokenId.Begin:
			case TokenId.Call:
			case TokenId.Checkpoint:
			case TokenId.Collect:
			case TokenId.Comment:
			case TokenId.Commit:
			case TokenId.Create:
			case TokenId.Database:
			case TokenId.Delete:
			case TokenId.Drop:
			case TokenId.End:
			case TokenId.Explain:
			case TokenId.Flush:
			case TokenId.Give:
			case TokenId.Grant:
			case TokenId.Help:
			case TokenId.Initiate:
			case TokenId.Insert:
			case TokenId.Locking:
			case TokenId.Logging:
			case TokenId.Merge:
			case TokenId.Modify:
			case TokenId.Rename:
			case TokenId.Replace:
			case TokenId.Revoke:
			case TokenId.Rollback:
			case TokenId.Select:
			case TokenId.Set:
			case TokenId.Show:
			case TokenId.Update:
			case TokenId.Using:
			case TokenId.With:
			case TokenId.Del:
			case TokenId.Exec:
			case TokenId.Execute:
			case TokenId.Ins:
			case TokenId.Prepare:
			case TokenId.Restart:
			case TokenId.Sel:
			case TokenId.Upd:
				return true;
		}
		return false;
	}

	/// <summary>
	/// Inverts the ExclamationMark test, so every other token kind answers true.
	/// </summary>
	private bool IsNotFlagged()
	{
		return !this.IsCurrentToken(TokenId.Exclamation);
	}

	private bool IsStringLiteral()
	{
		return this.PeekTokenKind() == TokenId.StringLiteral;
	}

	/// <summary>
	/// Same test as IsOpenParen.
	/// </summary>
	private bool IsLeftParen()
	{
		return this.PeekTokenKind() == TokenId.OpenParen;
	}

	private bool IsWith()
	{
		return this.PeekTokenKind() == TokenId.With;
	}

	/// <summary>
	/// Check, Constraint, Foreign, Primary and Unique answer at once. Otherwise the result is
	/// whatever IsTemporalModifier returns.
	/// </summary>
	private bool IsConstraintKeyword2()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Check:
			case TokenId.Constraint:
			case TokenId.Foreign:
			case TokenId.Primary:
			case TokenId.Unique:
				return true;
		}
		if (this.IsTemporalModifier())
			return true;
		return false;
	}

	/// <summary>
	/// Primary and Unique are also accepted by IsConstraintKeyword2, and No by IsSequenceOption, so
	/// this check alone does not separate an index option from those clauses.
	/// </summary>
	private bool IsIndexOption()
	{
		TokenId __token = this.PeekTokenKind();
		switch (__token)
		{
			case TokenId.Index:
			case TokenId.No:
			case TokenId.Primary:
			case TokenId.Unique:
			case TokenId.Partition:
				return true;
		}
		return false;
	}
}
