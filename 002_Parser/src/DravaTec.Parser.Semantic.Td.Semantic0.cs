internal sealed partial class TeradataSemanticParser : Parser.Base.BaseSemantic
{
	/// <summary>
	/// Returns true when the current token can begin a column attribute. Kinds in the switch answer
	/// true at once. Every other kind goes through the compound test below, which either answers
	/// true or passes the decision to IsFormatClauseStart.
	/// </summary>
	private bool IsColumnAttributeStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
		{
		case Parser.Teradata.TokenId.Casespecific:
		case Parser.Teradata.TokenId.Character:
		case Parser.Teradata.TokenId.Compress:
		case Parser.Teradata.TokenId.Default:
		case Parser.Teradata.TokenId.Format:
		case Parser.Teradata.TokenId.Generated:
		case Parser.Teradata.TokenId.Named:
		case Parser.Teradata.TokenId.Not:
		case Parser.Teradata.TokenId.Null:
		case Parser.Teradata.TokenId.Title:
		case Parser.Teradata.TokenId.Uppercase:
		case Parser.Teradata.TokenId.With:
		case Parser.Teradata.TokenId.Collate:
		case Parser.Teradata.TokenId.Cs:
		case Parser.Teradata.TokenId.Uc:
			return true;
		}
		// This reads as an exclusion list: the block runs only when none of the special cases
		// hold, and then IsFormatClauseStart decides. Primary, Unique, Lock, Check or References
		// yield true when IsConstraintDefinitionStart is false. Constraint yields true when
		// IsTemporalAsClause holds. Auto, the pairs No Auto and No Compress, and
		// IsCharacterLengthStart also yield true. Example: a Lock token with
		// IsConstraintDefinitionStart false makes the first group false, so the method returns
		// true. An Identifier that meets none of these cases reaches IsFormatClauseStart.
		if ((IsConstraintDefinitionStart() || (!IsCurrentToken(Parser.Teradata.TokenId.Primary) && !IsCurrentToken(Parser.Teradata.TokenId.Unique) && !IsCurrentToken(Parser.Teradata.TokenId.Lock) && !IsCurrentToken(Parser.Teradata.TokenId.Check) && !IsCurrentToken(Parser.Teradata.TokenId.References)))
			&& !(IsCurrentToken(Parser.Teradata.TokenId.Constraint) && IsTemporalAsClause())
			&& !IsCurrentToken(Parser.Teradata.TokenId.Auto)
			&& !IsCurrentTokenPair(Parser.Teradata.TokenId.No, Parser.Teradata.TokenId.Auto)
			&& !IsCurrentTokenPair(Parser.Teradata.TokenId.No, Parser.Teradata.TokenId.Compress)
			&& !IsCharacterLengthStart())
		{
			// This line is reached only for tokens outside the switch that match none of the
			// special cases, so the answer rests entirely on IsFormatClauseStart.
			return IsFormatClauseStart();
		}
		return true;
	}

	/// <summary>
	/// Accepts Identifier, QuotedIdentifier, Column and Row directly, then Volatile or anything
	/// IsPlainColumnName accepts. Column and Row are what set it apart from IsIdentifierName.
	/// </summary>
	private bool IsNameOrNonReservedStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
		{
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.Column:
		case Parser.Teradata.TokenId.Row:
			return true;
		}
		return IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsPlainColumnName();
	}

	/// <summary>
	/// The same four-way test (Identifier, QuotedIdentifier, Volatile, IsPlainColumnName) is
	/// written out separately in IsIdentifierOrAlias, IsIdentifierOrTableName,
	/// IsIdentifierOrColumnName and IsIdentifierOrLabel, so changing one leaves the others as they
	/// are.
	/// </summary>
	private bool IsIdentifierName()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		return kind == Parser.Teradata.TokenId.Identifier || kind == Parser.Teradata.TokenId.QuotedIdentifier || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsPlainColumnName();
	}

	/// <summary>
	/// Returns true only for the listed kinds, which cover the full keywords, the short forms Del,
	/// Ins, Sel, Upd and Exec, and OpenParen. Any other token, an identifier included, gives false,
	/// because no IsCurrentToken fallback is consulted.
	/// </summary>
	private bool IsStatementStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
		{
		case Parser.Teradata.TokenId.OpenParen:
		case Parser.Teradata.TokenId.Abort:
		case Parser.Teradata.TokenId.Alter:
		case Parser.Teradata.TokenId.Begin:
		case Parser.Teradata.TokenId.Call:
		case Parser.Teradata.TokenId.Checkpoint:
		case Parser.Teradata.TokenId.Collect:
		case Parser.Teradata.TokenId.Comment:
		case Parser.Teradata.TokenId.Commit:
		case Parser.Teradata.TokenId.Create:
		case Parser.Teradata.TokenId.Database:
		case Parser.Teradata.TokenId.Delete:
		case Parser.Teradata.TokenId.Drop:
		case Parser.Teradata.TokenId.End:
		case Parser.Teradata.TokenId.Explain:
		case Parser.Teradata.TokenId.Flush:
		case Parser.Teradata.TokenId.Give:
		case Parser.Teradata.TokenId.Grant:
		case Parser.Teradata.TokenId.Help:
		case Parser.Teradata.TokenId.Initiate:
		case Parser.Teradata.TokenId.Insert:
		case Parser.Teradata.TokenId.Locking:
		case Parser.Teradata.TokenId.Logging:
		case Parser.Teradata.TokenId.Merge:
		case Parser.Teradata.TokenId.Modify:
		case Parser.Teradata.TokenId.Rename:
		case Parser.Teradata.TokenId.Replace:
		case Parser.Teradata.TokenId.Revoke:
		case Parser.Teradata.TokenId.Rollback:
		case Parser.Teradata.TokenId.Select:
		case Parser.Teradata.TokenId.Set:
		case Parser.Teradata.TokenId.Show:
		case Parser.Teradata.TokenId.Update:
		case Parser.Teradata.TokenId.Using:
		case Parser.Teradata.TokenId.With:
		case Parser.Teradata.TokenId.Del:
		case Parser.Teradata.TokenId.Exec:
		case Parser.Teradata.TokenId.Execute:
		case Parser.Teradata.TokenId.Ins:
		case Parser.Teradata.TokenId.Prepare:
		case Parser.Teradata.TokenId.Restart:
		case Parser.Teradata.TokenId.Sel:
		case Parser.Teradata.TokenId.Upd:
			return true;
		}
		return false;
	}

	/// <summary>
	/// True for a Begin token; for any other kind the answer comes from IsAssignmentStart.
	/// </summary>
	private bool IsBlockStart()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Begin || IsAssignmentStart();
	}

	/// <summary>
	/// Comma, Delete, Insert, Select, Update, Not, Null and Values count. The short forms Del, Ins,
	/// Sel and Upd are not listed here, unlike in IsStatementStart, so they give false.
	/// </summary>
	private bool IsInsertSourceStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
		{
		case Parser.Teradata.TokenId.Comma:
		case Parser.Teradata.TokenId.Delete:
		case Parser.Teradata.TokenId.Insert:
		case Parser.Teradata.TokenId.Not:
		case Parser.Teradata.TokenId.Null:
		case Parser.Teradata.TokenId.Select:
		case Parser.Teradata.TokenId.Update:
		case Parser.Teradata.TokenId.Values:
			return true;
		}
		return false;
	}

	/// <summary>
	/// This is the same test as IsIdentifierName.
	/// </summary>
	private bool IsIdentifierOrAlias()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		return kind == Parser.Teradata.TokenId.Identifier || kind == Parser.Teradata.TokenId.QuotedIdentifier || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsPlainColumnName();
	}

	/// <summary>
	/// This is the broadest of the expression-start checks. The switch covers names, literals,
	/// OpenParen, Addition and Subtraction for a leading sign, Multiplication for a bare star, Dot,
	/// and keyword-led forms such as Case, Interval, Exists and New. Among the expression variants
	/// in this class, only this one also accepts Isolated in its fallback.
	/// </summary>
	private bool IsExpressionStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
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
		}
		// Kinds outside the switch still count when they are Some, Volatile or Isolated, or when
		// IsPlainColumnName, IsSelectItemStart or IsSubqueryStart accepts them. The calls run left
		// to right and stop at the first true.
		return IsCurrentToken(Parser.Teradata.TokenId.Some) || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsCurrentToken(Parser.Teradata.TokenId.Isolated) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart();
	}

	private bool IsCreateKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Create;
	}

	private bool IsAuthorizationKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Authorization;
	}

	private bool IsCastKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Cast;
	}

	private bool IsConstraintKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Constraint;
	}

	private bool IsErrorKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Error;
	}

	/// <summary>
	/// Unlike the single-kind checks around it, this passes the Time and Stamp kinds to
	/// IsCurrentTokenPair, so the result depends on a pair of tokens rather than one.
	/// </summary>
	private bool IsCompoundKeywordPair()
	{
		return IsCurrentTokenPair(Parser.Teradata.TokenId.Time, Parser.Teradata.TokenId.Stamp);
	}

	private bool IsFunctionKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Function;
	}

	private bool IsGlopKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Glop;
	}

	/// <summary>
	/// Any of Hash, Index, Join or Unique answers true. There is no fallback, so every other kind
	/// gives false.
	/// </summary>
	private bool IsIndexTypeKeyword()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
		{
		case Parser.Teradata.TokenId.Hash:
		case Parser.Teradata.TokenId.Index:
		case Parser.Teradata.TokenId.Join:
		case Parser.Teradata.TokenId.Unique:
			return true;
		}
		return false;
	}

	private bool IsMacroKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Macro;
	}

	private bool IsMapKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Map;
	}

	/// <summary>
	/// Constructor, Instance, Method or Specific answers true; any other kind gives false.
	/// </summary>
	private bool IsMethodKindKeyword()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
		{
		case Parser.Teradata.TokenId.Constructor:
		case Parser.Teradata.TokenId.Instance:
		case Parser.Teradata.TokenId.Method:
		case Parser.Teradata.TokenId.Specific:
			return true;
		}
		return false;
	}

	private bool IsOrderingKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Ordering;
	}

	private bool IsProcedureKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Procedure;
	}

	private bool IsIdentifierOrTableName()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		return kind == Parser.Teradata.TokenId.Identifier || kind == Parser.Teradata.TokenId.QuotedIdentifier || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsPlainColumnName();
	}

	/// <summary>
	/// Set appears both here and in IsStatementStart, so a Set token satisfies both tests. Volatile
	/// likewise passes this check and, through IsCurrentToken, the name checks.
	/// </summary>
	private bool IsTableKindKeyword()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
		{
		case Parser.Teradata.TokenId.Foreign:
		case Parser.Teradata.TokenId.Global:
		case Parser.Teradata.TokenId.Multiset:
		case Parser.Teradata.TokenId.Set:
		case Parser.Teradata.TokenId.Table:
		case Parser.Teradata.TokenId.Volatile:
		case Parser.Teradata.TokenId.Ct:
		case Parser.Teradata.TokenId.Trace:
			return true;
		}
		return false;
	}

	private bool IsTransformKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Transform;
	}

	private bool IsTriggerKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Trigger;
	}

	private bool IsTypeKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Type;
	}

	/// <summary>
	/// Database, Profile, Role and User answer true from the switch. For any other kind the result
	/// is left to IsCurrentToken with User.
	/// </summary>
	private bool IsPrincipalKeyword()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
		{
		case Parser.Teradata.TokenId.Database:
		case Parser.Teradata.TokenId.Profile:
		case Parser.Teradata.TokenId.Role:
		case Parser.Teradata.TokenId.User:
			return true;
		}
		return IsCurrentToken(Parser.Teradata.TokenId.User);
	}

	/// <summary>
	/// Recursive or View is compared directly, with no IsCurrentToken fallback.
	/// </summary>
	private bool IsViewKindKeyword()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		return kind == Parser.Teradata.TokenId.Recursive || kind == Parser.Teradata.TokenId.View;
	}

	private bool IsZoneKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Zone;
	}

	/// <summary>
	/// Built-in type keywords answer true from the switch. For other tokens, see the fallback on
	/// the return line below.
	/// </summary>
	private bool IsDataTypeStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
		{
		case Parser.Teradata.TokenId.Bigint:
		case Parser.Teradata.TokenId.Binary:
		case Parser.Teradata.TokenId.Blob:
		case Parser.Teradata.TokenId.Byte:
		case Parser.Teradata.TokenId.Byteint:
		case Parser.Teradata.TokenId.Char:
		case Parser.Teradata.TokenId.Character:
		case Parser.Teradata.TokenId.Clob:
		case Parser.Teradata.TokenId.Date:
		case Parser.Teradata.TokenId.Dec:
		case Parser.Teradata.TokenId.Decimal:
		case Parser.Teradata.TokenId.Double:
		case Parser.Teradata.TokenId.Float:
		case Parser.Teradata.TokenId.Graphic:
		case Parser.Teradata.TokenId.Integer:
		case Parser.Teradata.TokenId.Interval:
		case Parser.Teradata.TokenId.Json:
		case Parser.Teradata.TokenId.Long:
		case Parser.Teradata.TokenId.Number:
		case Parser.Teradata.TokenId.Numeric:
		case Parser.Teradata.TokenId.Period:
		case Parser.Teradata.TokenId.Real:
		case Parser.Teradata.TokenId.Smallint:
		case Parser.Teradata.TokenId.Time:
		case Parser.Teradata.TokenId.Timestamp:
		case Parser.Teradata.TokenId.Varbyte:
		case Parser.Teradata.TokenId.Varchar:
		case Parser.Teradata.TokenId.Vargraphic:
		case Parser.Teradata.TokenId.Xml:
		case Parser.Teradata.TokenId.Xmltype:
		case Parser.Teradata.TokenId.Int:
		case Parser.Teradata.TokenId.Mbr:
		case Parser.Teradata.TokenId.Dataset:
		case Parser.Teradata.TokenId.St_Geography:
		case Parser.Teradata.TokenId.St_Geometry:
			return true;
		}
		// The fallback accepts a name token (Identifier, QuotedIdentifier, or one
		// IsPlainColumnName accepts) as a type name only when IsColumnAttribute rejects it and it
		// is not Precision. Example: an Identifier that IsColumnAttribute accepts gives false, and
		// so does a Precision token, even when IsPlainColumnName accepts it.
		return (IsCurrentToken(Parser.Teradata.TokenId.Identifier) || IsCurrentToken(Parser.Teradata.TokenId.QuotedIdentifier) || IsPlainColumnName()) && !IsColumnAttribute() && !IsCurrentToken(Parser.Teradata.TokenId.Precision);
	}

	private bool IsDateKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Date;
	}

	/// <summary>
	/// IsDeclareKeyword, IsDeclareBlockStart, IsDeclareOptionStart and IsDeclareStatementStart2 all
	/// make this same single comparison with Declare.
	/// </summary>
	private bool IsDeclareKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Declare;
	}

	private bool IsDeclareBlockStart()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Declare;
	}

	private bool IsDeclareOptionStart()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Declare;
	}

	private bool IsDeclareStatementStart2()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Declare;
	}

	private bool IsDefaultKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Default;
	}

	/// <summary>
	/// Accepts both Delete and its short form Del, the same pair IsStatementStart lists.
	/// </summary>
	private bool IsDeleteKeyword()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		return kind == Parser.Teradata.TokenId.Delete || kind == Parser.Teradata.TokenId.Del;
	}

	private bool IsDropKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Drop;
	}

	private bool IsElseIfKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Elseif;
	}

	/// <summary>
	/// Only the full Execute kind counts here; Exec, which IsStatementStart accepts, gives false.
	/// </summary>
	private bool IsExecuteKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Execute;
	}

	private bool IsExistsKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Exists;
	}

	private bool IsExpandKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Expand;
	}

	private bool IsExplainKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Explain;
	}

	/// <summary>
	/// This has the same switch as IsExpressionStart, but the fallback omits Isolated. An Isolated
	/// token outside the switch therefore gives false here and true there. IsSimpleExpressionStart
	/// repeats this exact test.
	/// </summary>
	private bool IsExpressionOperandStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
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
		}
		return IsCurrentToken(Parser.Teradata.TokenId.Some) || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart();
	}

	/// <summary>
	/// This is narrower than IsExpressionOperandStart. Addition, Subtraction, Not and Prior are
	/// left out of the switch, so a leading sign, Not or Prior reaches only the fallback and counts
	/// only if one of those helper checks accepts it.
	/// </summary>
	private bool IsOperandStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
		{
		case Parser.Teradata.TokenId.Dot:
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.OpenParen:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.StringLiteral:
		case Parser.Teradata.TokenId.IntegerLiteral:
		case Parser.Teradata.TokenId.Multiplication:
		case Parser.Teradata.TokenId.RealLiteral:
		case Parser.Teradata.TokenId.Begin:
		case Parser.Teradata.TokenId.Case:
		case Parser.Teradata.TokenId.Date:
		case Parser.Teradata.TokenId.Default:
		case Parser.Teradata.TokenId.End:
		case Parser.Teradata.TokenId.Interval:
		case Parser.Teradata.TokenId.Null:
		case Parser.Teradata.TokenId.Period:
		case Parser.Teradata.TokenId.Time:
		case Parser.Teradata.TokenId.Timestamp:
		case Parser.Teradata.TokenId.Exists:
		case Parser.Teradata.TokenId.Extract:
		case Parser.Teradata.TokenId.New:
			return true;
		}
		return IsCurrentToken(Parser.Teradata.TokenId.Some) || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart();
	}

	private bool IsExtractKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Extract;
	}

	private bool IsFetchKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Fetch;
	}

	private bool IsForeignKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Foreign;
	}

	/// <summary>
	/// This is the same test as IsIdentifierName.
	/// </summary>
	private bool IsIdentifierOrColumnName()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		return kind == Parser.Teradata.TokenId.Identifier || kind == Parser.Teradata.TokenId.QuotedIdentifier || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsPlainColumnName();
	}

	/// <summary>
	/// Accepts name tokens plus Dot and Multiplication, so a leading dot or a bare star counts.
	/// IsWildcardOrIdentifier and IsStarOrIdentifierStart repeat this exact test.
	/// </summary>
	private bool IsWildcardOrNameStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		return kind == Parser.Teradata.TokenId.Dot || kind == Parser.Teradata.TokenId.Identifier || kind == Parser.Teradata.TokenId.QuotedIdentifier || kind == Parser.Teradata.TokenId.Multiplication || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsPlainColumnName();
	}

	private bool IsWildcardOrIdentifier()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		return kind == Parser.Teradata.TokenId.Dot || kind == Parser.Teradata.TokenId.Identifier || kind == Parser.Teradata.TokenId.QuotedIdentifier || kind == Parser.Teradata.TokenId.Multiplication || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsPlainColumnName();
	}

	/// <summary>
	/// Besides names, Dot and Multiplication, the switch accepts For, Using, External, Map and
	/// Server. The fallback adds Verbose, Volatile and IsPlainColumnName.
	/// </summary>
	private bool IsTableReferenceStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
		{
		case Parser.Teradata.TokenId.Dot:
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.Multiplication:
		case Parser.Teradata.TokenId.For:
		case Parser.Teradata.TokenId.Using:
		case Parser.Teradata.TokenId.External:
		case Parser.Teradata.TokenId.Map:
		case Parser.Teradata.TokenId.Server:
			return true;
		}
		return IsCurrentToken(Parser.Teradata.TokenId.Verbose) || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsPlainColumnName();
	}

	/// <summary>
	/// This has the same switch as IsDataTypeStart with Locator added, and the same first fallback.
	/// A second fallback then gives Identifier and QuotedIdentifier tokens another chance after the
	/// first has rejected them.
	/// </summary>
	private bool IsTypeSpecifierStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
		{
		case Parser.Teradata.TokenId.Bigint:
		case Parser.Teradata.TokenId.Binary:
		case Parser.Teradata.TokenId.Blob:
		case Parser.Teradata.TokenId.Byte:
		case Parser.Teradata.TokenId.Byteint:
		case Parser.Teradata.TokenId.Char:
		case Parser.Teradata.TokenId.Character:
		case Parser.Teradata.TokenId.Clob:
		case Parser.Teradata.TokenId.Date:
		case Parser.Teradata.TokenId.Dec:
		case Parser.Teradata.TokenId.Decimal:
		case Parser.Teradata.TokenId.Double:
		case Parser.Teradata.TokenId.Float:
		case Parser.Teradata.TokenId.Graphic:
		case Parser.Teradata.TokenId.Integer:
		case Parser.Teradata.TokenId.Interval:
		case Parser.Teradata.TokenId.Json:
		case Parser.Teradata.TokenId.Long:
		case Parser.Teradata.TokenId.Number:
		case Parser.Teradata.TokenId.Numeric:
		case Parser.Teradata.TokenId.Period:
		case Parser.Teradata.TokenId.Real:
		case Parser.Teradata.TokenId.Smallint:
		case Parser.Teradata.TokenId.Time:
		case Parser.Teradata.TokenId.Timestamp:
		case Parser.Teradata.TokenId.Varbyte:
		case Parser.Teradata.TokenId.Varchar:
		case Parser.Teradata.TokenId.Vargraphic:
		case Parser.Teradata.TokenId.Xml:
		case Parser.Teradata.TokenId.Xmltype:
		case Parser.Teradata.TokenId.Int:
		case Parser.Teradata.TokenId.Mbr:
		case Parser.Teradata.TokenId.Dataset:
		case Parser.Teradata.TokenId.Locator:
		case Parser.Teradata.TokenId.St_Geography:
		case Parser.Teradata.TokenId.St_Geometry:
			return true;
		}
		if ((IsCurrentToken(Parser.Teradata.TokenId.Identifier) || IsCurrentToken(Parser.Teradata.TokenId.QuotedIdentifier) || IsPlainColumnName()) && !IsColumnAttribute() && !IsCurrentToken(Parser.Teradata.TokenId.Precision))
		{
			return true;
		}
		// This is reached when the first fallback failed, for example for an Identifier that
		// IsColumnAttribute accepts. Such a token still counts unless IsCurrentTokenPair matches
		// its kind paired with Comma or CloseParen. An Identifier paired with Comma gives false,
		// while one paired with any other kind gives true.
		if (IsCurrentToken(Parser.Teradata.TokenId.Identifier) || IsCurrentToken(Parser.Teradata.TokenId.QuotedIdentifier))
		{
			return !IsCurrentTokenPair(Parser.Teradata.TokenId.Identifier, Parser.Teradata.TokenId.Comma) && !IsCurrentTokenPair(Parser.Teradata.TokenId.Identifier, Parser.Teradata.TokenId.CloseParen) && !IsCurrentTokenPair(Parser.Teradata.TokenId.QuotedIdentifier, Parser.Teradata.TokenId.Comma) && !IsCurrentTokenPair(Parser.Teradata.TokenId.QuotedIdentifier, Parser.Teradata.TokenId.CloseParen);
		}
		return false;
	}

	/// <summary>
	/// Accepts names, Dot and Multiplication for object names, plus All and privilege keywords such
	/// as Select, Insert, Execute and Dump. Execute is listed but Exec is not.
	/// </summary>
	private bool IsPrivilegeObjectStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
		{
		case Parser.Teradata.TokenId.Dot:
		case Parser.Teradata.TokenId.Identifier:
		case Parser.Teradata.TokenId.QuotedIdentifier:
		case Parser.Teradata.TokenId.Multiplication:
		case Parser.Teradata.TokenId.All:
		case Parser.Teradata.TokenId.Alter:
		case Parser.Teradata.TokenId.Checkpoint:
		case Parser.Teradata.TokenId.Create:
		case Parser.Teradata.TokenId.Delete:
		case Parser.Teradata.TokenId.Drop:
		case Parser.Teradata.TokenId.Index:
		case Parser.Teradata.TokenId.Insert:
		case Parser.Teradata.TokenId.References:
		case Parser.Teradata.TokenId.Select:
		case Parser.Teradata.TokenId.Update:
		case Parser.Teradata.TokenId.Execute:
		case Parser.Teradata.TokenId.Dump:
			return true;
		}
		return IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsPlainColumnName();
	}

	private bool IsGroupKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Group;
	}

	/// <summary>
	/// Uses the same switch as IsExpressionOperandStart plus Rollup, Cube and Grouping, with the
	/// same fallback, which leaves out Isolated.
	/// </summary>
	private bool IsGroupByElementStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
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
		case Parser.Teradata.TokenId.Rollup:
		case Parser.Teradata.TokenId.Cube:
		case Parser.Teradata.TokenId.Grouping:
		case Parser.Teradata.TokenId.New:
			return true;
		}
		return IsCurrentToken(Parser.Teradata.TokenId.Some) || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart();
	}

	/// <summary>
	/// This is the same test as IsExpressionOperandStart, kind for kind and call for call.
	/// </summary>
	private bool IsSimpleExpressionStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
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
		}
		return IsCurrentToken(Parser.Teradata.TokenId.Some) || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart();
	}

	/// <summary>
	/// This is the usual name test widened by Request, Work, Multisession and Session, each checked
	/// through IsCurrentToken before IsPlainColumnName.
	/// </summary>
	private bool IsExtendedIdentifierStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		return kind == Parser.Teradata.TokenId.Identifier || kind == Parser.Teradata.TokenId.QuotedIdentifier || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsCurrentToken(Parser.Teradata.TokenId.Request) || IsCurrentToken(Parser.Teradata.TokenId.Work) || IsCurrentToken(Parser.Teradata.TokenId.Multisession) || IsCurrentToken(Parser.Teradata.TokenId.Session) || IsPlainColumnName();
	}

	private bool IsHelpKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Help;
	}

	private bool IsIdentifierOrLabel()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		return kind == Parser.Teradata.TokenId.Identifier || kind == Parser.Teradata.TokenId.QuotedIdentifier || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsPlainColumnName();
	}

	private bool IsStarOrIdentifierStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		return kind == Parser.Teradata.TokenId.Dot || kind == Parser.Teradata.TokenId.Identifier || kind == Parser.Teradata.TokenId.QuotedIdentifier || kind == Parser.Teradata.TokenId.Multiplication || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsPlainColumnName();
	}

	private bool IsInitiateKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Initiate;
	}

	/// <summary>
	/// Accepts Insert and its short form Ins, the same pair IsStatementStart lists.
	/// </summary>
	private bool IsInsertKeyword()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		return kind == Parser.Teradata.TokenId.Insert || kind == Parser.Teradata.TokenId.Ins;
	}

	/// <summary>
	/// Uses the same switch as IsExpressionOperandStart. The fallback adds IsQualifiedNameStart,
	/// tried after Some and Volatile and before IsPlainColumnName.
	/// </summary>
	private bool IsValueExpressionStart()
	{
		Parser.Teradata.TokenId kind = PeekTokenKind();
		switch (kind)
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
		}
		return IsCurrentToken(Parser.Teradata.TokenId.Some) || IsCurrentToken(Parser.Teradata.TokenId.Volatile) || IsQualifiedNameStart() || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart();
	}

	/// <summary>
	/// True only when the current kind is IntegerLiteral; real and string literals give false.
	/// </summary>
	private bool IsIntegerLiteralToken()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.IntegerLiteral;
	}

	/// <summary>
	/// True only for Interval. IsDataTypeStart and the expression-start checks also accept this
	/// kind, so an Interval token passes those tests too.
	/// </summary>
	private bool IsIntervalKeyword()
	{
		return PeekTokenKind() == Parser.Teradata.TokenId.Interval;
	}
}
