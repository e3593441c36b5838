/*
 * Parses a group of DDL and procedural statements, clauses and expressions for the dialect into
 * syntax nodes by recursive descent over one shared token cursor. Each method builds its node from
 * the lookahead token's text range, steps through the keywords it expects, fills child slots by
 * calling the other parse methods, and on success sets the node's end offset from Token and
 * returns true. Any failed step returns false at once, which leaves a partly filled node in the
 * out parameter. Most statement and clause methods skip their first token with an unconditional
 * Advance, so they rely on the caller having already matched that keyword. Optional expressions
 * are gated on one test: a token-table lookup, EXISTS followed by an open parenthesis, a
 * non-reserved word, or a type start.
 */
using System;
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

internal sealed partial class Db2SemanticParser : BaseSemantic
{
	/// <summary>
	/// Parses an optional WITH followed by a required DEFAULT and an optional additive expression.
	/// The node is created before WITH is skipped, so its range starts at WITH when WITH is
	/// present. When no expression follows, the clause still succeeds with a null Operand. For
	/// example, WITH DEFAULT 0 stores 0 as Operand, while DEFAULT followed by a comma stores
	/// nothing.
	/// </summary>
	private bool ParseConditionClause(out ExpressionHolder node)
	{
		node = new ExpressionHolder(LookAheadToken.TextRange);
		if (CurrentTokenId() == TokenId.With)
		{
			Advance();
		}
		if (!ConsumeToken(TokenId.Default))
		{
			return false;
		}
		// A nonzero entry at the lookahead token's id admits the token as the start of an operand.
		// The other three tests catch starts that the table does not cover.
		ReadOnlySpan<byte> firstTokens = FirstTokenBitsD;
		if (firstTokens[(int)LookAheadToken.Id] != 0 || LookAheadSequence(new TokenId[]
		{
			TokenId.Exists,
			TokenId.OpenParen
		}) || IsNonReservedWord() || IsTypeStart())
		{
			Expression operand;
			if (!ParseAdditiveExpression(out operand))
			{
				return false;
			}
			node.Operand = operand;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the opening token, parses a query specification, and requires a closing parenthesis.
	/// After that come an optional correlation name and an optional parenthesized column list,
	/// which needs at least one identifier when the parenthesis is present. If the token after the
	/// parenthesis cannot begin a name, Target stays unset and the clause still succeeds.
	/// </summary>
	private bool ParseCorrelationClause(out ConstraintNode4 node)
	{
		node = new ConstraintNode4(LookAheadToken.TextRange);
		Advance();
		SelectBlockNode query;
		if (!ParseQuerySpecification(out query))
		{
			return false;
		}
		node.Reference = query;
		if (!ConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		ReadOnlySpan<byte> aliasTokens = CorrelationNameStartBits;
		if (aliasTokens[(int)LookAheadToken.Id] != 0)
		{
			// AS is accepted and dropped, so the tree looks the same with or without it.
			if (CurrentTokenId() == TokenId.As)
			{
				Advance();
			}
			IdentifierExpression target;
			if (!ParseName(out target))
			{
				return false;
			}
			node.Target = target;
			if (CurrentTokenId() == TokenId.OpenParen)
			{
				Advance();
				IdentifierExpression column;
				if (!ParseIdentifier(out column))
				{
					return false;
				}
				node.Columns.Add(column);
				while (CurrentTokenId() == TokenId.Comma)
				{
					Advance();
					IdentifierExpression nextColumn;
					if (!ParseIdentifier(out nextColumn))
					{
						return false;
					}
					node.Columns.Add(nextColumn);
				}
				if (!ConsumeToken(TokenId.CloseParen))
				{
					return false;
				}
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// The keyword after the statement's first token picks the describe kind, and each kind then
	/// reads one qualified name into FirstChild. A required INTO and a second qualified name follow
	/// in every case and are stored in SecondChild.
	/// </summary>
	private bool ParseDescribeStatement(out DescribeStatement node)
	{
		node = new DescribeStatement(LookAheadToken.TextRange);
		Advance();
		QualifiedName2 name;
		switch (CurrentTokenId())
		{
			case TokenId.Input:
			{
				Advance();
				node.SetDescribeKind(DescribeKind.Input);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.FirstChild = name;
				break;
			}
			case TokenId.Output:
			{
				Advance();
				node.SetDescribeKind(DescribeKind.Output);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.FirstChild = name;
				break;
			}
			case TokenId.Table:
			{
				Advance();
				node.SetDescribeKind(DescribeKind.Table);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.FirstChild = name;
				break;
			}
			case TokenId.Cursor:
			{
				Advance();
				node.SetDescribeKind(DescribeKind.Cursor);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.FirstChild = name;
				break;
			}
			case TokenId.Procedure:
			{
				Advance();
				node.SetDescribeKind(DescribeKind.Procedure);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.FirstChild = name;
				break;
			}
			default:
			{
				// A bare name with no kind keyword is recorded as the Output kind. The kind is set
				// only after the name parses, so on failure it stays unset. For example, DESCRIBE
				// s1 INTO d gives kind Output, FirstChild s1 and SecondChild d.
				if (!IsNonReservedWord())
				{
					return false;
				}
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.FirstChild = name;
				node.SetDescribeKind(DescribeKind.Output);
				break;
			}
		}
		if (!ConsumeToken(TokenId.Into))
		{
			return false;
		}
		QualifiedName2 target;
		if (!ParseQualifiedName(out target))
		{
			return false;
		}
		node.SecondChild = target;
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts three forms: ALL with an optional SQL, CURRENT, or a named connection. Any other
	/// token after the leading keyword fails, and nothing is required after the chosen form.
	/// </summary>
	private bool ParseDisconnectStatement(out DisconnectNode node)
	{
		node = new DisconnectNode(LookAheadToken.TextRange);
		Advance();
		switch (CurrentTokenId())
		{
			case TokenId.All:
			{
				Advance();
				node.SetKind(DisconnectKind.All);
				// SQL after ALL only sets a flag; the kind stays All either way.
				if (CurrentTokenId() == TokenId.Sql)
				{
					Advance();
					node.SetAll(true);
				}
				break;
			}
			case TokenId.Current:
			{
				Advance();
				node.SetKind(DisconnectKind.Current);
				break;
			}
			default:
			{
				if (!IsNonReservedWord())
				{
					return false;
				}
				QualifiedName2 connection;
				if (!ParseQualifiedName(out connection))
				{
					return false;
				}
				node.Connection = connection;
				node.SetKind(DisconnectKind.Connection);
				break;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// After the first token, BY is required, and then one of two forms follows. The first is a
	/// hash distribution: an optional HASH and a parenthesized identifier list. The second is a
	/// bare RANDOM or REPLICATION.
	/// </summary>
	private bool ParseDistributeClause(out DistributeByClause node)
	{
		node = new DistributeByClause(LookAheadToken.TextRange);
		Advance();
		if (!ConsumeToken(TokenId.By))
		{
			return false;
		}
		TokenId tokenId = CurrentTokenId();
		// An open parenthesis alone also counts as the hash form, so DISTRIBUTE BY (a, b) gets
		// type Hash with two items, exactly as DISTRIBUTE BY HASH (a, b) does.
		if (tokenId == TokenId.OpenParen || tokenId == TokenId.Hash)
		{
			if (CurrentTokenId() == TokenId.Hash)
			{
				Advance();
			}
			if (!ConsumeToken(TokenId.OpenParen))
			{
				return false;
			}
			node.SetDistributeByType(DistributeByType.Hash);
			IdentifierExpression item;
			if (!ParseIdentifier(out item))
			{
				return false;
			}
			node.Items.Add(item);
			while (CurrentTokenId() == TokenId.Comma)
			{
				Advance();
				IdentifierExpression nextItem;
				if (!ParseIdentifier(out nextItem))
				{
					return false;
				}
				node.Items.Add(nextItem);
			}
			if (!ConsumeToken(TokenId.CloseParen))
			{
				return false;
			}
		}
		else
		{
			tokenId = CurrentTokenId();
			if (tokenId == TokenId.Random)
			{
				Advance();
				node.SetDistributeByType(DistributeByType.Random);
			}
			else if (tokenId == TokenId.Replication)
			{
				Advance();
				node.SetDistributeByType(DistributeByType.Replication);
			}
			else
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Dispatches on the object keyword after the leading token. Most kinds set their
	/// DropObjectKind and then read one qualified name into PrimaryName. A few kinds take extra
	/// words, such as SPECIFIC FUNCTION, FUNCTION or TYPE MAPPING, and SECURITY LABEL COMPONENT or
	/// POLICY. Any unlisted keyword fails without a kind being set.
	/// </summary>
	private bool ParseDropStatement(out DropObjectStatement node)
	{
		node = new DropObjectStatement(LookAheadToken.TextRange);
		Advance();
		QualifiedName2 name;
		switch (CurrentTokenId())
		{
			case TokenId.Alias:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Alias);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Table:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Table);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.View:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.View);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Index:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Index);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Sequence:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Sequence);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				// A trailing RESTRICT is consumed and not recorded. Only the sequence, variable,
				// type and schema branches accept it.
				if (CurrentTokenId() == TokenId.Restrict)
				{
					Advance();
				}
				break;
			}
			case TokenId.Trigger:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Trigger);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Tablespace:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Tablespace);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Bufferpool:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Bufferpool);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Stogroup:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Stogroup);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Database:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Database);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Nickname:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Nickname);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Server:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Server);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Wrapper:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Wrapper);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Variable:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Variable);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				if (CurrentTokenId() == TokenId.Restrict)
				{
					Advance();
				}
				break;
			}
			case TokenId.Role:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Role);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Mask:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Mask);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Permission:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Permission);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Module:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Module);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Xsrobject:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Xsrobject);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			// SPECIFIC is valid only when FUNCTION follows it.
			case TokenId.Specific:
			{
				Advance();
				if (!ConsumeToken(TokenId.Function))
				{
					return false;
				}
				node.SetObjectKind(DropObjectKind.SpecificFunction);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				break;
			}
			case TokenId.Function:
			{
				Advance();
				// MAPPING after FUNCTION gives a function-mapping drop. Otherwise a name is
				// required, and a keyword that is not a non-reserved word fails.
				if (CurrentTokenId() == TokenId.Mapping)
				{
					Advance();
					node.SetObjectKind(DropObjectKind.FunctionMapping);
					if (!ParseQualifiedName(out name))
					{
						return false;
					}
					node.PrimaryName = name;
				}
				else if (IsNonReservedWord())
				{
					if (!ParseQualifiedName(out name))
					{
						return false;
					}
					node.PrimaryName = name;
					node.SetObjectKind(DropObjectKind.Function);
					// An optional signature follows the name: each data type inside the
					// parentheses goes into Extras. The list is read only when the first token can
					// start a data type, so empty parentheses are accepted with no Extras. For
					// example, f(INTEGER, CHAR) adds two entries.
					if (LookAheadIs2(TokenId.OpenParen))
					{
						Advance();
						ReadOnlySpan<byte> dataTypeTokens = DataTypeStartBits;
						if (dataTypeTokens[(int)LookAheadToken.Id] != 0)
						{
							DataTypeNode dataType;
							if (!ParseDataType(out dataType))
							{
								return false;
							}
							node.Extras.Add(dataType);
							while (CurrentTokenId() == TokenId.Comma)
							{
								Advance();
								DataTypeNode nextDataType;
								if (!ParseDataType(out nextDataType))
								{
									return false;
								}
								node.Extras.Add(nextDataType);
							}
						}
						if (!ConsumeToken(TokenId.CloseParen))
						{
							return false;
						}
					}
				}
				else
				{
					return false;
				}
				break;
			}
			case TokenId.Procedure:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Procedure);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				// Procedures take the same optional signature as functions. Here the name always
				// comes first, with no MAPPING check.
				if (LookAheadIs2(TokenId.OpenParen))
				{
					Advance();
					ReadOnlySpan<byte> dataTypeTokens = DataTypeStartBits;
					if (dataTypeTokens[(int)LookAheadToken.Id] != 0)
					{
						DataTypeNode dataType;
						if (!ParseDataType(out dataType))
						{
							return false;
						}
						node.Extras.Add(dataType);
						while (CurrentTokenId() == TokenId.Comma)
						{
							Advance();
							DataTypeNode nextDataType;
							if (!ParseDataType(out nextDataType))
							{
								return false;
							}
							node.Extras.Add(nextDataType);
						}
					}
					if (!ConsumeToken(TokenId.CloseParen))
					{
						return false;
					}
				}
				break;
			}
			case TokenId.Type:
			{
				Advance();
				// Mirrors the FUNCTION branch: TYPE MAPPING reads a mapping name, while a plain
				// type name may take a trailing RESTRICT.
				if (CurrentTokenId() == TokenId.Mapping)
				{
					Advance();
					node.SetObjectKind(DropObjectKind.TypeMapping);
					if (!ParseQualifiedName(out name))
					{
						return false;
					}
					node.PrimaryName = name;
				}
				else if (IsNonReservedWord())
				{
					if (!ParseQualifiedName(out name))
					{
						return false;
					}
					node.PrimaryName = name;
					node.SetObjectKind(DropObjectKind.Type);
					if (CurrentTokenId() == TokenId.Restrict)
					{
						Advance();
					}
				}
				else
				{
					return false;
				}
				break;
			}
			case TokenId.Security:
			{
				Advance();
				// Only LABEL and POLICY may follow SECURITY. A LABEL followed by COMPONENT names a
				// component; otherwise it must be followed by a label name.
				TokenId securityTokenId = CurrentTokenId();
				if (securityTokenId == TokenId.Label)
				{
					Advance();
					if (CurrentTokenId() == TokenId.Component)
					{
						Advance();
						node.SetObjectKind(DropObjectKind.SecurityLabelComponent);
						if (!ParseQualifiedName(out name))
						{
							return false;
						}
						node.PrimaryName = name;
					}
					else if (IsNonReservedWord())
					{
						if (!ParseQualifiedName(out name))
						{
							return false;
						}
						node.PrimaryName = name;
						node.SetObjectKind(DropObjectKind.SecurityLabel);
					}
					else
					{
						return false;
					}
				}
				else if (securityTokenId == TokenId.Policy)
				{
					Advance();
					node.SetObjectKind(DropObjectKind.SecurityPolicy);
					if (!ParseQualifiedName(out name))
					{
						return false;
					}
					node.PrimaryName = name;
				}
				else
				{
					return false;
				}
				break;
			}
			case TokenId.Schema:
			{
				Advance();
				node.SetObjectKind(DropObjectKind.Schema);
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				node.PrimaryName = name;
				if (CurrentTokenId() == TokenId.Restrict)
				{
					Advance();
				}
				break;
			}
			default:
				return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Maps one duration keyword to its DurationType; singular and plural forms stay distinct
	/// values, so YEAR and YEARS are not merged. An unknown token returns false before Advance is
	/// called, so no token is consumed on failure.
	/// </summary>
	private bool ParseDurationUnit(out IntervalNode2 node)
	{
		node = new IntervalNode2(LookAheadToken.TextRange);
		switch (CurrentTokenId())
		{
			case TokenId.Year:
				Advance();
				node.SetDuration(DurationType.Year);
				break;
			case TokenId.Years:
				Advance();
				node.SetDuration(DurationType.Years);
				break;
			case TokenId.Month:
				Advance();
				node.SetDuration(DurationType.Month);
				break;
			case TokenId.Months:
				Advance();
				node.SetDuration(DurationType.Months);
				break;
			case TokenId.Day:
				Advance();
				node.SetDuration(DurationType.Day);
				break;
			case TokenId.Days:
				Advance();
				node.SetDuration(DurationType.Days);
				break;
			case TokenId.Hour:
				Advance();
				node.SetDuration(DurationType.Hour);
				break;
			case TokenId.Hours:
				Advance();
				node.SetDuration(DurationType.Hours);
				break;
			case TokenId.Minute:
				Advance();
				node.SetDuration(DurationType.Minute);
				break;
			case TokenId.Minutes:
				Advance();
				node.SetDuration(DurationType.Minutes);
				break;
			case TokenId.Second:
				Advance();
				node.SetDuration(DurationType.Second);
				break;
			case TokenId.Seconds:
				Advance();
				node.SetDuration(DurationType.Seconds);
				break;
			case TokenId.Microsecond:
				Advance();
				node.SetDuration(DurationType.Microsecond);
				break;
			case TokenId.Microseconds:
				Advance();
				node.SetDuration(DurationType.Microseconds);
				break;
			default:
				return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the leading token, parses the condition with ParseOrExpression, and requires THEN. It
	/// then collects statements until ELSEIF, ELSE or END is next. That token is left unconsumed
	/// for the caller, and a branch with no statements is accepted.
	/// </summary>
	private bool ParseIfStatement(out ConditionalBlock2 node)
	{
		node = new ConditionalBlock2(LookAheadToken.TextRange);
		Advance();
		Expression condition;
		if (!ParseOrExpression(out condition))
		{
			return false;
		}
		node.Condition = condition;
		if (!ConsumeToken(TokenId.Then))
		{
			return false;
		}
		while (!LookAheadIn(new TokenId[]
		{
			TokenId.Elseif,
			TokenId.Else,
			TokenId.End
		}))
		{
			Statement statement;
			// One failing statement aborts the whole IF. Statements already added stay in the
			// partly built node.
			if (!ParseStatement(out statement))
			{
				return false;
			}
			node.Statements.Add(statement);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the leading token and an optional AT. It then reads either a parenthesized,
	/// comma-separated list of bounds or a single bound. It ends with an optional EXCLUSIVE or
	/// INCLUSIVE.
	/// </summary>
	private bool ParseRangeClause(out OptionsNode node)
	{
		node = new OptionsNode(LookAheadToken.TextRange);
		Advance();
		if (CurrentTokenId() == TokenId.At)
		{
			Advance();
		}
		if (CurrentTokenId() == TokenId.OpenParen)
		{
			Advance();
			EndingClauseItem bound;
			if (!ParseRangeBound(out bound))
			{
				return false;
			}
			node.Items.Add(bound);
			while (CurrentTokenId() == TokenId.Comma)
			{
				Advance();
				EndingClauseItem nextBound;
				if (!ParseRangeBound(out nextBound))
				{
					return false;
				}
				node.Items.Add(nextBound);
			}
			if (!ConsumeToken(TokenId.CloseParen))
			{
				return false;
			}
		}
		else
		{
			// This gate uses a different token table from the one ParseRangeBound checks for its
			// own expression case, so a token can pass one test and fail the other.
			ReadOnlySpan<byte> firstTokens = FirstTokenBitsB;
			if (firstTokens[(int)LookAheadToken.Id] != 0 || LookAheadSequence(new TokenId[]
			{
				TokenId.Exists,
				TokenId.OpenParen
			}) || IsNonReservedWord() || IsTypeStart())
			{
				EndingClauseItem bound;
				if (!ParseRangeBound(out bound))
				{
					return false;
				}
				node.Items.Add(bound);
			}
			else
			{
				return false;
			}
		}
		// EXCLUSIVE sets the second flag and INCLUSIVE sets the first; with neither, both flags
		// stay unset. For example, (MINVALUE, 5) EXCLUSIVE gives two items with the second flag
		// set.
		TokenId boundKind = CurrentTokenId();
		if (boundKind == TokenId.Exclusive)
		{
			Advance();
			node.SetSecondFlag(true);
		}
		else if (boundKind == TokenId.Inclusive)
		{
			Advance();
			node.SetFirstFlag(true);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// A bound is MAXVALUE, MINVALUE, or an additive expression, and the ending type records which
	/// of the three was read. A token that passes none of these tests fails without being consumed.
	/// </summary>
	private bool ParseRangeBound(out EndingClauseItem node)
	{
		node = new EndingClauseItem(LookAheadToken.TextRange);
		TokenId tokenId = CurrentTokenId();
		if (tokenId == TokenId.Maxvalue)
		{
			Advance();
			node.SetEndingType(EndingClauseItemType.MaxValue);
		}
		else if (tokenId == TokenId.Minvalue)
		{
			Advance();
			node.SetEndingType(EndingClauseItemType.MinValue);
		}
		else
		{
			ReadOnlySpan<byte> firstTokens = FirstTokenBitsD;
			if (firstTokens[(int)LookAheadToken.Id] != 0 || LookAheadSequence(new TokenId[]
			{
				TokenId.Exists,
				TokenId.OpenParen
			}) || IsNonReservedWord() || IsTypeStart())
			{
				Expression operand;
				if (!ParseAdditiveExpression(out operand))
				{
					return false;
				}
				node.Operand = operand;
				node.SetEndingType(EndingClauseItemType.Expression);
			}
			else
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Handles two forms after the leading token. The first is IMMEDIATE with an expression, which
	/// sets the IsOutput flag. The second is a statement name followed by USING, INTO and FOR
	/// clauses in any order and any number.
	/// </summary>
	private bool ParseExecuteStatement(out DynamicSqlStatement node)
	{
		node = new DynamicSqlStatement(LookAheadToken.TextRange);
		Advance();
		if (CurrentTokenId() == TokenId.Immediate)
		{
			Advance();
			node.SetIsOutput(true);
			Expression expression;
			if (!ParseOrExpression(out expression))
			{
				return false;
			}
			node.Expression = expression;
		}
		else if (IsNonReservedWord())
		{
			IdentifierExpression sql;
			if (!ParseIdentifier(out sql))
			{
				return false;
			}
			node.Sql = sql;
			// The loop ends when none of the three keywords is next, so trailing tokens are left
			// for the caller. For example, EXECUTE s1 INTO a, b USING x gives two Parameters and
			// one Argument.
			while (LookAheadIs2(TokenId.Using) || LookAheadIs2(TokenId.Into) || LookAheadIs2(TokenId.For))
			{
				if (LookAheadIs2(TokenId.Using))
				{
					Advance();
					// USING DESCRIPTOR stores its name in LeftPart; a second USING DESCRIPTOR
					// replaces it. Plain USING arguments are appended to Arguments across repeated
					// clauses.
					if (CurrentTokenId() == TokenId.Descriptor)
					{
						Advance();
						QualifiedName2 descriptor;
						if (!ParseQualifiedName(out descriptor))
						{
							return false;
						}
						node.LeftPart = descriptor;
					}
					else
					{
						ReadOnlySpan<byte> firstTokens = FirstTokenBitsC;
						if (firstTokens[(int)LookAheadToken.Id] != 0 || LookAheadSequence(new TokenId[]
						{
							TokenId.Exists,
							TokenId.OpenParen
						}) || IsNonReservedWord() || IsTypeStart())
						{
							Expression argument;
							if (!ParseOrExpression(out argument))
							{
								return false;
							}
							node.Arguments.Add(argument);
							while (CurrentTokenId() == TokenId.Comma)
							{
								Advance();
								Expression nextArgument;
								if (!ParseOrExpression(out nextArgument))
								{
									return false;
								}
								node.Arguments.Add(nextArgument);
							}
						}
						else
						{
							return false;
						}
					}
				}
				else if (LookAheadIs2(TokenId.Into))
				{
					Advance();
					// INTO DESCRIPTOR fills RightPart. Otherwise it reads a comma-separated list
					// of qualified names into Parameters, which must begin with a non-reserved
					// word.
					if (CurrentTokenId() == TokenId.Descriptor)
					{
						Advance();
						QualifiedName2 descriptor;
						if (!ParseQualifiedName(out descriptor))
						{
							return false;
						}
						node.RightPart = descriptor;
					}
					else if (IsNonReservedWord())
					{
						QualifiedName2 parameter;
						if (!ParseQualifiedName(out parameter))
						{
							return false;
						}
						node.Parameters.Add(parameter);
						while (CurrentTokenId() == TokenId.Comma)
						{
							Advance();
							QualifiedName2 nextParameter;
							if (!ParseQualifiedName(out nextParameter))
							{
								return false;
							}
							node.Parameters.Add(nextParameter);
						}
					}
					else
					{
						return false;
					}
				}
				else if (LookAheadIs2(TokenId.For))
				{
					// FOR takes a row-count expression and requires ROWS after it. A repeated FOR
					// clause overwrites TailExpression.
					Advance();
					Expression rowCount;
					if (!ParseOrExpression(out rowCount))
					{
						return false;
					}
					node.TailExpression = rowCount;
					if (!ConsumeToken(TokenId.Rows))
					{
						return false;
					}
				}
				else
				{
					return false;
				}
			}
		}
		else
		{
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips EXISTS and requires a parenthesized full select, which is stored as the wrapper's
	/// single child. ParsePrimaryExpression calls it only after seeing EXISTS followed by an open
	/// parenthesis.
	/// </summary>
	private bool ParseExistsPredicate(out ChildWrapperNode node)
	{
		node = new ChildWrapperNode(LookAheadToken.TextRange);
		Advance();
		if (!ConsumeToken(TokenId.OpenParen))
		{
			return false;
		}
		FullSelectNode select;
		if (!ParseFullSelect(out select))
		{
			return false;
		}
		node.Child = select;
		if (!ConsumeToken(TokenId.CloseParen))
		{
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Folds logical expressions left-associatively. For example, a OR b OR c becomes (a OR b) OR
	/// c, with a as the innermost left operand. Every OR node is built with a range that starts at
	/// a's start offset. Without any OR, the result is the left operand itself, with its end offset
	/// set again.
	/// </summary>
	private bool ParseOrExpression(out Expression expression)
	{
		expression = null;
		int startOffset = LookAheadToken.StartOffset;
		Expression left;
		if (!ParseLogicalExpression(out left))
		{
			return false;
		}
		expression = left;
		while (CurrentTokenId() == TokenId.Or)
		{
			// The node is created and given its left side before OR is consumed. That way each new
			// node wraps everything parsed so far.
			Db2BinaryExpression orExpression = new Db2BinaryExpression(RangeFrom(startOffset));
			orExpression.SetOperator(OperatorType.Or);
			orExpression.LeftExpression = expression;
			if (!ConsumeToken(TokenId.Or))
			{
				return false;
			}
			Expression right;
			if (!ParseLogicalExpression(out right))
			{
				return false;
			}
			orExpression.RightExpression = right;
			expression = orExpression;
		}
		expression.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Picks one leaf form by testing the lookahead in a fixed order. The first match wins, so the
	/// order of the checks decides which form a token gets when it fits more than one. On failure
	/// the expression stays null.
	/// </summary>
	private bool ParsePrimaryExpression(out Expression expression)
	{
		expression = null;
		if (CurrentTokenId() == TokenId.StringLiteral)
		{
			StringLiteralNode stringLiteral;
			if (!ParseHostVariable(out stringLiteral))
			{
				return false;
			}
			expression = stringLiteral;
		}
		else
		{
			ReadOnlySpan<byte> numericTokens = NumericLiteralStartBits;
			if (numericTokens[(int)LookAheadToken.Id] != 0)
			{
				TextExpression numericLiteral;
				if (!ParseNumericLiteral(out numericLiteral))
				{
					return false;
				}
				expression = numericLiteral;
			}
			else if (CurrentTokenId() == TokenId.Case)
			{
				ExpressionBase caseExpression;
				if (!ParseCaseExpression(out caseExpression))
				{
					return false;
				}
				expression = caseExpression;
			}
			else if (LookAheadSequence(new TokenId[]
			{
				TokenId.Exists,
				TokenId.OpenParen
			}))
			{
				ChildWrapperNode exists;
				if (!ParseExistsPredicate(out exists))
				{
					return false;
				}
				expression = exists;
			}
			else if (IsTypeStart())
			{
				ExpressionBase2 functionCall;
				if (!ParseFunctionCall(out functionCall))
				{
					return false;
				}
				expression = functionCall;
			}
			else if (CurrentTokenId() == TokenId.Null)
			{
				if (!ConsumeToken(TokenId.Null))
				{
					return false;
				}
				// The null literal takes its range from Token, the NULL keyword just consumed.
				expression = new NullLiteralExpression(Token.TextRange);
			}
			else if (IsNonReservedWord())
			{
				QualifiedName2 name;
				if (!ParseQualifiedName(out name))
				{
					return false;
				}
				expression = name;
			}
			else if (CurrentTokenId() == TokenId.OpenParen)
			{
				InExpression inExpression;
				if (!ParseInPredicate(out inExpression))
				{
					return false;
				}
				expression = inExpression;
			}
			else
			{
				return false;
			}
		}
		expression.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts DEFAULT, which becomes a DefaultExpr spanning that keyword. Otherwise it accepts any
	/// expression that passes the shared start test, parsed with ParseOrExpression. Anything else
	/// fails with a null expression.
	/// </summary>
	private bool ParseDefaultOrExpression(out Expression expression)
	{
		expression = null;
		if (CurrentTokenId() == TokenId.Default)
		{
			Advance();
			expression = new DefaultExpr(Token.TextRange);
		}
		else
		{
			ReadOnlySpan<byte> firstTokens = FirstTokenBitsC;
			if (firstTokens[(int)LookAheadToken.Id] != 0 || LookAheadSequence(new TokenId[]
			{
				TokenId.Exists,
				TokenId.OpenParen
			}) || IsNonReservedWord() || IsTypeStart())
			{
				Expression value;
				if (!ParseOrExpression(out value))
				{
					return false;
				}
				expression = value;
			}
			else
			{
				return false;
			}
		}
		expression.EndOffset = Token.EndOffset;
		return true;
	}
}
