using System.Collections.Generic;
using System.Collections.Immutable;
using Parser;
using Parser.Base;
using Parser.TSQL.Base;
/// <summary>
///  Contains T-SQL parsing methods.
/// </summary>
internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
	private bool ParseExecuteStatement(out ExecuteAsStatement result)
	{
		// Contract Start

		result = new ExecuteAsStatement(this.LookAheadToken.TextRange);

		// -|EXECUTE intrinsic-function-call

		if (ExecuteKeywordTokens[(int)this.LookAheadToken.Id] != 0)
		{
			this.Advance();
		}
		else
		{
			return false;
		}

		switch (GetLookAheadTokenKind())
		{
			case TokenId.As:
				{
					// -|EXECUTE intrinsic-function-call AS 
					//  ( LOGIN  |  USER  )  = 'name' 

					this.Advance();
					switch (GetLookAheadTokenKind())
					{
						case TokenId.User:
						case TokenId.Login:
							{
								switch (GetLookAheadTokenKind())
								{
									case TokenId.User:
										{
											this.Advance();

											result.SetExecuteAsWhat(ExecuteAsWhat.User);
											break;
										}
									case TokenId.Login:
										{
											this.Advance();

											result.SetExecuteAsWhat(ExecuteAsWhat.Login);
											break;
										}
									default:
										{
											return false;
										}
								}

								if (!this.TryConsumeToken(TokenId.Equality)) return false;

								QuotedStringLiteral principalName;
								if (!this.ParseStringOperand(out principalName)) return false;
								result.Alias = principalName;
								break;
							}
						default:
							{
								// @as_who := enum_as_execute_who





								switch (GetLookAheadTokenKind())
								{
									case TokenId.StringLiteral:
										{
											// @as_who := /* single-quoted-string */ string


											{
												QuotedStringLiteral userName;
												if (!ParseStringOperand(out userName)) return false;
												result.Alias = userName;
											}

											result.SetExecuteAsWhat(ExecuteAsWhat.User);
											break;
										}
									case TokenId.Caller:
										{
											this.Advance();

											result.SetExecuteAsWhat(ExecuteAsWhat.Caller);
											break;
										}
									default:
										{
											return false;
										}
								}
								break;
							}
					}
					break;
				}
			default:
				{
					// -|EXECUTE intrinsic-function-call
					//  WITH parameter { options, ... } 
					//   

					if (ModuleCallStartTokens[(int)this.LookAheadToken.Id] != 0 || this.AheadIsLocalVariableAssign() || this.AheadIsIdentifier())
					{
						if (this.AheadIsLocalVariableAssign())
						{
							// @return_status := variable '='
							{
								SimpleName returnStatus;
								if (!ParseStringIdentifier(out returnStatus)) return false;
								result.Principal = returnStatus;
							}
							if (!this.TryConsumeToken(TokenId.Equality)) return false;
						}

						FullyQualifiedNameNode moduleName;
						if (!this.ParseColumnReference(out moduleName)) return false;
						result.Options = moduleName;
						if (ArgumentStartTokens[(int)this.LookAheadToken.Id] != 0 || this.AheadIsIdentifier() || this.AheadIsTableFunctionCall() || this.AheadIsExpressionStart() || this.AheadIsLocalVariableAssign() || this.AheadIsStatementKeyword() || this.AheadIsRankingFunctionCall())
						{
							FlaggedPairNode4 argument;
							if (!this.ParseEventSourceItem(out argument)) return false;
							result.Arguments.Add(argument);
							while (this.GetLookAheadTokenKind() == TokenId.Comma)
							{
								// syntax_toml.data_arguments := syntax_toml.data_arguments ',' syntax_toml.data_argument

								this.Advance();
								{
									FlaggedPairNode4 nextArgument;
									if (!this.ParseEventSourceItem(out nextArgument)) return false;
									result.Arguments.Add(nextArgument);
								}
							}
						}

						if (this.GetLookAheadTokenKind() == TokenId.With)
						{
							this.Advance();



							ExecuteOptionsNode option;
							if (!this.ParseExecuteOption(out option)) return false;
							result.Clauses.Add(option);
							while (this.GetLookAheadTokenKind() == TokenId.Comma)
							{
								// options := options ',' option

								this.Advance();
								{
									ExecuteOptionsNode nextOption;
									if (!this.ParseExecuteOption(out nextOption)) return false;
									result.Clauses.Add(nextOption);
								}
							}
						}
					}

					// |    '(' expression ')'   !Do - EXECUTE includes: feature
					else if (this.GetLookAheadTokenKind() == TokenId.OpenParen)
					{
						this.Advance();



						result.SetExecuteAsWhat(ExecuteAsWhat.Expression);
						if (ArgumentStartTokens[(int)this.LookAheadToken.Id] != 0 || this.AheadIsIdentifier() || this.AheadIsTableFunctionCall() || this.AheadIsExpressionStart() || this.AheadIsLocalVariableAssign() || this.AheadIsStatementKeyword() || this.AheadIsRankingFunctionCall())
						{
							FlaggedPairNode4 argument;
							if (!this.ParseEventSourceItem(out argument)) return false;
							result.Arguments.Add(argument);
							while (this.GetLookAheadTokenKind() == TokenId.Comma)
							{
								// syntax_toml.data_arguments := syntax_toml.data_arguments ',' syntax_toml.data_argument

								this.Advance();
								{
									FlaggedPairNode4 nextArgument;
									if (!this.ParseEventSourceItem(out nextArgument)) return false;
									result.Arguments.Add(nextArgument);
								}
							}
						}

						if (!this.TryConsumeToken(TokenId.CloseParen)) return false;

						if (this.GetLookAheadTokenKind() == TokenId.As)
						{
							this.Advance();



							switch (GetLookAheadTokenKind())
							{
								case TokenId.User:
									{
										this.Advance();

										if (!this.TryConsumeToken(TokenId.Equality)) return false;

										QuotedStringLiteral userName;
										if (!this.ParseStringOperand(out userName)) return false;
										result.Alias = userName;
										break;
									}
								case TokenId.Login:
									{
										// '(' expression ')'   !Do - EXECUTE includes: feature /* dynamic */. | 'login' '=' single-quoted-string

										this.Advance();

										if (!this.TryConsumeToken(TokenId.Equality)) return false;

										QuotedStringLiteral loginName;
										if (!this.ParseStringOperand(out loginName)) return false;
										result.Name = loginName;
										break;
									}
								default:
									{
										return false;
									}
							}
						}

						// | (execute_as_ident_colon? from_execute_at? execute_options?)?
						if (this.GetLookAheadTokenKind() == TokenId.At)
						{
							this.Advance();



							switch (GetLookAheadTokenKind())
							{
								case TokenId.Data_Source:
									{
										// from_execute_at := 'data_source' ident_dict

										this.Advance();

										// ident_dict := ident_chain ('.' id_or_string)?
										{
											SimpleName dataSource;
											if (!this.ParseObjectNameToken(out dataSource)) return false;
											result.Source = dataSource;
										}
										break;
									}
								default:
									{
										if (this.AheadIsIdentifier())
										{
											// from_execute_at := server  !Do - Linked server is stored using the <ident_dict> construct.



											// ident_dict := ident_chain ('.' id_or_string)?
											{
												SimpleName linkedServer;
												if (!this.ParseObjectNameToken(out linkedServer)) return false;
												result.Destination = linkedServer;
											}
										}
										else
										{
											return false;
										}
										break;
									}
							}
						}
					}
					else
					{
						return false;
					}
					break;
				}
		}
		// Contract End

		result.EndOffset = Token.EndOffset; 
		return true;
	}

	private bool ParseExecuteAsClause(out ExecuteAsClause result)
	{
		// Contract Start

		result = new ExecuteAsClause(this.LookAheadToken.TextRange);

		// execute_as_func := EXECUTE AS as_type

		if (ExecuteKeywordTokens[(int)this.LookAheadToken.Id] != 0)
		{
			this.Advance();
		}
		else
		{
			return false;
		}

		if (!this.TryConsumeToken(TokenId.As)) return false;

		// as_type := 'CALLER' | 'SELF' | 'OWNER' | string
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Caller:



				// as_type := 'CALLER'
				this.Advance();
				result.SetExecuteAsType(ExecuteAsType.Caller);
				break;
			case TokenId.Self:
				// as_type := 'SELF'
				this.Advance();
				result.SetExecuteAsType(ExecuteAsType.Self);
				break;
			case TokenId.Owner:



				// as_type := 'OWNER'
				this.Advance();
				result.SetExecuteAsType(ExecuteAsType.Owner);
				break;
			case TokenId.StringLiteral:



				// as_type := /* single-quoted-string */ 'string'




				{
					QuotedStringLiteral principalName;
					if (!ParseStringOperand(out principalName)) return false;
					result.Principal = principalName;
				}
				result.SetExecuteAsType(ExecuteAsType.LiteralName);
				break;
			default:
				{
					return false;
				}
		}
		// Contract End

		result.EndOffset = Token.EndOffset;
		return true;
	}

	private bool ParseExecuteOption(out ExecuteOptionsNode result)
	{
		result = new ExecuteOptionsNode(this.LookAheadToken.TextRange);

		switch (GetLookAheadTokenKind())
		{
			case TokenId.Recompile:
				{
					// option := recompile_option

					this.Advance();


					result.SetOptionType(ExecuteOptionType.Recompile);
					break;
				}
			case TokenId.Result:
				{
					// option := result_sets_option

					this.Advance();
					if (!this.TryConsumeToken(TokenId.Sets)) return false;



					switch (GetLookAheadTokenKind())
					{
						case TokenId.OpenParen:
							{
								// result_sets_option := RESULT SETS '(' result_set_definition (',' result_set_definition)* ')'

								this.Advance();


								result.SetOptionType(ExecuteOptionType.ResultSets);
								{
									ResultSetsDefinition definition;
									if (!this.ParseResultSetsDefinition(out definition)) return false;
									result.Options.Add(definition);
								}
								while (this.GetLookAheadTokenKind() == TokenId.Comma)
								{
									// result_set_definitions := result_set_definitions ',' result_set_definition

									this.Advance();
									{
										ResultSetsDefinition nextDefinition;
										if (!this.ParseResultSetsDefinition(out nextDefinition)) return false;
										result.Options.Add(nextDefinition);
									}
								}

								if (!this.TryConsumeToken(TokenId.CloseParen)) return false;
								break;
							}
						default:
							{
								// result_sets_option := RESULT SETS ( NONE | UNDEFINED )




								switch (GetLookAheadTokenKind())
								{
									case TokenId.None:
										{
											this.Advance();

											result.SetOptionType(ExecuteOptionType.ResultSetsNone);
											break;
										}
									case TokenId.Undefined:
										{
											this.Advance();
											result.SetOptionType(ExecuteOptionType.ResultSetsUndefined);
											break;
										}
									default:
										{
											return false;
										}
								}
								break;
							}
					}
					break;
				}
			default:
				{
					return false;
				}
		}
		result.EndOffset = Token.EndOffset;
		return true;
	}

	private bool ParseVariableAssignment(out WrappedNode2 result)
	{
		result = new WrappedNode2(this.LookAheadToken.TextRange);

		// keyword '(' query ')'

		this.Advance();



		if (!this.TryConsumeToken(TokenId.OpenParen)) return false;

		{
			QueryExpressionNode query;
			if (!this.ParseSelectQueryBody(out query)) return false;
			result.Inner2 = query;
		}
		if (!this.TryConsumeToken(TokenId.CloseParen)) return false;
		result.EndOffset = Token.EndOffset;
		return true;
	}

	private bool ParseOrExpression(out SqlExpression result)
	{
		result = null;
		int _start = this.LookAheadToken.StartOffset;

		// disjunction := disjunction OR condition
		{
			SqlExpression _childNode_;
			if (!this.ParseSearchCondition(out _childNode_)) { result = null; return false; }
			result = _childNode_;
		}
		while (this.GetLookAheadTokenKind() == TokenId.Or)
		{
			// disjunction := disjunction OR condition   !CS - Binary OR
			BinaryExpression2 _node_ = new BinaryExpression2(RangeFrom(_start));
			_node_.SetOperatorType(OperatorType.Or);


			_node_.Left = result;
			if (!this.TryConsumeToken(TokenId.Or)) { return false; }
			{
				SqlExpression _childNode_;
				if (!this.ParseSearchCondition(out _childNode_)) { return false; }
				_node_.Right = _childNode_;
			}
			result = _node_;
		}

		result.EndOffset = Token.EndOffset;
		// Contract End
		return true;
	}

	private bool ParseExpressionList(out System.Collections.Generic.List<SqlExpression> result)
	{
		// Contract Start

		result = new System.Collections.Generic.List<SqlExpression>();

		// expression_list := expression
		{
			SqlExpression _firstClauseNode_;
			if (!this.ParseOrExpression(out _firstClauseNode_)) { return false; }
			result.Add(_firstClauseNode_);
		}
		while (this.GetLookAheadTokenKind() == TokenId.Comma)
		{
			// expression_list := expression_list ',' expression   !CS - Expression list
			this.Advance();
			{
				SqlExpression _childNode_;
				if (!this.ParseOrExpression(out _childNode_)) { return false; }
				result.Add(_childNode_);
			}
		}
		// Contract End

		return true;
	}

	private bool ParseExpressionOrDefault(out SqlExpression result)
	{
		// Contract Start

		result = null;

		if (this.GetLookAheadTokenKind() == TokenId.Default)
		{
			// value := DEFAULT
			this.Advance();

			result = new SimpleNode(Token.TextRange);
		}
		else
		{
			// value := expression

			if (ExpressionStartTokens[(int)this.LookAheadToken.Id] != 0 || this.AheadIsIdentifier() || this.AheadIsTableFunctionCall() || this.AheadIsExpressionStart() || this.AheadIsStatementKeyword() || this.AheadIsRankingFunctionCall())
			{
				{
					SqlExpression _node_;
					if (!this.ParseOrExpression(out _node_)) { result = null; return false; }
					result = _node_;
				}
			}
			else
			{
				return false;
			}
		}
		// Contract End

		result.EndOffset = Token.EndOffset;
		return true;
	}
}
