/*
 * Recursive-descent routines for one slice of T-SQL: query hints and OPTION items, a SELECT query
 * specification, queue activation items, RAISERROR, RENAME, index reorganize and resumable
 * options, and result set column lists. Every routine follows the same contract. It creates its
 * node with the text range of the lookahead token and consumes tokens with Advance or
 * TryConsumeToken. On success it sets EndOffset from the last consumed token and returns true; an
 * unexpected token makes it return false at once, leaving the out node partly filled and the token
 * stream wherever it stopped. Callers chain these results, so a false from any nested call
 * propagates upward unchanged, and routines that open with an unconditional Advance rely on the
 * caller having matched that keyword.
 */
using System;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.FabricWarehouse;
internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
	/// <summary>
	/// Dispatches on the lookahead keyword to one hint form, consuming any required follow-up
	/// keywords and storing arguments on the node. The hint type is often set before its argument
	/// is parsed, so a false return can leave a node that has a type but no value. For example HASH
	/// JOIN reads HASH, then JOIN, sets HashJoin and ends at JOIN, while HASH followed by anything
	/// other than JOIN, GROUP or UNION returns false after HASH was already consumed.
	/// </summary>
	private bool ParseQueryHint(out QueryOptionsNode2 hint)
	{
		// The node starts at the hint's first keyword; EndOffset is patched at the end once the
		// whole hint has been read.
		hint = new QueryOptionsNode2(this.LookAheadToken.TextRange);

		TokenId Id = this.GetLookAheadTokenKind();
		switch (Id)
		{
			case TokenId.Order:
				{
					this.Advance();
					if (!this.TryConsumeToken(TokenId.Group))
						return false;
					hint.SetHintType(QueryHintType.OrderGroup);
					break;
				}

			case TokenId.Concat:
				{
					this.Advance();
					if (!this.TryConsumeToken(TokenId.Union))
						return false;
					hint.SetHintType(QueryHintType.ConcatUnion);
					break;
				}

			// HASH takes a second keyword that picks join, group or union; the MERGE, FORCE,
			// DISABLE, PARAMETERIZATION and USE cases below follow the same two-level switch.
			case TokenId.Hash:
				{
					this.Advance();

					Id = this.GetLookAheadTokenKind();
					switch (Id)
					{
						case TokenId.Join:
							{
								this.Advance();
								hint.SetHintType(QueryHintType.HashJoin);
								break;
							}

						case TokenId.Group:
							{
								this.Advance();
								hint.SetHintType(QueryHintType.HashGroup);
								break;
							}

						case TokenId.Union:
							{
								this.Advance();
								hint.SetHintType(QueryHintType.HashUnion);
								break;
							}

						default:
							return false;
					}
					break;
				}

			case TokenId.Merge:
				{
					this.Advance();

					Id = this.GetLookAheadTokenKind();
					switch (Id)
					{
						case TokenId.Join:
							{
								this.Advance();
								hint.SetHintType(QueryHintType.MergeJoin);
								break;
							}

						case TokenId.Union:
							{
								this.Advance();
								hint.SetHintType(QueryHintType.MergeUnion);
								break;
							}

						default:
							return false;
					}
					break;
				}

			case TokenId.Loop:
				{
					this.Advance();
					if (!this.TryConsumeToken(TokenId.Join))
						return false;
					hint.SetHintType(QueryHintType.LoopJoin);
					break;
				}

			// Single-keyword hints like this one, IGNORE_NONCLUSTERED_COLUMNSTORE_INDEX,
			// NO_PERFORMANCE_SPOOL and RECOMPILE consume only their own token.
			case TokenId.Disable_Optimized_Plan_Forcing:
				{
					this.Advance();
					hint.SetHintType(QueryHintType.DisableOptimizedPlanForcing);
					break;
				}

			case TokenId.Expand:
				{
					this.Advance();
					if (!this.TryConsumeToken(TokenId.Views))
						return false;
					hint.SetHintType(QueryHintType.ExpandViews);
					break;
				}

			// FAST takes a bare number with no equals sign, read by ParseNameLiteral and kept on
			// Cost; MAXDOP and MAXRECURSION below read the same way but store on Rows and Budget.
			case TokenId.Fast:
				{
					this.Advance();
					hint.SetHintType(QueryHintType.Fast);

					NumericLiteral value;
					if (!this.ParseNameLiteral(out value))
						return false;
					hint.Cost = value;
					break;
				}

			case TokenId.Force:
				{
					this.Advance();

					Id = this.GetLookAheadTokenKind();
					switch (Id)
					{
						case TokenId.Order:
							{
								this.Advance();
								hint.SetHintType(QueryHintType.ForceOrder);
								break;
							}

						case TokenId.Externalpushdown:
							{
								this.Advance();
								hint.SetHintType(QueryHintType.ForceExternalPushdown);
								break;
							}

						case TokenId.Scaleoutexecution:
							{
								this.Advance();
								hint.SetHintType(QueryHintType.ForceScaleoutExecution);
								break;
							}

						default:
							return false;
					}
					break;
				}

			case TokenId.Disable:
				{
					this.Advance();

					Id = this.GetLookAheadTokenKind();
					switch (Id)
					{
						case TokenId.Externalpushdown:
							{
								this.Advance();
								hint.SetHintType(QueryHintType.DisableExternalPushdown);
								break;
							}

						case TokenId.Scaleoutexecution:
							{
								this.Advance();
								hint.SetHintType(QueryHintType.DisableScaleoutExecution);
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
					this.Advance();
					hint.SetHintType(QueryHintType.IgnoreNonclusteredColumnStoreIndex);
					break;
				}

			// KEEP and KEEPFIXED are separate tokens, and each requires PLAN to follow.
			case TokenId.Keep:
				{
					this.Advance();
					if (!this.TryConsumeToken(TokenId.Plan))
						return false;
					hint.SetHintType(QueryHintType.KeepPlan);
					break;
				}

			case TokenId.Keepfixed:
				{
					this.Advance();
					if (!this.TryConsumeToken(TokenId.Plan))
						return false;
					hint.SetHintType(QueryHintType.KeepFixedPlan);
					break;
				}

			// MAX_GRANT_PERCENT and MIN_GRANT_PERCENT require '=' and accept a full expression
			// rather than only a literal; the max value is kept on Offset and the min value on
			// Limit.
			case TokenId.Max_Grant_Percent:
				{
					this.Advance();
					hint.SetHintType(QueryHintType.MaxGrantPercent);

					if (!this.TryConsumeToken(TokenId.Equality))
						return false;

					SqlExpression value;
					if (!this.ParseOrExpression(out value))
						return false;
					hint.Offset = value;
					break;
				}

			case TokenId.Min_Grant_Percent:
				{
					this.Advance();
					hint.SetHintType(QueryHintType.MinGrantPercent);

					if (!this.TryConsumeToken(TokenId.Equality))
						return false;

					SqlExpression value;
					if (!this.ParseOrExpression(out value))
						return false;
					hint.Limit = value;
					break;
				}

			case TokenId.Maxdop:
				{
					this.Advance();
					hint.SetHintType(QueryHintType.MaxDop);

					NumericLiteral value;
					if (!this.ParseNameLiteral(out value))
						return false;
					hint.Rows = value;
					break;
				}

			case TokenId.Maxrecursion:
				{
					this.Advance();
					hint.SetHintType(QueryHintType.MaxRecursion);

					NumericLiteral value;
					if (!this.ParseNameLiteral(out value))
						return false;
					hint.Budget = value;
					break;
				}

			case TokenId.No_Performance_Spool:
				{
					this.Advance();
					hint.SetHintType(QueryHintType.NoPerformanceSpool);
					break;
				}

			// OPTIMIZE FOR is followed either by a parenthesized, comma-separated list of at least
			// one variable assignment, collected in Hints, or by UNKNOWN; the hint type is
			// Optimize in both cases and SetOptimizeType tells them apart.
			case TokenId.Optimize:
				{
					this.Advance();
					hint.SetHintType(QueryHintType.Optimize);

					if (!this.TryConsumeToken(TokenId.For))
						return false;

					Id = this.GetLookAheadTokenKind();
					switch (Id)
					{
						case TokenId.OpenParen:
							{
								this.Advance();
								hint.SetOptimizeType(OptimizeForType.Variables);

								AssignmentNode6 firstVariable;
								if (!this.ParseVariableAssignment(out firstVariable))
									return false;
								hint.Hints.Add(firstVariable);

								// The loop continues only while a comma follows, so OPTIMIZE FOR
								// (@a = 1, @b = 2) adds two entries and then requires the closing
								// parenthesis.
								while (this.GetLookAheadTokenKind() == TokenId.Comma)
								{
									this.Advance();

									AssignmentNode6 nextVariable;
									if (!this.ParseVariableAssignment(out nextVariable))
										return false;
									hint.Hints.Add(nextVariable);
								}

								if (!this.TryConsumeToken(TokenId.CloseParen))
									return false;
								break;
							}

						case TokenId.Unknown:
							{
								this.Advance();
								hint.SetOptimizeType(OptimizeForType.Unknown);
								break;
							}

						default:
							return false;
					}
					break;
				}

			case TokenId.Parameterization:
				{
					this.Advance();

					Id = this.GetLookAheadTokenKind();
					switch (Id)
					{
						case TokenId.Forced:
							{
								this.Advance();
								hint.SetHintType(QueryHintType.ParameterizationForced);
								break;
							}

						case TokenId.Simple:
							{
								this.Advance();
								hint.SetHintType(QueryHintType.ParameterizationSimple);
								break;
							}

						default:
							return false;
					}
					break;
				}

			// QUERYTRACEON takes an expression with no '=' and keeps it on Fetch.
			case TokenId.Querytraceon:
				{
					this.Advance();
					hint.SetHintType(QueryHintType.QueryTraceOn);

					SqlExpression value;
					if (!this.ParseOrExpression(out value))
						return false;
					hint.Fetch = value;
					break;
				}

			case TokenId.Recompile:
				{
					this.Advance();
					hint.SetHintType(QueryHintType.Recompile);
					break;
				}

			case TokenId.Robust:
				{
					this.Advance();
					if (!this.TryConsumeToken(TokenId.Plan))
						return false;
					hint.SetHintType(QueryHintType.RobustPlan);
					break;
				}

			case TokenId.Use:
				{
					this.Advance();

					Id = this.GetLookAheadTokenKind();
					switch (Id)
					{
						// USE PLAN takes one string literal for Target; USE HINT below takes a
						// parenthesized list of one or more strings, collected in SelectItems.
						case TokenId.Plan:
							{
								this.Advance();
								hint.SetHintType(QueryHintType.UsePlan);

								QuotedStringLiteral plan;
								if (!this.ParseStringLiteralOperand(out plan))
									return false;
								hint.Target = plan;
								break;
							}

						case TokenId.Hint:
							{
								this.Advance();
								hint.SetHintType(QueryHintType.UseHint);

								if (!this.TryConsumeToken(TokenId.OpenParen))
									return false;

								QuotedStringLiteral firstHint;
								if (!this.ParseStringLiteralOperand(out firstHint))
									return false;
								hint.SelectItems.Add(firstHint);

								while (this.GetLookAheadTokenKind() == TokenId.Comma)
								{
									this.Advance();

									QuotedStringLiteral nextHint;
									if (!this.ParseStringLiteralOperand(out nextHint))
										return false;
									hint.SelectItems.Add(nextHint);
								}

								if (!this.TryConsumeToken(TokenId.CloseParen))
									return false;

								break;
							}

						default:
							return false;
					}

					break;
				}

			// TABLE HINT ( name [, hint, ...] ): the table name is required and stored on
			// Qualifier, while the table hint options are optional, so TABLE HINT (t) is accepted
			// with an empty Arguments list.
			case TokenId.Table:
				{
					this.Advance();
					if (!this.TryConsumeToken(TokenId.Hint))
						return false;

					hint.SetHintType(QueryHintType.TableHint);

					if (!this.TryConsumeToken(TokenId.OpenParen))
						return false;

					FullyQualifiedNameNode tableName;
					if (!this.ParseMultiPartIdentifier(out tableName))
						return false;
					hint.Qualifier = tableName;

					if (this.GetLookAheadTokenKind() == TokenId.Comma)
					{
						this.Advance();

						TableHintClause firstTableHint;
						if (!this.ParseTableHintOption(out firstTableHint))
							return false;

						hint.Arguments.Add(firstTableHint);

						while (this.GetLookAheadTokenKind() == TokenId.Comma)
						{
							this.Advance();

							TableHintClause nextTableHint;
							if (!this.ParseTableHintOption(out nextTableHint))
								return false;

							hint.Arguments.Add(nextTableHint);
						}
					}

					if (!this.TryConsumeToken(TokenId.CloseParen))
						return false;
					break;
				}

			// Any other token is not a query hint; nothing has been consumed when this case is
			// reached.
			default:
				return false;
		}

		// this.Token is the last consumed token, so the span ends at the hint's final keyword,
		// number or closing parenthesis.
		hint.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads one item of an OPTION list: LABEL = 'text', stored as FirstChild, or any query hint,
	/// stored as SecondChild. The option type for a hint is set only after the hint parses, so a
	/// failed hint leaves the type unset.
	/// </summary>
	private bool ParseQueryOption(out QueryOptionNode option)
	{
		option = new QueryOptionNode(this.LookAheadToken.TextRange);

		if (this.GetLookAheadTokenKind() == TokenId.Label)
		{
			this.Advance();
			option.SetOptionType(QueryOptionType.Label);

			if (!this.TryConsumeToken(TokenId.Equality))
				return false;

			QuotedStringLiteral label;
			if (!this.ParseStringLiteralOperand(out label))
				return false;

			option.FirstChild = label;
		}
		else if (QueryHintTokens[(int)this.LookAheadToken.Id] != 0)
		{
			QueryOptionsNode2 hint;
			if (!this.ParseQueryHint(out hint))
				return false;
			option.SecondChild = hint;
			option.SetOptionType(QueryOptionType.Hint);
		}
		else
			return false;

		option.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Consumes a leading keyword the caller has already matched, then requires '=' and an
	/// expression kept on Inner, giving the shape KEYWORD = expr.
	/// </summary>
	private bool ParseEqualsExpression(out ParenthesizedNode3 node)
	{
		node = new ParenthesizedNode3(this.LookAheadToken.TextRange);
		this.Advance();

		if (!this.TryConsumeToken(TokenId.Equality))
			return false;

		SqlExpression value;
		if (!this.ParseOrExpression(out value))
			return false;

		node.Inner = value;

		node.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses SELECT [ALL|DISTINCT] [TOP ...] select-list [INTO name] [FROM ...] [WHERE ...] [GROUP
	/// BY ...] [HAVING expr] [WINDOW ...], each optional clause entered only when its keyword is
	/// next and only in that fixed order, so a clause out of order is left for the caller. Each
	/// clause lands on the property assigned in its branch, for example the INTO target on
	/// WhereClause and the FROM list on GroupByClause, and code reading the node must use the same
	/// mapping.
	/// </summary>
	private bool ParseQuerySpecification(out QuerySpecification specification)
	{
		NodeListNode selectElements;
		specification = new QuerySpecification(this.LookAheadToken.TextRange);
		// Consumes the SELECT keyword itself, which the caller has matched.
		this.Advance();

		TokenId Id = this.GetLookAheadTokenKind();
		bool flag;
		// ALL is consumed without changing the node; only DISTINCT records anything, through
		// SetDistinct.
		if (Id == TokenId.All || Id == TokenId.Distinct)
			flag = true;
		else
			flag = false;

		if (flag)
		{
			Id = this.GetLookAheadTokenKind();
			switch (Id)
			{
				case TokenId.All:
					{
						this.Advance();
						break;
					}

				case TokenId.Distinct:
					{
						this.Advance();
						specification.SetDistinct(true);
						break;
					}

				default:
					return false;
			}
		}

		// Advance is not called here, so the TOP token is still the lookahead when
		// ParseWithOptionStatement starts.
		if (this.GetLookAheadTokenKind() == TokenId.Top)
		{
			ToggleOptionNode top;
			if (!this.ParseWithOptionStatement(out top))
				return false;

			specification.FromClause = top;
		}

		// The select list is the only clause that is not optional.
		if (!this.ParseSelectElementList(out selectElements))
			return false;

		specification.SelectClause = selectElements;

		// INTO is consumed here; for FROM, WHERE, GROUP and WINDOW no Advance is done, so the
		// keyword is still next when the clause parser starts.
		if (this.GetLookAheadTokenKind() == TokenId.Into)
		{
			this.Advance();

			FullyQualifiedNameNode into;
			if (!this.ParseMultiPartIdentifier(out into))
				return false;
			specification.WhereClause = into;
		}


		if (this.GetLookAheadTokenKind() == TokenId.From)
		{
			TableSourceList from;
			if (!this.ParseTableHintClause(out from))
				return false;
			specification.GroupByClause = from;
		}

		if (this.GetLookAheadTokenKind() == TokenId.Where)
		{
			WhereClause2 where;
			if (!this.ParseWhereClause(out where))
				return false;
			specification.HavingClause = where;
		}

		if (this.GetLookAheadTokenKind() == TokenId.Group)
		{
			GroupByClause2 groupBy;
			if (!this.ParseGroupByClause(out groupBy))
				return false;
			specification.OrderByClause = groupBy;
		}

		// HAVING is read as a bare search condition with ParseOrExpression, so its keyword has to
		// be consumed here first.
		if (this.GetLookAheadTokenKind() == TokenId.Having)
		{
			this.Advance();

			SqlExpression having;

			if (!this.ParseOrExpression(out having))
				return false;
			specification.ComputeClause = having;
		}

		if (this.GetLookAheadTokenKind() == TokenId.Window)
		{
			EntryListNode2 window;
			if (!this.ParseVariableList(out window))
				return false;
			specification.ForClause = window;
		}

		specification.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads one item of a queue activation list: STATUS = ON|OFF, PROCEDURE_NAME = name,
	/// MAX_QUEUE_READERS = expr, EXECUTE AS {SELF | 'user' | OWNER}, or DROP. Each kind writes a
	/// different operand slot, so only the slot matching the item type is filled.
	/// </summary>
	private bool ParseQueueActivationItem(out QueueSettingActivationNode item)
	{
		item = new QueueSettingActivationNode(this.LookAheadToken.TextRange);

		TokenId Id = this.GetLookAheadTokenKind();
		switch (Id)
		{
			case TokenId.Status:
				{
					this.Advance();
					item.SetActivationItemType(QueueSettingActivationItemType.Status);

					if (!this.TryConsumeToken(TokenId.Equality))
						return false;

					OnOffOptionNode status;
					if (!this.ParseOnOffOption(out status))
						return false;
					item.SecondOperand = status;
					break;
				}

			case TokenId.Procedure_Name:
				{
					this.Advance();
					item.SetActivationItemType(QueueSettingActivationItemType.ProcedureName);

					if (!this.TryConsumeToken(TokenId.Equality))
						return false;

					FullyQualifiedNameNode procedureName;
					if (!this.ParseMultiPartIdentifier(out procedureName))
						return false;
					item.ThirdOperand = procedureName;
					break;
				}

			case TokenId.Max_Queue_Readers:
				{
					this.Advance();
					item.SetActivationItemType(QueueSettingActivationItemType.MaxQueueReaders);

					if (!this.TryConsumeToken(TokenId.Equality))
						return false;

					SqlExpression readers;
					if (!this.ParseOrExpression(out readers))
						return false;

					item.FirstOperand = readers;
					break;
				}

			case TokenId.Execute:
				{
					// EXECUTE must be followed by AS before the principal is read.
					this.Advance();

					if (!this.TryConsumeToken(TokenId.As))
						return false;

					item.SetActivationItemType(QueueSettingActivationItemType.ExecuteAs);

					Id = this.GetLookAheadTokenKind();
					switch (Id)
					{
						case TokenId.Self:
							{
								this.Advance();
								item.SetExecuteAsType(QueueSettingActivationItemExecuteAsType.Self);
								break;
							}

						// No Advance here: the literal is still the lookahead for
						// ParseStringLiteralOperand, and its node is kept on FourthOperand with
						// execute-as type Value.
						case TokenId.StringLiteral:
							{
								QuotedStringLiteral user;
								if (!this.ParseStringLiteralOperand(out user))
									return false;

								item.FourthOperand = user;
								item.SetExecuteAsType(QueueSettingActivationItemExecuteAsType.Value);
								break;
							}

						case TokenId.Owner:
							{
								this.Advance();
								item.SetExecuteAsType(QueueSettingActivationItemExecuteAsType.Owner);
								break;
							}

						default:
							return false;
					}

					break;
				}

			case TokenId.Drop:
				{
					this.Advance();
					item.SetActivationItemType(QueueSettingActivationItemType.Drop);
					break;
				}

			default:
				{
					return false;
				}
		}

		item.EndOffset = this.Token.EndOffset;
		return true;
	}

	private bool ParseRaiseError(out RaiseErrorStatement statement)
	{
		statement = new RaiseErrorStatement(this.LookAheadToken.TextRange);
		this.Advance();

		if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
		{
			this.Advance();

			SqlExpression message;
			if (!this.ParseOrExpression(out message))
				return false;
			statement.Message = message;

			// A comma after the message commits to both severity and state: RAISERROR('x', 16)
			// fails at the TryConsumeToken below, because a second comma is required.
			if (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				this.Advance();

				// Severity may be a token with a nonzero RaiseErrorArgumentTokens entry, read as a
				// possibly signed primary and kept on State, or a local variable kept on Code; any
				// other token fails.
				if (SignedPrimaryStartTokens[(int)this.LookAheadToken.Id] != 0)
				{
					SqlExpression severity;
					if (!this.TryParseSignedPrimary(out severity))
						return false;
					statement.State = severity;
				}
				else if (this.GetLookAheadTokenKind() == TokenId.LocalVar)
				{
					SimpleName severityVariable;
					if (!this.ParseStringIdentifier(out severityVariable))
						return false;
					statement.Code = severityVariable;
				}
				else
					return false;

				if (!this.TryConsumeToken(TokenId.Comma))
					return false;

				// State follows the same two choices, going to Argument for a primary or to Detail
				// for a local variable.
				if (SignedPrimaryStartTokens[(int)this.LookAheadToken.Id] != 0)
				{
					SqlExpression state;
					if (!this.TryParseSignedPrimary(out state))
						return false;
					statement.Argument = state;
				}
				else if (this.GetLookAheadTokenKind() == TokenId.LocalVar)
				{
					SimpleName stateVariable;
					if (!this.ParseStringIdentifier(out stateVariable))
						return false;
					statement.Detail = stateVariable;
				}
				else
					return false;
			}

			// Substitution arguments can only follow severity and state, since any comma right
			// after the message was already consumed above; each is read by ParseOrExpression in
			// order.
			if (this.GetLookAheadTokenKind() == TokenId.Comma)
			{
				this.Advance();

				SqlExpression firstArgument;
				if (!this.ParseOrExpression(out firstArgument))
					return false;

				statement.Arguments.Add(firstArgument);

				while (this.GetLookAheadTokenKind() == TokenId.Comma)
				{
					this.Advance();

					SqlExpression nextArgument;
					if (!this.ParseOrExpression(out nextArgument))
						return false;

					statement.Arguments.Add(nextArgument);
				}
			}

			if (!this.TryConsumeToken(TokenId.CloseParen))
				return false;

			// Once WITH is present at least one option is required; more follow only after commas.
			if (this.GetLookAheadTokenKind() == TokenId.With)
			{
				this.Advance();

				RaisErrorOption firstOption;
				if (!this.ParseRaiseErrorOption(out firstOption))
					return false;

				statement.RaiseOptions.Add(firstOption);

				while (this.GetLookAheadTokenKind() == TokenId.Comma)
				{
					this.Advance();

					RaisErrorOption nextOption;
					if (!this.ParseRaiseErrorOption(out nextOption))
						return false;

					statement.RaiseOptions.Add(nextOption);
				}
			}
		}
		else if (this.GetLookAheadTokenKind() == TokenId.IntegerLiteral)
		{
			// Legacy form: the number is read by ParseNameLiteral into Severity, and the message
			// expression follows without a comma.
			NumericLiteral number;
			if (!this.ParseNameLiteral(out number))
				return false;
			statement.Severity = number;
			statement.SetFlag(true);

			SqlExpression message;
			if (!this.ParseOrExpression(out message))
				return false;
			statement.Message = message;
		}
		else
			return false;

		statement.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Maps LOG, NOWAIT or SETERROR to a RaisErrorOption; for any other token option stays Invalid,
	/// nothing is consumed and false is returned.
	/// </summary>
	private bool ParseRaiseErrorOption(out RaisErrorOption option)
	{
		option = RaisErrorOption.Invalid;

		TokenId Id = this.GetLookAheadTokenKind();

		switch (Id)
		{
			case TokenId.Log:
				{
					this.Advance();
					option = RaisErrorOption.Log;
					break;
				}

			case TokenId.Nowait:
				{
					this.Advance();
					option = RaisErrorOption.NoWait;
					break;
				}

			case TokenId.Seterror:
				{
					this.Advance();
					option = RaisErrorOption.SetError;
					break;
				}

			default:
				return false;
		}

		return true;
	}

	/// <summary>
	/// Parses expr [TO expr] into First and Second; with no TO, Second stays unset and the span
	/// ends at the first expression.
	/// </summary>
	private bool ParseExpressionRange(out PairNode11 range)
	{
		range = new PairNode11(this.LookAheadToken.TextRange);

		SqlExpression start;
		if (!this.ParseOrExpression(out start))
			return false;
		range.First = start;

		if (this.GetLookAheadTokenKind() == TokenId.To)
		{
			this.Advance();

			SqlExpression end;
			if (!this.ParseOrExpression(out end))
				return false;
			range.Second = end;
		}

		range.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Consumes a leading keyword already matched by the caller, then requires '=' and an
	/// identifier or variable kept on Operand.
	/// </summary>
	private bool ParseEqualsName(out SingleChildNode5 node)
	{
		node = new SingleChildNode5(this.LookAheadToken.TextRange);
		this.Advance();

		if (!this.TryConsumeToken(TokenId.Equality))
			return false;

		SimpleName name;
		if (!this.ParseIdentifierOrVariable(out name))
			return false;

		node.Operand = name;

		node.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Consumes exactly one token of any kind and wraps its text and range, so the caller must have
	/// checked the token; it never returns false.
	/// </summary>
	private bool ParseTextToken(out RealLiteral2 literal)
	{
		this.Advance();

		literal = new RealLiteral2(this.TokenText, this.Token.TextRange);
		literal.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Consumes a leading keyword already matched by the caller, then reads [TOP (expr)] element [,
	/// element ...] FROM name [INTO identifier] [WHERE ...]. TOP requires parentheses here, and at
	/// least one element must come before FROM.
	/// </summary>
	private bool ParseTopTargetClause(out ForStatement statement)
	{
		statement = new ForStatement(this.LookAheadToken.TextRange);
		this.Advance();

		if (this.GetLookAheadTokenKind() == TokenId.Top)
		{
			this.Advance();

			if (!this.TryConsumeToken(TokenId.OpenParen))
				return false;

			SqlExpression top;
			if (!this.ParseOrExpression(out top))
				return false;
			statement.Source = top;

			if (!this.TryConsumeToken(TokenId.CloseParen))
				return false;
		}

		AssignmentNode2 firstElement;
		if (!this.ParseSelectElement(out firstElement))
			return false;
		statement.Items.Add(firstElement);

		while (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			this.Advance();

			AssignmentNode2 nextElement;
			if (!this.ParseSelectElement(out nextElement))
				return false;
			statement.Items.Add(nextElement);
		}

		if (!this.TryConsumeToken(TokenId.From))
			return false;

		FullyQualifiedNameNode target;
		if (!this.ParseMultiPartIdentifier(out target))
			return false;
		statement.Target = target;

		// INTO takes an identifier read by ParseStringIdentifier and kept on Filter; the WHERE
		// clause below goes on Alias.
		if (this.GetLookAheadTokenKind() == TokenId.Into)
		{
			this.Advance();

			SimpleName into;
			if (!this.ParseStringIdentifier(out into))
				return false;
			statement.Filter = into;
		}

		if (this.GetLookAheadTokenKind() == TokenId.Where)
		{
			WhereClause2 where;
			if (!this.ParseWhereClause(out where))
				return false;
			statement.Alias = where;
		}

		statement.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Consumes a leading keyword, then an optional WITH OVERRIDE that calls SetEnabled(true); WITH
	/// followed by anything else fails after WITH has been consumed.
	/// </summary>
	private bool ParseWithFlag(out FlaggedStatement4 statement)
	{
		statement = new FlaggedStatement4(this.LookAheadToken.TextRange);
		this.Advance();

		if (this.GetLookAheadTokenKind() == TokenId.With)
		{
			this.Advance();

			if (!this.TryConsumeToken(TokenId.Override))
				return false;

			statement.SetEnabled(true);
		}

		statement.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses RENAME DATABASE [::] old TO new or RENAME OBJECT [::] name {TO newname | COLUMN old
	/// TO new}. The leading keyword is consumed unconditionally, so the caller must have matched
	/// it.
	/// </summary>
	private bool ParseRenameClause(out RenameStatement2 statement)
	{
		statement = new RenameStatement2(this.LookAheadToken.TextRange);
		this.Advance();

		TokenId Id = this.GetLookAheadTokenKind();
		switch (Id)
		{
			case TokenId.Database:
				{
					this.Advance();
					statement.SetRenameKind(RenameType.Database);

					// The class separator is read as two separate Colon tokens; a single colon
					// followed by anything else fails.
					if (this.GetLookAheadTokenKind() == TokenId.Colon)
					{
						this.Advance();

						if (!this.TryConsumeToken(TokenId.Colon))
							return false;
					}


					SimpleName oldName;
					if (!this.ParseIdentifier(out oldName))
						return false;
					statement.TableClause = oldName;

					if (!this.TryConsumeToken(TokenId.To))
						return false;

					SimpleName newName;
					if (!this.ParseIdentifier(out newName))
						return false;
					statement.ColumnClause = newName;
					break;
				}

			case TokenId.Object:
				{
					this.Advance();
					// The kind is set to Table first and changed to TableColumn only when COLUMN
					// follows the name.
					statement.SetRenameKind(RenameType.Table);

					if (this.GetLookAheadTokenKind() == TokenId.Colon)
					{
						this.Advance();

						if (!this.TryConsumeToken(TokenId.Colon))
							return false;
					}

					FullyQualifiedNameNode objectName;
					if (!this.ParseMultiPartIdentifier(out objectName))
						return false;
					// The object name is parked on NewName until the next keyword shows its role;
					// in the TO case the following name goes on OldName.
					statement.NewName = objectName;

					Id = this.GetLookAheadTokenKind();
					switch (Id)
					{
						case TokenId.To:
							{
								this.Advance();

								FullyQualifiedNameNode newObjectName;
								if (!this.ParseMultiPartIdentifier(out newObjectName))
									return false;
								statement.OldName = newObjectName;
								break;
							}

						case TokenId.Column:
							{
								// COLUMN moves the object name from NewName to TargetName and
								// clears NewName, so a column rename never carries an object-level
								// name on NewName. For RENAME OBJECT::t COLUMN a TO b, TargetName
								// is t, SchemaClause is a and ObjectTypeClause is b.
								this.Advance();
								statement.SetRenameKind(RenameType.TableColumn);
								statement.TargetName = statement.NewName;
								statement.NewName = null;

								SimpleName oldColumnName;
								if (!this.ParseIdentifier(out oldColumnName))
									return false;
								statement.SchemaClause = oldColumnName;
								if (!this.TryConsumeToken(TokenId.To))
									return false;
								SimpleName newColumnName;
								if (!this.ParseIdentifier(out newColumnName))
									return false;
								statement.ObjectTypeClause = newColumnName;
								break;
							}

						default:
							return false;
					}

					break;
				}

			default:
				return false;
		}

		statement.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// COMPRESS_ALL_ROW_GROUPS = ON|OFF fills PrimaryValue and LOB_COMPACTION = ON|OFF fills
	/// SecondaryValue, so one option node only ever has one of them set.
	/// </summary>
	private bool ParseReorganizeOption(out ReorganizeIndexOptionNode option)
	{
		option = new ReorganizeIndexOptionNode(this.LookAheadToken.TextRange);

		switch (this.GetLookAheadTokenKind())
		{
			case TokenId.Compress_All_Row_Groups:
				{
					this.Advance();
					option.SetOptionType(ReorganizeIndexOptionType.CompressAllRowGroups);
					if (!this.TryConsumeToken(TokenId.Equality))
						return false;

					OnOffOptionNode value;
					if (!this.ParseOnOffOption(out value))
						return false;
					option.PrimaryValue = value;
					break;
				}

			case TokenId.Lob_Compaction:
				{
					this.Advance();
					option.SetOptionType(ReorganizeIndexOptionType.LobCompaction);

					if (!this.TryConsumeToken(TokenId.Equality))
						return false;

					OnOffOptionNode value;
					if (!this.ParseOnOffOption(out value))
						return false;
					option.SecondaryValue = value;
					break;
				}

			default:
				{
					return false;
				}
		}

		option.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads one or more result columns separated by commas, with no surrounding parentheses; those
	/// are left to the caller.
	/// </summary>
	private bool ParseColumnDefinitionList(out ColumnListNode2 list)
	{
		list = new ColumnListNode2(this.LookAheadToken.TextRange);

		JoinNode firstColumn;
		if (!this.ParseResultColumn(out firstColumn))
			return false;
		list.Columns.Add(firstColumn);

		while (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			this.Advance();

			JoinNode nextColumn;
			if (!this.ParseResultColumn(out nextColumn))
				return false;
			list.Columns.Add(nextColumn);
		}

		list.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads name data-type [COLLATE collation] [NOT NULL | NULL], with the name on Left, the type
	/// on Alias and the collation on Right. NOT NULL calls SetSnapshot(true) and NULL calls
	/// SetSnapshot(false); when neither follows, SetSnapshot is not called, so the node keeps
	/// whatever value it was built with.
	/// </summary>
	private bool ParseResultColumn(out JoinNode column)
	{
		column = new JoinNode(this.LookAheadToken.TextRange);

		SimpleName name;
		if (!this.ParseIdentifier(out name))
			return false;
		column.Left = name;

		DataTypeReference dataType;
		if (!this.ParseDataType(out dataType))
			return false;
		column.Alias = dataType;

		if (this.GetLookAheadTokenKind() == TokenId.Collate)
		{
			this.Advance();

			SimpleName collation;
			if (!this.ParseIdentifier(out collation))
				return false;
			column.Right = collation;
		}

		// There is no default case: any other token simply ends the column without being consumed.
		TokenId Id = this.GetLookAheadTokenKind();
		switch (Id)
		{
			case TokenId.Not:
				{
					this.Advance();
					if (!this.TryConsumeToken(TokenId.Null))
						return false;
					column.SetSnapshot(true);
					break;
				}

			case TokenId.Null:
				{
					this.Advance();
					column.SetSnapshot(false);
					break;
				}
		}

		column.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses one result set definition: a parenthesized list of one or more columns, AS OBJECT
	/// name, AS TYPE name, or AS FOR XML. In the column case the type is set only after the first
	/// column parses, and each AS form with a name stores it on its own body slot.
	/// </summary>
	private bool ParseResultSetsDefinition(out ResultSetsDefinition definition)
	{
		definition = new ResultSetsDefinition(this.LookAheadToken.TextRange);

		TokenId Id = this.GetLookAheadTokenKind();
		switch (Id)
		{
			case TokenId.OpenParen:
				{
					this.Advance();

					JoinNode firstColumn;
					if (!this.ParseResultColumn(out firstColumn))
						return false;
					definition.Columns.Add(firstColumn);
					definition.SetResultSetsDefinitionType(ResultSetsDefinitionType.Columns);

					while (this.GetLookAheadTokenKind() == TokenId.Comma)
					{
						this.Advance();

						JoinNode nextColumn;
						if (!this.ParseResultColumn(out nextColumn))
							return false;
						definition.Columns.Add(nextColumn);
					}

					if (!this.TryConsumeToken(TokenId.CloseParen))
						return false;
					break;
				}

			case TokenId.As:
				{
					this.Advance();

					Id = this.GetLookAheadTokenKind();
					switch (Id)
					{
						case TokenId.Object:
							{
								this.Advance();
								definition.SetResultSetsDefinitionType(ResultSetsDefinitionType.AsObject);

								FullyQualifiedNameNode objectName;
								if (!this.ParseMultiPartIdentifier(out objectName))
									return false;
								definition.FirstBody = objectName;
								break;
							}

						case TokenId.Type:
							{
								this.Advance();
								definition.SetResultSetsDefinitionType(ResultSetsDefinitionType.AsType);

								FullyQualifiedNameNode typeName;
								if (!this.ParseMultiPartIdentifier(out typeName))
									return false;
								definition.SecondBody = typeName;
								break;
							}

						case TokenId.For:
							{
								this.Advance();
								if (!this.TryConsumeToken(TokenId.Xml))
									return false;
								definition.SetResultSetsDefinitionType(ResultSetsDefinitionType.AsForXml);
								break;
							}

						default:
							return false;
					}

					break;
				}

			default:
				return false;
		}

		definition.EndOffset = this.Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads one resumable index option: MAXDOP = number, MAX_DURATION = expr [MINUTES], or
	/// WAIT_AT_LOW_PRIORITY.
	/// </summary>
	private bool ParseResumableIndexOption(out ResumableIndexOptionNode option)
	{
		option = new ResumableIndexOptionNode(this.LookAheadToken.TextRange);

		TokenId Id = this.GetLookAheadTokenKind();
		switch (Id)
		{
			case TokenId.Maxdop:
				{
					this.Advance();
					option.SetResumableOption(ResumableIndexOptionType.MaxDop);
					if (!this.TryConsumeToken(TokenId.Equality))
						return false;

					NumericLiteral maxDop;
					if (!this.ParseNameLiteral(out maxDop))
						return false;

					option.Options = maxDop;

					break;
				}

			case TokenId.Max_Duration:
				{
					this.Advance();
					option.SetResumableOption(ResumableIndexOptionType.MaxDuration);
					if (!this.TryConsumeToken(TokenId.Equality))
						return false;

					SqlExpression duration;
					if (!this.ParseOrExpression(out duration))
						return false;
					option.Body = duration;

					// The MINUTES unit is optional and consumed without being recorded, so
					// MAX_DURATION = 30 and MAX_DURATION = 30 MINUTES build the same node apart
					// from EndOffset.
					if (this.GetLookAheadTokenKind() == TokenId.Minutes)
						this.Advance();

					break;
				}

			// No Advance here: the WAIT_AT_LOW_PRIORITY token is still the lookahead when
			// ParseWaitAtLowPriority starts, and the option type is set only after that call
			// succeeds.
			case TokenId.Wait_At_Low_Priority:
				{
					AbortAfterWaitStatement wait;
					if (!this.ParseWaitAtLowPriority(out wait))
						return false;
					option.Name = wait;
					option.SetResumableOption(ResumableIndexOptionType.Wait);
					break;
				}

			default:
				{
					return false;
				}
		}

		option.EndOffset = this.Token.EndOffset;
		return true;
	}
}
