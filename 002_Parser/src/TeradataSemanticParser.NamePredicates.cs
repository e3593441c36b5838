/*
 * Answers lookahead questions for the Teradata parser: each predicate switches on the kind
 * returned by PeekTokenKind and returns true for a fixed set of kinds. Any other kind falls back
 * to further checks through IsCurrentToken, IsCurrentTokenPair and sibling predicates such as
 * IsPlainColumnName and IsSubqueryStart. None of the shown methods moves the token position
 * itself; they only combine the results of those calls. Several predicates accept identical token
 * sets under different names, so editing one changes only the call sites that use that one name.
 */
using Parser.Db2;
using Parser.Base;

internal sealed partial class TeradataSemanticParser : Parser.Base.BaseSemantic
{
	/// <summary>
	/// True when the current token can open this position as a name or as one of the listed
	/// keywords. Any other kind goes through the fallback chain below, so an unlisted token can
	/// still pass through one of the later predicates.
	/// </summary>
	private bool IsKeywordOrIdentifier()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.Check:
		case Parser.Teradata.TokenId.Column:
		case Parser.Teradata.TokenId.Constraint:
		case Parser.Teradata.TokenId.Foreign:
		case Parser.Teradata.TokenId.Normalize:
		case Parser.Teradata.TokenId.Period:
		case Parser.Teradata.TokenId.Primary:
		case Parser.Teradata.TokenId.Row:
		case Parser.Teradata.TokenId.Unique:
			return true;
		default:
			// The chain of negations is an OR. The result is true as soon as token kind 4, 167 or
			// 11 matches, or the pair 201 then 11, a plain column name or a table constraint
			// start. IsTemporalModifier decides the result only when every earlier check fails,
			// and later checks are skipped once one matches.
			if (!IsCurrentToken((Parser.Teradata.TokenId)4) && !IsCurrentToken((Parser.Teradata.TokenId)167) && !IsCurrentToken((Parser.Teradata.TokenId)11) && !IsCurrentTokenPair((Parser.Teradata.TokenId)201, (Parser.Teradata.TokenId)11) && !IsPlainColumnName() && !IsTableConstraintStart())
			{
				return IsTemporalModifier();
			}
			return true;
		}
	}

	/// <summary>
	/// Accepts Dot, Identifier, QuotedIdentifier and Multiplication directly, then token kind 4 or
	/// IsPlainColumnName. IsNameLikeStart, IsAliasName, IsColumnNameStart and IsTableNameStart test
	/// exactly the same set, so a change here does not carry over to them.
	/// </summary>
	private bool IsAliasStart()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Dot:
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.Multiplication:
			return true;
		default:
			if (!IsCurrentToken((Parser.Teradata.TokenId)4))
			{
				return IsPlainColumnName();
			}
			return true;
		}
	}

	/// <summary>
	/// Beyond the five listed keywords, true for token kinds 7 and 12; kind 12 is checked only when
	/// 7 is not current.
	/// </summary>
	private bool IsOutputKeyword()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.On:
		case Parser.Teradata.TokenId.Using:
		case Parser.Teradata.TokenId.Execute:
		case Parser.Teradata.TokenId.Output:
		case Parser.Teradata.TokenId.Out:
			return true;
		default:
			if (!IsCurrentToken((Parser.Teradata.TokenId)7))
			{
				return IsCurrentToken((Parser.Teradata.TokenId)12);
			}
			return true;
		}
	}

	private bool IsNameLikeStart()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Dot:
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.Multiplication:
			return true;
		default:
			if (!IsCurrentToken((Parser.Teradata.TokenId)4))
			{
				return IsPlainColumnName();
			}
			return true;
		}
	}

	/// <summary>
	/// True for any of the listed option keywords. Otherwise the result is whatever
	/// IsCurrentTokenPair reports for kinds 88 and 366.
	/// </summary>
	private bool IsOptionKeyword()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.After:
		case Parser.Teradata.TokenId.Before:
		case Parser.Teradata.TokenId.Checksum:
		case Parser.Teradata.TokenId.Default:
		case Parser.Teradata.TokenId.Dual:
		case Parser.Teradata.TokenId.Fallback:
		case Parser.Teradata.TokenId.Freespace:
		case Parser.Teradata.TokenId.Journal:
		case Parser.Teradata.TokenId.Local:
		case Parser.Teradata.TokenId.Log:
		case Parser.Teradata.TokenId.Maximum:
		case Parser.Teradata.TokenId.Minimum:
		case Parser.Teradata.TokenId.No:
		case Parser.Teradata.TokenId.Not:
		case Parser.Teradata.TokenId.Set:
		case Parser.Teradata.TokenId.With:
		case Parser.Teradata.TokenId.Auto:
		case Parser.Teradata.TokenId.Blockcompression:
		case Parser.Teradata.TokenId.Datablocksize:
		case Parser.Teradata.TokenId.Defaultmergeblockratio:
		case Parser.Teradata.TokenId.External:
		case Parser.Teradata.TokenId.Map:
		case Parser.Teradata.TokenId.Rowformat:
		case Parser.Teradata.TokenId.Pathpattern:
		case Parser.Teradata.TokenId.Location:
		case Parser.Teradata.TokenId.Manifest:
		case Parser.Teradata.TokenId.Mergeblockratio:
		case Parser.Teradata.TokenId.Queue:
		case Parser.Teradata.TokenId.Reset:
			return true;
		default:
			return IsCurrentTokenPair((Parser.Teradata.TokenId)88, (Parser.Teradata.TokenId)366);
		}
	}

	/// <summary>
	/// Accepts the four name-start tokens, then tries token 4, token 11, the pairs 212/11 and
	/// 229/11, a plain column name and a subquery start. IsTableIndexHead is the last resort.
	/// IsOperandStart3 repeats this exact logic.
	/// </summary>
	private bool IsExpressionStart3()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Dot:
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.Multiplication:
			return true;
		default:
			if (!IsCurrentToken((Parser.Teradata.TokenId)4) && !IsCurrentToken((Parser.Teradata.TokenId)11) && !IsCurrentTokenPair((Parser.Teradata.TokenId)212, (Parser.Teradata.TokenId)11) && !IsCurrentTokenPair((Parser.Teradata.TokenId)229, (Parser.Teradata.TokenId)11) && !IsPlainColumnName() && !IsSubqueryStart())
			{
				return IsTableIndexHead();
			}
			return true;
		}
	}

	/// <summary>
	/// Same token set and fallback order as IsExpressionStart3.
	/// </summary>
	private bool IsOperandStart3()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Dot:
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.Multiplication:
			return true;
		default:
			if (!IsCurrentToken((Parser.Teradata.TokenId)4) && !IsCurrentToken((Parser.Teradata.TokenId)11) && !IsCurrentTokenPair((Parser.Teradata.TokenId)212, (Parser.Teradata.TokenId)11) && !IsCurrentTokenPair((Parser.Teradata.TokenId)229, (Parser.Teradata.TokenId)11) && !IsPlainColumnName() && !IsSubqueryStart())
			{
				return IsTableIndexHead();
			}
			return true;
		}
	}

	private bool IsTimeKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Time;
	}

	private bool IsTimestampKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Timestamp;
	}

	/// <summary>
	/// Narrower than the name-start checks: Dot and Multiplication are not accepted, only
	/// identifiers, token kind 4 and plain column names. IsIdentifierName2, IsSimpleNameToken and
	/// IsQualifierName behave identically.
	/// </summary>
	private bool IsIdentifierToken()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
			return true;
		default:
			if (!IsCurrentToken((Parser.Teradata.TokenId)4))
			{
				return IsPlainColumnName();
			}
			return true;
		}
	}

	private bool IsFromOrToKeyword()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.From:
		case Parser.Teradata.TokenId.To:
			return true;
		default:
			return false;
		}
	}

	/// <summary>
	/// Like IsIdentifierToken, but the Old and New keywords also pass where a name is expected.
	/// </summary>
	private bool IsOldOrNewName()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.Old:
		case Parser.Teradata.TokenId.New:
			return true;
		default:
			if (!IsCurrentToken((Parser.Teradata.TokenId)4))
			{
				return IsPlainColumnName();
			}
			return true;
		}
	}

	/// <summary>
	/// Also true on a leading Minus or Plus, so a signed number such as -5 is accepted on its sign
	/// token alone. The check does not look past the sign to confirm that an integer follows.
	/// </summary>
	private bool IsIntegerLiteral()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.IntegerLiteral:
		case Parser.Teradata.TokenId.Minus:
		case Parser.Teradata.TokenId.Addition:
			return true;
		default:
			return false;
		}
	}

	private bool IsIdentifierName2()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
			return true;
		default:
			if (!IsCurrentToken((Parser.Teradata.TokenId)4))
			{
				return IsPlainColumnName();
			}
			return true;
		}
	}

	/// <summary>
	/// A Comma at the current position also yields true, alongside Constructor, Instance and
	/// Method.
	/// </summary>
	private bool IsMethodModifier()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Comma:
		case Parser.Teradata.TokenId.Constructor:
		case Parser.Teradata.TokenId.Instance:
		case Parser.Teradata.TokenId.Method:
			return true;
		default:
			return false;
		}
	}

	private bool IsAliasName()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Dot:
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.Multiplication:
			return true;
		default:
			if (!IsCurrentToken((Parser.Teradata.TokenId)4))
			{
				return IsPlainColumnName();
			}
			return true;
		}
	}

	/// <summary>
	/// Both the Update and the Upd token kinds match.
	/// </summary>
	private bool IsUpdateKeyword()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Update:
		case Parser.Teradata.TokenId.Upd:
			return true;
		default:
			return false;
		}
	}

	/// <summary>
	/// Extends the name-start set (Dot, Identifier, QuotedIdentifier, Multiplication, token 4,
	/// plain column names) with keywords such as Drop, Profile, Temporary, Password and Spool.
	/// Those words can then be read as names at this position.
	/// </summary>
	private bool IsNonReservedName()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Dot:
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.Multiplication:
		case Parser.Teradata.TokenId.After:
		case Parser.Teradata.TokenId.Before:
		case Parser.Teradata.TokenId.Constraint:
		case Parser.Teradata.TokenId.Default:
		case Parser.Teradata.TokenId.Drop:
		case Parser.Teradata.TokenId.Dual:
		case Parser.Teradata.TokenId.Fallback:
		case Parser.Teradata.TokenId.Local:
		case Parser.Teradata.TokenId.No:
		case Parser.Teradata.TokenId.Not:
		case Parser.Teradata.TokenId.Profile:
		case Parser.Teradata.TokenId.Temporary:
		case Parser.Teradata.TokenId.Time:
		case Parser.Teradata.TokenId.Account:
		case Parser.Teradata.TokenId.Collation:
		case Parser.Teradata.TokenId.Dateform:
		case Parser.Teradata.TokenId.Ignore:
		case Parser.Teradata.TokenId.Password:
		case Parser.Teradata.TokenId.Perm:
		case Parser.Teradata.TokenId.Permanent:
		case Parser.Teradata.TokenId.Query_Band:
		case Parser.Teradata.TokenId.Spool:
		case Parser.Teradata.TokenId.Startup:
		case Parser.Teradata.TokenId.Transform:
			return true;
		default:
			if (!IsCurrentToken((Parser.Teradata.TokenId)4))
			{
				return IsPlainColumnName();
			}
			return true;
		}
	}

	private bool IsColumnNameStart()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Dot:
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.Multiplication:
			return true;
		default:
			if (!IsCurrentToken((Parser.Teradata.TokenId)4))
			{
				return IsPlainColumnName();
			}
			return true;
		}
	}

	private bool IsTableNameStart()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Dot:
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.Multiplication:
			return true;
		default:
			if (!IsCurrentToken((Parser.Teradata.TokenId)4))
			{
				return IsPlainColumnName();
			}
			return true;
		}
	}

	private bool IsSimpleNameToken()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
			return true;
		default:
			if (!IsCurrentToken((Parser.Teradata.TokenId)4))
			{
				return IsPlainColumnName();
			}
			return true;
		}
	}

	private bool IsQualifierName()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
			return true;
		default:
			if (!IsCurrentToken((Parser.Teradata.TokenId)4))
			{
				return IsPlainColumnName();
			}
			return true;
		}
	}

	private bool IsWhereKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Where;
	}

	/// <summary>
	/// Accepts identifiers, literals, signs, parentheses and value keywords. It differs from
	/// IsScalarStart only in also accepting Current and Unbounded.
	/// </summary>
	private bool IsValueStart2()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Dot:
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.OpenParen:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.StringLiteral:
		case Parser.Teradata.TokenId.Addition:
		case Parser.Teradata.TokenId.IntegerLiteral:
		case Parser.Teradata.TokenId.Multiplication:
		case Parser.Teradata.TokenId.RealLiteral:
		case Parser.Teradata.TokenId.Subtraction:
		case Parser.Teradata.TokenId.Begin:
		case Parser.Teradata.TokenId.Case:
		case Parser.Teradata.TokenId.Date:
		case Parser.Teradata.TokenId.Default:
		case Parser.Teradata.TokenId.End:
		case Parser.Teradata.TokenId.Interval:
		case Parser.Teradata.TokenId.Not:
		case Parser.Teradata.TokenId.Null:
		case Parser.Teradata.TokenId.Period:
		case Parser.Teradata.TokenId.Prior:
		case Parser.Teradata.TokenId.Time:
		case Parser.Teradata.TokenId.Timestamp:
		case Parser.Teradata.TokenId.Current:
		case Parser.Teradata.TokenId.Exists:
		case Parser.Teradata.TokenId.Extract:
		case Parser.Teradata.TokenId.Unbounded:
		case Parser.Teradata.TokenId.New:
			return true;
		default:
			// Fallback order is token 66, token 4, a plain column name and a select item start.
			// IsSubqueryStart decides the result only when all of those fail.
			if (!IsCurrentToken((Parser.Teradata.TokenId)66) && !IsCurrentToken((Parser.Teradata.TokenId)4) && !IsPlainColumnName() && !IsSelectItemStart())
			{
				return IsSubqueryStart();
			}
			return true;
		}
	}

	/// <summary>
	/// Same as IsValueStart2 minus Current and Unbounded. For a current token of Unbounded this
	/// returns false unless one of the fallback checks accepts it.
	/// </summary>
	private bool IsScalarStart()
	{
		switch (PeekTokenKind())
		{
		case Parser.Teradata.TokenId.Dot:
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.OpenParen:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.StringLiteral:
		case Parser.Teradata.TokenId.Addition:
		case Parser.Teradata.TokenId.IntegerLiteral:
		case Parser.Teradata.TokenId.Multiplication:
		case Parser.Teradata.TokenId.RealLiteral:
		case Parser.Teradata.TokenId.Subtraction:
		case Parser.Teradata.TokenId.Begin:
		case Parser.Teradata.TokenId.Case:
		case Parser.Teradata.TokenId.Date:
		case Parser.Teradata.TokenId.Default:
		case Parser.Teradata.TokenId.End:
		case Parser.Teradata.TokenId.Interval:
		case Parser.Teradata.TokenId.Not:
		case Parser.Teradata.TokenId.Null:
		case Parser.Teradata.TokenId.Period:
		case Parser.Teradata.TokenId.Prior:
		case Parser.Teradata.TokenId.Time:
		case Parser.Teradata.TokenId.Timestamp:
		case Parser.Teradata.TokenId.Exists:
		case Parser.Teradata.TokenId.Extract:
		case Parser.Teradata.TokenId.New:
			return true;
		default:
			if (!IsCurrentToken((Parser.Teradata.TokenId)66) && !IsCurrentToken((Parser.Teradata.TokenId)4) && !IsPlainColumnName() && !IsSelectItemStart())
			{
				return IsSubqueryStart();
			}
			return true;
		}
	}

	private bool IsOpenParen2()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.OpenParen;
	}
}
