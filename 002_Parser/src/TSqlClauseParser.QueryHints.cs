/*
 * Recursive-descent routines that read T-SQL clauses from a shared token cursor and build one
 * syntax node per call. Each method creates its node at the current lookahead token's range,
 * consumes tokens through Advance and TryConsumeToken, and on success sets EndOffset from the last
 * consumed Token. A false return means the input did not match; tokens already consumed are not
 * put back, and the out node may be only partly filled. Several methods skip their leading keyword
 * without checking it, so callers must have matched that token first. ParseQueryOption chooses
 * ParseQueryHint through a byte table indexed by token id, and both result column routines rely on
 * ParseColumnDefinition.
 */
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using RenameType = Parser.TSQL.Synapse.RenameType;

sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
	/// <summary>
	/// Maps one query hint to a QueryHintType by switching on its first keyword and then requiring
	/// or choosing the words that follow. For example, HASH JOIN advances past HASH, sees Join,
	/// advances again and sets HashJoin. HASH LOOP consumes HASH and then returns false, because
	/// there is no backtracking. Hints that carry a value store it in a node slot that depends on
	/// the hint kind. Any first keyword not listed fails without consuming anything.
	/// </summary>
	bool ParseQueryHint(out QueryOptionsNode2 node)
	{
		// The node is created before any token is consumed, so its range starts at the hint's
		// first keyword.
		node = new QueryOptionsNode2(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Order:
			{
				Advance();
				// ORDER has already been consumed, so a missing GROUP fails with the cursor one
				// token further on.
				if (!TryConsumeToken(TokenId.Group)) return false;
				node.SetHintType(QueryHintType.OrderGroup);
				break;
			}
			case TokenId.Concat:
			{
				Advance();
				if (!TryConsumeToken(TokenId.Union)) return false;
				node.SetHintType(QueryHintType.ConcatUnion);
				break;
			}
			case TokenId.Hash:
			{
				Advance();
				switch (GetLookAheadTokenKind())
				{
					case TokenId.Join:
					{
						Advance();
						node.SetHintType(QueryHintType.HashJoin);
						break;
					}
					case TokenId.Group:
					{
						Advance();
						node.SetHintType(QueryHintType.HashGroup);
						break;
					}
					case TokenId.Union:
					{
						Advance();
						node.SetHintType(QueryHintType.HashUnion);
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case TokenId.Merge:
			{
				Advance();
				switch (GetLookAheadTokenKind())
				{
					case TokenId.Join:
					{
						Advance();
						node.SetHintType(QueryHintType.MergeJoin);
						break;
					}
					case TokenId.Union:
					{
						Advance();
						node.SetHintType(QueryHintType.MergeUnion);
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case TokenId.Loop:
			{
				Advance();
				if (!TryConsumeToken(TokenId.Join)) return false;
				node.SetHintType(QueryHintType.LoopJoin);
				break;
			}
			case TokenId.Disable_Optimized_Plan_Forcing:
			{
				Advance();
				node.SetHintType(QueryHintType.DisableOptimizedPlanForcing);
				break;
			}
			case TokenId.Expand:
			{
				Advance();
				if (!TryConsumeToken(TokenId.Views)) return false;
				node.SetHintType(QueryHintType.ExpandViews);
				break;
			}
			case TokenId.Fast:
			{
				// The type is set before the row count is read, so a failed read leaves a Fast
				// node without a Cost.
				Advance();
				node.SetHintType(QueryHintType.Fast);
				NumericLiteral rowCount;
				if (!ParseIdentifierToken(out rowCount)) return false;
				node.Cost = rowCount;
				break;
			}
			case TokenId.Force:
			{
				Advance();
				switch (GetLookAheadTokenKind())
				{
					case TokenId.Order:
					{
						Advance();
						node.SetHintType(QueryHintType.ForceOrder);
						break;
					}
					case TokenId.Externalpushdown:
					{
						Advance();
						node.SetHintType(QueryHintType.ForceExternalPushdown);
						break;
					}
					case TokenId.Scaleoutexecution:
					{
						Advance();
						node.SetHintType(QueryHintType.ForceScaleoutExecution);
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case TokenId.Disable:
			{
				Advance();
				switch (GetLookAheadTokenKind())
				{
					case TokenId.Externalpushdown:
					{
						Advance();
						node.SetHintType(QueryHintType.DisableExternalPushdown);
						break;
					}
					case TokenId.Scaleoutexecution:
					{
						Advance();
						node.SetHintType(QueryHintType.DisableScaleoutExecution);
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case TokenId.Ignore_Nonclustered_Columnstore_Index:
			{
				Advance();
				node.SetHintType(QueryHintType.IgnoreNonclusteredColumnStoreIndex);
				break;
			}
			case TokenId.Keep:
			{
				Advance();
				if (!TryConsumeToken(TokenId.Plan)) return false;
				node.SetHintType(QueryHintType.KeepPlan);
				break;
			}
			case TokenId.Keepfixed:
			{
				Advance();
				if (!TryConsumeToken(TokenId.Plan)) return false;
				node.SetHintType(QueryHintType.KeepFixedPlan);
				break;
			}
			case TokenId.Max_Grant_Percent:
			{
				Advance();
				node.SetHintType(QueryHintType.MaxGrantPercent);
				// Unlike MAXDOP and MAXRECURSION, the grant-percent hints need an '=' and take a
				// full expression rather than a single numeric token.
				if (!TryConsumeToken(TokenId.Equality)) return false;
				SqlExpression maxGrantPercent;
				if (!ParseOrExpression(out maxGrantPercent)) return false;
				node.Offset = maxGrantPercent;
				break;
			}
			case TokenId.Min_Grant_Percent:
			{
				Advance();
				node.SetHintType(QueryHintType.MinGrantPercent);
				if (!TryConsumeToken(TokenId.Equality)) return false;
				SqlExpression minGrantPercent;
				if (!ParseOrExpression(out minGrantPercent)) return false;
				node.Limit = minGrantPercent;
				break;
			}
			case TokenId.Maxdop:
			{
				Advance();
				node.SetHintType(QueryHintType.MaxDop);
				NumericLiteral maxDop;
				if (!ParseIdentifierToken(out maxDop)) return false;
				node.Rows = maxDop;
				break;
			}
			case TokenId.Maxrecursion:
			{
				Advance();
				node.SetHintType(QueryHintType.MaxRecursion);
				NumericLiteral value;
				if (!ParseIdentifierToken(out value)) return false;
				node.Budget = value;
				break;
			}
			case TokenId.No_Performance_Spool:
			{
				Advance();
				node.SetHintType(QueryHintType.NoPerformanceSpool);
				break;
			}
			case TokenId.Optimize:
			{
				Advance();
				node.SetHintType(QueryHintType.Optimize);
				// FOR is required; after it, either a parenthesized list or UNKNOWN must follow,
				// and anything else fails.
				if (!TryConsumeToken(TokenId.For)) return false;
				switch (GetLookAheadTokenKind())
				{
					case TokenId.OpenParen:
					{
						// The list must hold at least one pair. Each comma-separated pair is
						// parsed by ParseColumnAssignment and appended to Hints in source order,
						// so two pairs give two entries.
						Advance();
						node.SetOptimizeType(OptimizeForType.Variables);
						AssignmentNode6 variableValuePair;
						if (!ParseColumnAssignment(out variableValuePair)) return false;
						node.Hints.Add(variableValuePair);
						while (GetLookAheadTokenKind() == TokenId.Comma)
						{
							Advance();
							if (!ParseColumnAssignment(out variableValuePair)) return false;
							node.Hints.Add(variableValuePair);
						}
						if (!TryConsumeToken(TokenId.CloseParen)) return false;
						break;
					}
					case TokenId.Unknown:
					{
						Advance();
						node.SetOptimizeType(OptimizeForType.Unknown);
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case TokenId.Parameterization:
			{
				Advance();
				switch (GetLookAheadTokenKind())
				{
					case TokenId.Forced:
					{
						Advance();
						node.SetHintType(QueryHintType.ParameterizationForced);
						break;
					}
					case TokenId.Simple:
					{
						Advance();
						node.SetHintType(QueryHintType.ParameterizationSimple);
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case TokenId.Querytraceon:
			{
				Advance();
				node.SetHintType(QueryHintType.QueryTraceOn);
				SqlExpression value;
				// QUERYTRACEON takes its value directly, with no '=' and no parentheses.
				if (!ParseOrExpression(out value)) return false;
				node.Fetch = value;
				break;
			}
			case TokenId.Recompile:
			{
				Advance();
				node.SetHintType(QueryHintType.Recompile);
				break;
			}
			case TokenId.Robust:
			{
				Advance();
				if (!TryConsumeToken(TokenId.Plan)) return false;
				node.SetHintType(QueryHintType.RobustPlan);
				break;
			}
			case TokenId.Use:
			{
				Advance();
				switch (GetLookAheadTokenKind())
				{
					case TokenId.Plan:
					{
						Advance();
						node.SetHintType(QueryHintType.UsePlan);
						QuotedStringLiteral xmlPlan;
						if (!ParseStringOperand(out xmlPlan)) return false;
						node.Target = xmlPlan;
						break;
					}
					case TokenId.Hint:
					{
						Advance();
						node.SetHintType(QueryHintType.UseHint);
						// USE HINT needs parentheses around one or more string operands. Each
						// string is appended to SelectItems in order, and duplicates are kept as
						// written.
						if (!TryConsumeToken(TokenId.OpenParen)) return false;
						QuotedStringLiteral expressionString;
						if (!ParseStringOperand(out expressionString)) return false;
						node.SelectItems.Add(expressionString);
						while (GetLookAheadTokenKind() == TokenId.Comma)
						{
							Advance();
							if (!ParseStringOperand(out expressionString)) return false;
							node.SelectItems.Add(expressionString);
						}
						if (!TryConsumeToken(TokenId.CloseParen)) return false;
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case TokenId.Table:
			{
				// TABLE must be followed by HINT. The form is a parenthesized object name,
				// optionally followed by a comma and one or more table hint clauses.
				Advance();
				if (!TryConsumeToken(TokenId.Hint)) return false;
				node.SetHintType(QueryHintType.TableHint);
				if (!TryConsumeToken(TokenId.OpenParen)) return false;
				FullyQualifiedNameNode tableName;
				if (!ParseColumnReference(out tableName)) return false;
				node.Qualifier = tableName;
				// A comma after the name commits the parser to at least one hint clause, so "TABLE
				// HINT(t, )" fails.
				if (GetLookAheadTokenKind() == TokenId.Comma)
				{
					Advance();
					TableHintClause indexTableHint;
					if (!ParseTableHintClause(out indexTableHint)) return false;
					node.Arguments.Add(indexTableHint);
					while (GetLookAheadTokenKind() == TokenId.Comma)
					{
						Advance();
						if (!ParseTableHintClause(out indexTableHint)) return false;
						node.Arguments.Add(indexTableHint);
					}
				}
				if (!TryConsumeToken(TokenId.CloseParen)) return false;
				break;
			}
			default:
			{
				return false;
			}
		}
		// EndOffset is updated only on the success path; early false returns leave it at the value
		// from the constructor range.
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses one query option. LABEL = 'string' is handled here, and any token that can start a
	/// hint is passed to ParseQueryHint. A token that fits neither case fails without being
	/// consumed.
	/// </summary>
	bool ParseQueryOption(out QueryOptionNode node)
	{
		node = new QueryOptionNode(LookAheadToken.TextRange);
		if (GetLookAheadTokenKind() == TokenId.Label)
		{
			Advance();
			node.SetOptionType(QueryOptionType.Label);
			if (!TryConsumeToken(TokenId.Equality)) return false;
			QuotedStringLiteral label;
			if (!ParseStringOperand(out label)) return false;
			node.FirstChild = label;
		}
		else if (byte.MinValue != CanStartQueryHintOption[(int)LookAheadToken.Id])
		{
			// This branch is reached only when CanStartQueryHintOption holds a nonzero byte for
			// the lookahead token id; zero marks a token that cannot start a hint. The hint parser
			// therefore starts on its own first keyword.
			QueryOptionsNode2 queryHintOption;
			if (!ParseQueryHint(out queryHintOption)) return false;
			node.SecondChild = queryHintOption;
			// The option type is set only after the hint parses, so a failed hint leaves the
			// option type unset.
			node.SetOptionType(QueryOptionType.Hint);
		}
		else
		{
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// The first token is skipped unchecked, so the caller must already have matched it. An '=' and
	/// one expression must then follow, which the node stores as Inner.
	/// </summary>
	bool ParseAssignedExpression(out ParenthesizedNode3 node)
	{
		node = new ParenthesizedNode3(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken(TokenId.Equality)) return false;
		SqlExpression inner;
		if (!ParseOrExpression(out inner)) return false;
		node.Inner = inner;
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the leading token, then reads an optional ALL or DISTINCT, optional TOP, the select
	/// list, and then optional INTO, FROM, WHERE, GROUP, HAVING and WINDOW clauses. Each optional
	/// clause is checked once, in this fixed order. For example, in "a WHERE x = 1 FROM t", WHERE
	/// is parsed but FROM is never checked again, so the call returns true and leaves FROM in the
	/// stream for the caller.
	/// </summary>
	bool ParseQuerySpecification(out QuerySpecification node)
	{
		Parser.Base.Token startToken = LookAheadToken;
		node = new QuerySpecification(startToken.TextRange);
		Advance();
		switch (GetLookAheadTokenKind())
		{
			// ALL is consumed but records nothing, so it yields the same node as having no
			// quantifier.
			case TokenId.All:
			{
				Advance();
				break;
			}
			case TokenId.Distinct:
			{
				Advance();
				node.SetDistinct(true);
				break;
			}
		}
		// TOP is not consumed here; ParseTopClause is entered with TOP still as the lookahead
		// token.
		if (GetLookAheadTokenKind() == TokenId.Top)
		{
			ToggleOptionNode topRowFilter;
			if (!ParseTopClause(out topRowFilter)) return false;
			node.FromClause = topRowFilter;
		}
		NodeListNode selectClause;
		if (!ParseSelectElementList(out selectClause)) return false;
		node.SelectClause = selectClause;
		if (GetLookAheadTokenKind() == TokenId.Into)
		{
			// INTO is consumed here and its target is read as a qualified name. FROM and WHERE
			// below are instead left for their own parsers to consume.
			Advance();
			FullyQualifiedNameNode intoTable;
			if (!ParseColumnReference(out intoTable)) return false;
			node.WhereClause = intoTable;
		}
		if (GetLookAheadTokenKind() == TokenId.From)
		{
			TableSourceList fromClause;
			if (!ParseItemList(out fromClause)) return false;
			node.GroupByClause = fromClause;
		}
		if (GetLookAheadTokenKind() == TokenId.Where)
		{
			WhereClause2 whereClause;
			if (!ParseWhereClause(out whereClause)) return false;
			node.HavingClause = whereClause;
		}
		if (GetLookAheadTokenKind() == TokenId.Group)
		{
			GroupByClause2 groupByClause;
			if (!ParseGroupByClause(out groupByClause)) return false;
			node.OrderByClause = groupByClause;
		}
		if (GetLookAheadTokenKind() == TokenId.Having)
		{
			Advance();
			SqlExpression havingClause;
			if (!ParseOrExpression(out havingClause)) return false;
			node.ComputeClause = havingClause;
		}
		if (GetLookAheadTokenKind() == TokenId.Window)
		{
			EntryListNode2 windowClause;
			if (!ParseDeclareList(out windowClause)) return false;
			node.ForClause = windowClause;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses one queue activation item per call. The choices are STATUS = ON/OFF, PROCEDURE_NAME =
	/// name, MAX_QUEUE_READERS = expression, EXECUTE AS with a string, OWNER or SELF, and DROP.
	/// Each kind fills a different operand slot, so only the slot for the chosen kind is set. DROP
	/// needs nothing after it.
	/// </summary>
	bool ParseQueueSetting(out QueueSettingActivationNode node)
	{
		node = new QueueSettingActivationNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Status:
			{
				Advance();
				node.SetActivationItemType(QueueSettingActivationItemType.Status);
				if (!TryConsumeToken(TokenId.Equality)) return false;
				OnOffOptionNode state;
				if (!ParseOnOffOption(out state)) return false;
				node.SecondOperand = state;
				break;
			}
			case TokenId.Procedure_Name:
			{
				Advance();
				node.SetActivationItemType(QueueSettingActivationItemType.ProcedureName);
				if (!TryConsumeToken(TokenId.Equality)) return false;
				FullyQualifiedNameNode procedureName;
				if (!ParseColumnReference(out procedureName)) return false;
				node.ThirdOperand = procedureName;
				break;
			}
			case TokenId.Max_Queue_Readers:
			{
				Advance();
				node.SetActivationItemType(QueueSettingActivationItemType.MaxQueueReaders);
				if (!TryConsumeToken(TokenId.Equality)) return false;
				SqlExpression maxQueueReaders;
				if (!ParseOrExpression(out maxQueueReaders)) return false;
				node.FirstOperand = maxQueueReaders;
				break;
			}
			case TokenId.Execute:
			{
				Advance();
				// AS must follow EXECUTE before the item type is recorded, so a bare EXECUTE fails
				// with no type set.
				if (!TryConsumeToken(TokenId.As)) return false;
				node.SetActivationItemType(QueueSettingActivationItemType.ExecuteAs);
				switch (GetLookAheadTokenKind())
				{
					// The string literal is not advanced past here, because ParseStringOperand
					// consumes it.
					case TokenId.StringLiteral:
					{
						QuotedStringLiteral executeAsUser;
						if (!ParseStringOperand(out executeAsUser)) return false;
						node.FourthOperand = executeAsUser;
						node.SetExecuteAsType(QueueSettingActivationItemExecuteAsType.Value);
						break;
					}
					case TokenId.Owner:
					{
						Advance();
						node.SetExecuteAsType(QueueSettingActivationItemExecuteAsType.Owner);
						break;
					}
					case TokenId.Self:
					{
						Advance();
						node.SetExecuteAsType(QueueSettingActivationItemExecuteAsType.Self);
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case TokenId.Drop:
			{
				Advance();
				node.SetActivationItemType(QueueSettingActivationItemType.Drop);
				break;
			}
			default:
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	bool ParseRaiseError(out RaiseErrorStatement node)
	{
		node = new RaiseErrorStatement(LookAheadToken.TextRange);
		Advance();
		switch (GetLookAheadTokenKind())
		{
			case TokenId.OpenParen:
			{
				Advance();
				SqlExpression messageText;
				if (!ParseOrExpression(out messageText)) return false;
				node.Message = messageText;
				if (GetLookAheadTokenKind() == TokenId.Comma)
				{
					Advance();
					// The signed-scalar table is checked first. The local-variable branch is taken
					// only when that table holds zero for the lookahead token, and the two
					// branches store their results in different slots.
					if (byte.MinValue != CanStartSignedScalar[(int)LookAheadToken.Id])
					{
						SqlExpression severity;
						if (!ParseSignedScalar(out severity)) return false;
						node.State = severity;
					}
					else if (GetLookAheadTokenKind() == TokenId.LocalVar)
					{
						SimpleName severityVariable;
						if (!ParseStringIdentifier(out severityVariable)) return false;
						node.Code = severityVariable;
					}
					else
					{
						return false;
					}
					if (!TryConsumeToken(TokenId.Comma)) return false;
					if (byte.MinValue != CanStartSignedScalar[(int)LookAheadToken.Id])
					{
						SqlExpression state;
						if (!ParseSignedScalar(out state)) return false;
						node.Argument = state;
					}
					else if (GetLookAheadTokenKind() == TokenId.LocalVar)
					{
						SimpleName stateVariable;
						if (!ParseStringIdentifier(out stateVariable)) return false;
						node.Detail = stateVariable;
					}
					else
					{
						return false;
					}
				}
				// Arguments are read only after a further comma, so "('x', 16, 1)" yields an empty
				// Arguments list.
				if (GetLookAheadTokenKind() == TokenId.Comma)
				{
					Advance();
					SqlExpression argument;
					if (!ParseRaiseErrorArgument(out argument)) return false;
					node.Arguments.Add(argument);
					while (GetLookAheadTokenKind() == TokenId.Comma)
					{
						Advance();
						if (!ParseRaiseErrorArgument(out argument)) return false;
						node.Arguments.Add(argument);
					}
				}
				if (!TryConsumeToken(TokenId.CloseParen)) return false;
				// WITH takes a comma-separated list of one or more options. Duplicates are
				// accepted and stored in the order written.
				if (GetLookAheadTokenKind() == TokenId.With)
				{
					Advance();
					RaisErrorOption option;
					if (!ParseRaiseErrorOption(out option)) return false;
					node.RaiseOptions.Add(option);
					while (GetLookAheadTokenKind() == TokenId.Comma)
					{
						Advance();
						if (!ParseRaiseErrorOption(out option)) return false;
						node.RaiseOptions.Add(option);
					}
				}
				break;
			}
			// In the integer-first form, SetFlag(true) marks which form was read. The message
			// expression follows the number directly, with no comma or parentheses.
			case TokenId.IntegerLiteral:
			{
				NumericLiteral firstParameter;
				if (!ParseIdentifierToken(out firstParameter)) return false;
				node.Severity = firstParameter;
				node.SetFlag(true);
				SqlExpression messageText;
				if (!ParseOrExpression(out messageText)) return false;
				node.Message = messageText;
				break;
			}
			default:
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Maps a single keyword to a RaisErrorOption value. The out value starts as Invalid, so a
	/// false return leaves Invalid and consumes nothing.
	/// </summary>
	bool ParseRaiseErrorOption(out RaisErrorOption node)
	{
		node = RaisErrorOption.Invalid;
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Log:
			{
				Advance();
				node = RaisErrorOption.Log;
				break;
			}
			case TokenId.Nowait:
			{
				Advance();
				node = RaisErrorOption.NoWait;
				break;
			}
			case TokenId.Seterror:
			{
				Advance();
				node = RaisErrorOption.SetError;
				break;
			}
			default:
			{
				return false;
			}
		}
		return true;
	}

	/// <summary>
	/// The leading keyword is not consumed here; the low value is parsed straight away. When no TO
	/// follows, Second stays unset and the call still succeeds.
	/// </summary>
	bool ParseBetweenRange(out PairNode11 node)
	{
		node = new PairNode11(LookAheadToken.TextRange);
		SqlExpression lowValue;
		if (!ParseOrExpression(out lowValue)) return false;
		node.First = lowValue;
		if (GetLookAheadTokenKind() == TokenId.To)
		{
			Advance();
			SqlExpression highValue;
			if (!ParseOrExpression(out highValue)) return false;
			node.Second = highValue;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the leading token, requires '=', and then reads either a variable or an identifier as
	/// the single operand.
	/// </summary>
	bool ParseFileGroupOption(out SingleChildNode5 node)
	{
		node = new SingleChildNode5(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken(TokenId.Equality)) return false;
		SimpleName operand;
		if (!ParseVariableOrIdentifier(out operand)) return false;
		node.Operand = operand;
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Consumes exactly one token without checking its kind and builds the literal from that
	/// consumed token's text and range. It always returns true, so the caller must check the token
	/// kind before calling.
	/// </summary>
	bool ParseIdentifierToken(out RealLiteral2 node)
	{
		Advance();
		node = new RealLiteral2(TokenText, Token.TextRange);
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the leading token, then reads an optional TOP whose value must be parenthesized, one
	/// or more comma-separated select elements, a required FROM target given as a qualified name,
	/// an optional INTO identifier, and an optional WHERE clause.
	/// </summary>
	bool ParseBulkInsert(out ForStatement node)
	{
		node = new ForStatement(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.Top)
		{
			Advance();
			if (!TryConsumeToken(TokenId.OpenParen)) return false;
			SqlExpression top;
			if (!ParseOrExpression(out top)) return false;
			node.Source = top;
			if (!TryConsumeToken(TokenId.CloseParen)) return false;
		}
		AssignmentNode2 item;
		if (!ParseSelectElement(out item)) return false;
		node.Items.Add(item);
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			if (!ParseSelectElement(out item)) return false;
			node.Items.Add(item);
		}
		if (!TryConsumeToken(TokenId.From)) return false;
		FullyQualifiedNameNode queue;
		if (!ParseColumnReference(out queue)) return false;
		node.Target = queue;
		// INTO here takes a single identifier through ParseStringIdentifier, not a qualified name.
		if (GetLookAheadTokenKind() == TokenId.Into)
		{
			Advance();
			SimpleName into;
			if (!ParseStringIdentifier(out into)) return false;
			node.Filter = into;
		}
		if (GetLookAheadTokenKind() == TokenId.Where)
		{
			WhereClause2 whereClause;
			if (!ParseWhereClause(out whereClause)) return false;
			node.Alias = whereClause;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the leading token. An optional WITH must be followed by OVERRIDE, and that sets the
	/// enabled flag. WITH on its own fails after WITH has been consumed.
	/// </summary>
	bool ParseWithOption(out FlaggedStatement4 node)
	{
		node = new FlaggedStatement4(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.With)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Override)) return false;
			node.SetEnabled(true);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the leading token, then takes DATABASE or OBJECT. Each may be followed by an optional
	/// '::', which arrives as two Colon tokens. For example, OBJECT::dbo.t TO t2 consumes both
	/// colons and stores dbo.t as TargetName and t2 as SourceName. A lone ':' fails once the first
	/// colon has been consumed.
	/// </summary>
	bool ParseRenameStatement(out RenameStatementNode node)
	{
		node = new RenameStatementNode(LookAheadToken.TextRange);
		Advance();
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Database:
			{
				Advance();
				node.SetRenameKind(RenameType.Database);
				if (GetLookAheadTokenKind() == TokenId.Colon)
				{
					Advance();
					if (!TryConsumeToken(TokenId.Colon)) return false;
				}
				// Both database names are single name tokens, not qualified names.
				SimpleName oldName;
				if (!ParseObjectNameToken(out oldName)) return false;
				node.SchemaNode = oldName;
				if (!TryConsumeToken(TokenId.To)) return false;
				SimpleName newName;
				if (!ParseObjectNameToken(out newName)) return false;
				node.DatabaseNode = newName;
				break;
			}
			case TokenId.Object:
			{
				Advance();
				node.SetRenameKind(RenameType.Table);
				if (GetLookAheadTokenKind() == TokenId.Colon)
				{
					Advance();
					if (!TryConsumeToken(TokenId.Colon)) return false;
				}
				FullyQualifiedNameNode oldName;
				if (!ParseColumnReference(out oldName)) return false;
				node.TargetName = oldName;
				// After the object name, COLUMN turns the statement into a column rename, while TO
				// continues a table rename.
				switch (GetLookAheadTokenKind())
				{
					case TokenId.Column:
					{
						Advance();
						node.SetRenameKind(RenameType.TableColumn);
						// For a column rename, the table name moves from TargetName to Comment and
						// TargetName is cleared. Code that reads these nodes must look in Comment
						// to find the table.
						node.Comment = node.TargetName;
						node.TargetName = null;
						SimpleName oldIdentifier;
						if (!ParseObjectNameToken(out oldIdentifier)) return false;
						node.TargetNode = oldIdentifier;
						if (!TryConsumeToken(TokenId.To)) return false;
						SimpleName newIdentifier;
						if (!ParseObjectNameToken(out newIdentifier)) return false;
						node.SourceNode = newIdentifier;
						break;
					}
					case TokenId.To:
					{
						Advance();
						FullyQualifiedNameNode newName;
						if (!ParseColumnReference(out newName)) return false;
						node.SourceName = newName;
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			default:
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses one reorganize option per call. Each of the two ON/OFF options writes to its own
	/// value slot, so only the slot for the parsed option is set.
	/// </summary>
	bool ParseReorganizeIndexOption(out ReorganizeIndexOptionNode node)
	{
		node = new ReorganizeIndexOptionNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Compress_All_Row_Groups:
			{
				Advance();
				node.SetOptionType(ReorganizeIndexOptionType.CompressAllRowGroups);
				if (!TryConsumeToken(TokenId.Equality)) return false;
				OnOffOptionNode compressAllRowGroups;
				if (!ParseOnOffOption(out compressAllRowGroups)) return false;
				node.PrimaryValue = compressAllRowGroups;
				break;
			}
			case TokenId.Lob_Compaction:
			{
				Advance();
				node.SetOptionType(ReorganizeIndexOptionType.LobCompaction);
				if (!TryConsumeToken(TokenId.Equality)) return false;
				OnOffOptionNode lobCompaction;
				if (!ParseOnOffOption(out lobCompaction)) return false;
				node.SecondaryValue = lobCompaction;
				break;
			}
			default:
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads one or more comma-separated column definitions in order. No parentheses are consumed
	/// here; the caller owns them.
	/// </summary>
	bool ParseResultColumnList(out ColumnListNode2 node)
	{
		node = new ColumnListNode2(LookAheadToken.TextRange);
		JoinNode resultColumnDefinition;
		if (!ParseColumnDefinition(out resultColumnDefinition)) return false;
		node.Columns.Add(resultColumnDefinition);
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			if (!ParseColumnDefinition(out resultColumnDefinition)) return false;
			node.Columns.Add(resultColumnDefinition);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads a column name and data type, then an optional COLLATE name, then an optional NOT NULL
	/// or NULL. NOT NULL sets the flag to true and NULL sets it false. When neither appears,
	/// SetSnapshot is not called and the constructor default remains. NOT without NULL fails after
	/// NOT has been consumed.
	/// </summary>
	bool ParseColumnDefinition(out JoinNode node)
	{
		node = new JoinNode(LookAheadToken.TextRange);
		SimpleName columnName;
		if (!ParseObjectNameToken(out columnName)) return false;
		node.Left = columnName;
		DataTypeReference dataType;
		if (!ParseDataType(out dataType)) return false;
		node.Alias = dataType;
		if (GetLookAheadTokenKind() == TokenId.Collate)
		{
			Advance();
			SimpleName collation;
			if (!ParseObjectNameToken(out collation)) return false;
			node.Right = collation;
		}
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Not:
			{
				Advance();
				if (!TryConsumeToken(TokenId.Null)) return false;
				node.SetSnapshot(true);
				break;
			}
			case TokenId.Null:
			{
				Advance();
				node.SetSnapshot(false);
				break;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts either a parenthesized list of one or more column definitions, or AS followed by
	/// OBJECT name, TYPE name, or FOR XML. Each AS variant stores its name in a different body
	/// slot.
	/// </summary>
	bool ParseResultSetsDefinition(out ResultSetsDefinition node)
	{
		node = new ResultSetsDefinition(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
			case TokenId.OpenParen:
			{
				Advance();
				JoinNode resultColumnDefinition;
				if (!ParseColumnDefinition(out resultColumnDefinition)) return false;
				node.Columns.Add(resultColumnDefinition);
				// The Columns type is recorded only after the first definition parses, so an empty
				// "()" fails with no type set.
				node.SetResultSetsDefinitionType(ResultSetsDefinitionType.Columns);
				while (GetLookAheadTokenKind() == TokenId.Comma)
				{
					Advance();
					if (!ParseColumnDefinition(out resultColumnDefinition)) return false;
					node.Columns.Add(resultColumnDefinition);
				}
				if (!TryConsumeToken(TokenId.CloseParen)) return false;
				break;
			}
			case TokenId.As:
			{
				Advance();
				switch (GetLookAheadTokenKind())
				{
					case TokenId.Object:
					{
						Advance();
						node.SetResultSetsDefinitionType(ResultSetsDefinitionType.AsObject);
						FullyQualifiedNameNode resultObjectName;
						if (!ParseColumnReference(out resultObjectName)) return false;
						node.FirstBody = resultObjectName;
						break;
					}
					case TokenId.Type:
					{
						Advance();
						node.SetResultSetsDefinitionType(ResultSetsDefinitionType.AsType);
						FullyQualifiedNameNode resultTypeName;
						if (!ParseColumnReference(out resultTypeName)) return false;
						node.SecondBody = resultTypeName;
						break;
					}
					case TokenId.For:
					{
						Advance();
						if (!TryConsumeToken(TokenId.Xml)) return false;
						node.SetResultSetsDefinitionType(ResultSetsDefinitionType.AsForXml);
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			default:
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses one resumable index option: MAXDOP = n, MAX_DURATION = expression with an optional
	/// MINUTES, or a low-priority wait clause.
	/// </summary>
	bool ParseResumableIndexOption(out ResumableIndexOptionNode node)
	{
		node = new ResumableIndexOptionNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Maxdop:
			{
				Advance();
				node.SetResumableOption(ResumableIndexOptionType.MaxDop);
				if (!TryConsumeToken(TokenId.Equality)) return false;
				NumericLiteral maxDop;
				if (!ParseIdentifierToken(out maxDop)) return false;
				node.Options = maxDop;
				break;
			}
			case TokenId.Max_Duration:
			{
				Advance();
				node.SetResumableOption(ResumableIndexOptionType.MaxDuration);
				if (!TryConsumeToken(TokenId.Equality)) return false;
				SqlExpression maxDuration;
				if (!ParseOrExpression(out maxDuration)) return false;
				node.Body = maxDuration;
				// MINUTES is consumed and discarded, so "= 30 MINUTES" and "= 30" produce
				// identical nodes.
				if (GetLookAheadTokenKind() == TokenId.Minutes)
				{
					Advance();
				}
				break;
			}
			case TokenId.Wait_At_Low_Priority:
			{
				// The WAIT_AT_LOW_PRIORITY keyword is not consumed here; the delegated parser
				// starts on it. The option type is set only after that parser succeeds.
				AbortAfterWaitStatement waitAtLowPriorityOption;
				if (!ParseWaitAtLowPriority(out waitAtLowPriorityOption)) return false;
				node.Name = waitAtLowPriorityOption;
				node.SetResumableOption(ResumableIndexOptionType.Wait);
				break;
			}
			default:
			{
				return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
}
