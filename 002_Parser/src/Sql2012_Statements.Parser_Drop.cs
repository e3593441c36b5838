/*
 * Turns the tokens of a DROP statement into a syntax tree node, with one node type for each kind
 * of object being dropped. ParseDropStatement consumes the leading keyword and peeks at the next
 * token. For two-word object kinds such as EXTERNAL, PARTITION or SERVER, it consumes that word as
 * well and peeks again, then hands off to exactly one per-kind parser. Each per-kind parser starts
 * its node at the range of the lookahead token it is entered on, consumes that keyword, and reads
 * the rest of its clause through the shared token cursor (Advance, TryConsumeToken,
 * GetLookAheadTokenKind). It then stamps the node's end from the last consumed token. Every parser
 * reports failure by returning false, and the shown code never rewinds tokens it has already
 * consumed.
 */
using System;
using System.Collections.Generic;
using Parser.TSQL.Base.Ast;
using Parser.Base;
using Parser.TSQL.Base;
using System.Diagnostics.CodeAnalysis;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
	/// <summary>
	/// Entry point for a whole DROP statement: the lookahead picks the object kind and the matching
	/// per-kind parser fills result. On every failing path result is still default, because it is
	/// assigned only after a per-kind parser succeeds, and the method returns false before
	/// EndOffset is touched. Nested switches handle kinds whose first word is ambiguous, and a
	/// final default branch covers the keywords late in the alphabet.
	/// </summary>
	[SuppressMessage("Style", "IDE0060:Remove unused parameter", Justification="In cases where the method bodies are emitted for very few rules, dependent on the grammar, some parameters go unused.")]
	private bool ParseDropStatement(out Statement result)
	{
		result = default;
		#region ""DROP""
		// Consumes the DROP keyword. The object-kind keyword after it is only peeked here, not
		// consumed, because each per-kind parser consumes it itself and uses its text range as the
		// start of its node.
		Advance();
		var m001 = GetLookAheadTokenKind();
		bool m000;
		switch (m001)
		{
			case TokenId.Aggregate:
			{
				if (!ParseDropAggregate(out ChildStatement2 body001))
				{
					return false;
				}
				result = body001;
				break;
			}
			case TokenId.Application:
			{
				if (!ParseApplicationRole(out WrappedStatement7 body002))
				{
					return false;
				}
				result = body002;
				break;
			}
			case TokenId.Assembly:
			{
				if (!ParseDropAssembly(out ConditionalBlockStatement2 body003))
				{
					return false;
				}
				result = body003;
				break;
			}
			case TokenId.Asymmetric:
			{
				if (!ParseDropAsymmetricKey(out OptionalStatement body004))
				{
					return false;
				}
				result = body004;
				break;
			}
			case TokenId.Availability:
			{
				if (!ParseDropAvailabilityGroup(out NamedFlagStatement body005))
				{
					return false;
				}
				result = body005;
				break;
			}
			case TokenId.Broker:
			{
				if (!ParseBrokerPriority(out WrappedStatement3 body006))
				{
					return false;
				}
				result = body006;
				break;
			}
			case TokenId.Certificate:
			{
				if (!ParseCertificate(out WrappedValueStatement body007))
				{
					return false;
				}
				result = body007;
				break;
			}
			case TokenId.Column:
			{
				// COLUMN alone cannot pick a parser, so it is consumed here and the sub-parsers
				// start at ENCRYPTION or MASTER. Any other word ends the whole parse with false
				// and result left at default.
				Advance();
				var m002 = GetLookAheadTokenKind();
				switch (m002)
				{
					case TokenId.Encryption:
					{
						if (!ParseColumnEncryptionKey(out ClauseStatement body008))
						{
							return false;
						}
						result = body008;
						break;
					}
					case TokenId.Master:
					{
						if (!ParseColumnMasterKey(out ContentStatement body009))
						{
							return false;
						}
						result = body009;
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case TokenId.Contract:
			{
				if (!ParseContract(out WrappedStatement6 body010))
				{
					return false;
				}
				result = body010;
				break;
			}
			case TokenId.Credential:
			{
				if (!ParseCredential(out WrapperStatement2 body011))
				{
					return false;
				}
				result = body011;
				break;
			}
			case TokenId.Cryptographic:
			{
				if (!ParseCryptographicProvider(out WrapperStatement6 body012))
				{
					return false;
				}
				result = body012;
				break;
			}
			case TokenId.Database:
			{
				// After DATABASE is consumed, AUDIT, ENCRYPTION and SCOPED select the special
				// forms. Anything else is tried as a plain list of database names.
				Advance();
				var m003 = GetLookAheadTokenKind();
				switch (m003)
				{
					case TokenId.Audit:
					{
						if (!ParseDatabaseAudit(out WrappedStatement4 body013))
						{
							return false;
						}
						result = body013;
						break;
					}
					case TokenId.Encryption:
					{
						if (!ParseDatabaseEncryptionKey(out ChildStatement body014))
						{
							return false;
						}
						result = body014;
						break;
					}
					case TokenId.Scoped:
					{
						if (!ParseDatabaseScopedCredential(out OptionStatement3 body015))
						{
							return false;
						}
						result = body015;
						break;
					}
					default:
					{
						// The name list is entered only when the next token is IF or an
						// identifier, so DROP DATABASE followed by another keyword or by
						// punctuation fails here. For "DROP DATABASE IF EXISTS a, b" the list
						// parser starts at IF, since DATABASE is already consumed.
						if (GetLookAheadTokenKind() == TokenId.If || AheadIsIdentifier())
						{
							if (!ParseDropDatabaseNames(out OptionStatement2 body016))
							{
								return false;
							}
							result = body016;
						}
						else
						{
							return false;
						}
						break;
					}
				}
				break;
			}
			case TokenId.Default:
			{
				if (!ParseDefault(out ItemListStatement2 body017))
				{
					return false;
				}
				result = body017;
				break;
			}
			case TokenId.Endpoint:
			{
				if (!ParseEndpoint(out StatementHolderNode body018))
				{
					return false;
				}
				result = body018;
				break;
			}
			case TokenId.External:
			{
				// EXTERNAL is consumed so that the following word (DATA, FILE, LANGUAGE, LIBRARY,
				// RESOURCE or TABLE) picks the sub-parser. An unknown word returns false.
				Advance();
				var m004 = GetLookAheadTokenKind();
				switch (m004)
				{
					case TokenId.Data:
					{
						if (!ParseExternalDataSource(out ReturnStatementNode body019))
						{
							return false;
						}
						result = body019;
						break;
					}
					case TokenId.File:
					{
						if (!ParseExternalFileFormat(out SingleChildStatement3 body020))
						{
							return false;
						}
						result = body020;
						break;
					}
					case TokenId.Language:
					{
						if (!ParseExternalLanguage(out ExpressionStatement body021))
						{
							return false;
						}
						result = body021;
						break;
					}
					case TokenId.Library:
					{
						if (!ParseExternalLibrary(out CompoundStatement7 body022))
						{
							return false;
						}
						result = body022;
						break;
					}
					case TokenId.Resource:
					{
						if (!ParseExternalResourcePool(out WrapperStatement4 body023))
						{
							return false;
						}
						result = body023;
						break;
					}
					case TokenId.Table:
					{
						if (!ParseExternalTable(out SingleChildStatement body024))
						{
							return false;
						}
						result = body024;
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case TokenId.Event:
			{
				// EVENT is consumed here, and NOTIFICATION or SESSION decides between the two
				// event parsers. Each of them starts at that second word.
				Advance();
				var m005 = GetLookAheadTokenKind();
				switch (m005)
				{
					case TokenId.Notification:
					{
						if (!ParseDropEventNotification(out DropEventNotificationStatement body025))
						{
							return false;
						}
						result = body025;
						break;
					}
					case TokenId.Session:
					{
						if (!ParseDropEventSession(out WrappedStatement10 body026))
						{
							return false;
						}
						result = body026;
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case TokenId.Fulltext:
			{
				// FULLTEXT is consumed, and CATALOG, INDEX or STOPLIST picks the parser. Any other
				// word returns false.
				Advance();
				var m006 = GetLookAheadTokenKind();
				switch (m006)
				{
					case TokenId.Catalog:
					{
						if (!ParseFulltextCatalog(out ContractStatement body027))
						{
							return false;
						}
						result = body027;
						break;
					}
					case TokenId.Index:
					{
						if (!ParseFulltextIndex(out TsqlWrapperStatement body028))
						{
							return false;
						}
						result = body028;
						break;
					}
					case TokenId.Stoplist:
					{
						if (!ParseFulltextStoplist(out WrapperStatement9 body029))
						{
							return false;
						}
						result = body029;
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case TokenId.Function:
			{
				if (!ParseDropFunctionList(out BlockStatement4 body030))
				{
					return false;
				}
				result = body030;
				break;
			}
			case TokenId.Index:
			{
				if (!ParseDropIndexList(out DropIndexStatement body031))
				{
					return false;
				}
				result = body031;
				break;
			}
			case TokenId.Login:
			{
				if (!ParseLogin(out SingleNameStatement body032))
				{
					return false;
				}
				result = body032;
				break;
			}
			case TokenId.Master:
			{
				if (!ParseMasterKey(out EmptyStatement3 body033))
				{
					return false;
				}
				result = body033;
				break;
			}
			case TokenId.Message:
			{
				if (!ParseMessageType(out WrappedStatement2 body034))
				{
					return false;
				}
				result = body034;
				break;
			}
			case TokenId.Partition:
			{
				// PARTITION is consumed, and FUNCTION or SCHEME picks the parser. Both read a
				// single-part name.
				Advance();
				var m007 = GetLookAheadTokenKind();
				switch (m007)
				{
					case TokenId.Function:
					{
						if (!ParsePartitionFunction(out OtherSingleChildStatement body035))
						{
							return false;
						}
						result = body035;
						break;
					}
					case TokenId.Scheme:
					{
						if (!ParsePartitionScheme(out SingleOperandStatement2 body036))
						{
							return false;
						}
						result = body036;
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case TokenId.Procedure:
			{
				if (!ParseProcedure(out ItemListStatement3 body037))
				{
					return false;
				}
				result = body037;
				break;
			}
			case TokenId.Queue:
			{
				if (!ParseQueue(out SingleChildStatement2 body038))
				{
					return false;
				}
				result = body038;
				break;
			}
			case TokenId.Remote:
			{
				if (!ParseDropRemoteServiceBinding(out TargetStatement body039))
				{
					return false;
				}
				result = body039;
				break;
			}
			case TokenId.Resource:
			{
				if (!ParseDropResourcePool(out WrapperStatement7 body040))
				{
					return false;
				}
				result = body040;
				break;
			}
			case TokenId.Role:
			{
				if (!ParseDropRole(out SkipStatementNode body041))
				{
					return false;
				}
				result = body041;
				break;
			}
			case TokenId.Route:
			{
				if (!ParseDropRoute(out BodyStatement body042))
				{
					return false;
				}
				result = body042;
				break;
			}
			case TokenId.Rule:
			{
				if (!ParseDropRule(out ListStatementNode body043))
				{
					return false;
				}
				result = body043;
				break;
			}
			case TokenId.Schema:
			{
				if (!ParseDropSchema(out SingleExpressionStatement2 body044))
				{
					return false;
				}
				result = body044;
				break;
			}
			case TokenId.Search:
			{
				if (!ParseDropSearchPropertyList(out SingleOperandStatement body045))
				{
					return false;
				}
				result = body045;
				break;
			}
			case TokenId.Security:
			{
				if (!ParseDropSecurityPolicy(out FlagStatement2 body046))
				{
					return false;
				}
				result = body046;
				break;
			}
			case TokenId.Sensitivity:
			{
				if (!ParseDropSensitivityClassification(out StatementBlock body047))
				{
					return false;
				}
				result = body047;
				break;
			}
			case TokenId.Sequence:
			{
				if (!ParseDropSequence(out TableListStatement body048))
				{
					return false;
				}
				result = body048;
				break;
			}
			case TokenId.Server:
			{
				// SERVER is consumed, and the second word decides between the audit forms and
				// ROLE.
				Advance();
				var m008 = GetLookAheadTokenKind();
				switch (m008)
				{
					case TokenId.Audit:
					{
						// AUDIT is consumed too, so the audit choice rests on a third token.
						// SPECIFICATION goes to the specification parser, which starts at that
						// token, and an identifier means a plain audit name. For "DROP SERVER
						// AUDIT a1", ParseDropServerAudit is entered with a1 as the lookahead
						// token.
						Advance();
						if (GetLookAheadTokenKind() == TokenId.Specification)
						{
							if (!ParseDropServerAuditSpecification(out ExpressionStatementNode body049))
							{
								return false;
							}
							result = body049;
						}
						else if (AheadIsIdentifier())
						{
							if (!ParseDropServerAudit(out WrappedStatement9 body050))
							{
								return false;
							}
							result = body050;
						}
						else
						{
							return false;
						}
						break;
					}
					case TokenId.Role:
					{
						if (!ParseDropServerRole(out SingleNameStatement2 body051))
						{
							return false;
						}
						result = body051;
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case TokenId.Service:
			{
				if (!ParseDropService(out WrapperStatement8 body052))
				{
					return false;
				}
				result = body052;
				break;
			}
			default:
			{
				// Kinds not matched by the outer switch land here. COUNTER and SIGNATURE are
				// tested first through the m000 flag and both lead to the signature parser. The
				// remaining keywords go through a second switch, and anything unmatched returns
				// false.
				var m009 = GetLookAheadTokenKind();
				if (m009 == TokenId.Counter || m009 == TokenId.Signature)
				{
					m000 = true;
				}
				else
				{
					m000 = false;
				}
				if (m000)
				{
					if (!ParseDropSignature(out ClauseNode3 body053))
					{
						return false;
					}
					result = body053;
				}
				else
				{
					var m010 = GetLookAheadTokenKind();
					switch (m010)
					{
						case TokenId.Statistics:
						{
							if (!ParseDropStatistics(out ItemListStatement body054))
							{
								return false;
							}
							result = body054;
							break;
						}
						case TokenId.Symmetric:
						{
							if (!ParseDropSymmetricKey(out FlaggedStatement body055))
							{
								return false;
							}
							result = body055;
							break;
						}
						case TokenId.Synonym:
						{
							if (!ParseDropSynonym(out OptionStatement4 body056))
							{
								return false;
							}
							result = body056;
							break;
						}
						case TokenId.Table:
						{
							if (!ParseDropTable(out DropStatement body057))
							{
								return false;
							}
							result = body057;
							break;
						}
						case TokenId.Trigger:
						{
							if (!ParseDropTrigger(out DropTriggerStatement body058))
							{
								return false;
							}
							result = body058;
							break;
						}
						case TokenId.Type:
						{
							if (!ParseDropType(out OptionalStatement2 body059))
							{
								return false;
							}
							result = body059;
							break;
						}
						case TokenId.User:
						{
							if (!ParseDropUser(out FlaggedStatement3 body060))
							{
								return false;
							}
							result = body060;
							break;
						}
						case TokenId.View:
						{
							if (!ParseDropView(out OptionStatement body061))
							{
								return false;
							}
							result = body061;
							break;
						}
						case TokenId.Workload:
						{
							// WORKLOAD is consumed so that GROUP or CLASSIFIER can pick the
							// parser, and each of them starts at that second word.
							Advance();
							var m011 = GetLookAheadTokenKind();
							switch (m011)
							{
								case TokenId.Group:
								{
									if (!ParseDropWorkloadGroup(out WrappedStatement5 body062))
									{
										return false;
									}
									result = body062;
									break;
								}
								case TokenId.Classifier:
								{
									if (!ParseDropWorkloadClassifier(out StatementWrapper2 body063))
									{
										return false;
									}
									result = body063;
									break;
								}
								default:
								{
									return false;
								}
							}
							break;
						}
						case TokenId.Xml:
						{
							if (!ParseDropXmlSchemaCollection(out WrappedStatement body064))
							{
								return false;
							}
							result = body064;
							break;
						}
						default:
						{
							return false;
						}
					}
				}
				break;
			}
		}
		// Sets the statement's end to the end of the last consumed token. This is the same token
		// each per-kind parser used for its own end offset just before returning.
		result.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}
	#region TransactSqlIIStatementProduction

	/// <summary>
	/// Handles DROP AGGREGATE [IF EXISTS] name. The node starts at the AGGREGATE token, which is
	/// consumed first. IF must be followed by EXISTS or the parse fails, and a complete IF EXISTS
	/// sets the node's active flag. The name may be multi-part, such as a schema-qualified name,
	/// and is stored as Child.
	/// </summary>
	private bool ParseDropAggregate(out ChildStatement2 body)
	{
		body = new ChildStatement2(LookAheadToken.TextRange);
		#region ""DROP"" ""AGGREGATE""
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
			{
				return false;
			}
			body.SetActive(true);
		}
		if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode identifier001))
		{
			return false;
		}
		body.Child = identifier001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles DROP APPLICATION ROLE name. APPLICATION is consumed, ROLE is then required, and a
	/// single-part name goes into Expression. If ROLE is missing, the parser returns false before
	/// reading any name.
	/// </summary>
	private bool ParseApplicationRole(out WrappedStatement7 body)
	{
		body = new WrappedStatement7(LookAheadToken.TextRange);
		#region ""DROP"" ""APPLICATION"" ""ROLE""
		Advance();
		if (!TryConsumeToken(TokenId.Role))
		{
			return false;
		}
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Expression = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles BROKER PRIORITY: PRIORITY must follow BROKER, and the single-part priority name is
	/// stored in Body.
	/// </summary>
	private bool ParseBrokerPriority(out WrappedStatement3 body)
	{
		body = new WrappedStatement3(LookAheadToken.TextRange);
		#region ""DROP"" ""BROKER"" ""PRIORITY""
		Advance();
		if (!TryConsumeToken(TokenId.Priority))
		{
			return false;
		}
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Body = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles DROP CERTIFICATE. It takes exactly one single-part name, stored as Value, with no IF
	/// EXISTS and no list.
	/// </summary>
	private bool ParseCertificate(out WrappedValueStatement body)
	{
		body = new WrappedValueStatement(LookAheadToken.TextRange);
		#region ""DROP"" ""CERTIFICATE""
		Advance();
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Value = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Reads one option of a clustered-constraint drop. Each case sets the option type before the =
	/// sign or the value is checked, so a node that fails to parse may already carry a type. MAXDOP
	/// = takes a full expression through ParseOrExpression into Constraint, and ONLINE = takes an
	/// on/off value into Index. An unknown leading token returns false.
	/// </summary>
	private bool ParseDropClusteredConstraintOption(out DropClusteredConstraintNode body)
	{
		body = new DropClusteredConstraintNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Maxdop:
			{
				#region ""MAXDOP""
				Advance();
				body.SetOption(DropClusteredConstraintOptionType.MaxDop);
				if (!TryConsumeToken(TokenId.Equality))
				{
					return false;
				}
				if (!ParseOrExpression(out SqlExpression expression001))
				{
					return false;
				}
				body.Constraint = expression001;
				break;
				#endregion
			}
			case TokenId.Online:
			{
				#region ""ONLINE""
				Advance();
				body.SetOption(DropClusteredConstraintOptionType.Online);
				if (!TryConsumeToken(TokenId.Equality))
				{
					return false;
				}
				if (!ParseOnOffOption(out OnOffOptionNode option001))
				{
					return false;
				}
				body.Index = option001;
				break;
				#endregion
			}
			case TokenId.Move:
			{
				#region ""MOVE"" ""TO""
				Advance();
				if (!TryConsumeToken(TokenId.To))
				{
					return false;
				}
				body.SetOption(DropClusteredConstraintOptionType.MoveTo);
				// The MOVE TO target is either an identifier or DEFAULT. An identifier goes into
				// Name, with at most one parenthesized identifier in Target; "MOVE TO fg1 (c1)"
				// gives Name fg1 and Target c1. DEFAULT is consumed but nothing is stored for it,
				// so Name stays unset.
				if (AheadIsIdentifier())
				{
					if (!ParseIdentifier2(out SimpleName identifier001))
					{
						return false;
					}
					body.Name = identifier001;
					if (GetLookAheadTokenKind() == TokenId.OpenParen)
					{
						Advance();
						if (!ParseIdentifier2(out SimpleName identifier002))
						{
							return false;
						}
						body.Target = identifier002;
						if (!TryConsumeToken(TokenId.CloseParen))
						{
							return false;
						}
					}
				}
				else if (GetLookAheadTokenKind() == TokenId.Default)
				{
					if (!TryConsumeToken(TokenId.Default))
					{
						return false;
					}
				}
				else
				{
					return false;
				}
				break;
				#endregion
			}
			default:
			{
				return false;
			}
		}
		body.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads one option inside the WITH list of a dropped index and accepts the same options as the
	/// constraint form plus FILESTREAM_ON. MAXDOP reads its value through ParseKeyword as a
	/// NumericLiteral into Limit, not as a general expression. The ONLINE value goes into Filter.
	/// The option type is set before the = sign is checked.
	/// </summary>
	private bool ParseDropClusteredIndexOption(out DropClusteredIndexNode body)
	{
		body = new DropClusteredIndexNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Maxdop:
			{
				#region ""MAXDOP""
				Advance();
				body.SetOptionType(DropClusteredIndexOptionType.MaxDop);
				if (!TryConsumeToken(TokenId.Equality))
				{
					return false;
				}
				if (!ParseKeyword(out NumericLiteral expression001))
				{
					return false;
				}
				body.Limit = expression001;
				break;
				#endregion
			}
			case TokenId.Online:
			{
				#region ""ONLINE""
				Advance();
				body.SetOptionType(DropClusteredIndexOptionType.Online);
				if (!TryConsumeToken(TokenId.Equality))
				{
					return false;
				}
				if (!ParseOnOffOption(out OnOffOptionNode option001))
				{
					return false;
				}
				body.Filter = option001;
				break;
				#endregion
			}
			case TokenId.Move:
			{
				#region ""MOVE"" ""TO""
				Advance();
				if (!TryConsumeToken(TokenId.To))
				{
					return false;
				}
				body.SetOptionType(DropClusteredIndexOptionType.MoveTo);
				// DEFAULT is tested before the identifier check. After DEFAULT is consumed, Alias
				// is filled by SimpleName.ReadIdentifier, so this form still leaves a name on the
				// node. For "MOVE TO ps (a, b)", Alias is ps and Targets holds a then b. An empty
				// "()" fails, because one identifier is required before the comma loop.
				if (GetLookAheadTokenKind() == TokenId.Default)
				{
					Advance();
					body.Alias = SimpleName.ReadIdentifier(this);
				}
				else if (AheadIsIdentifier())
				{
					if (!ParseIdentifier2(out SimpleName identifier001))
					{
						return false;
					}
					body.Alias = identifier001;
					if (GetLookAheadTokenKind() == TokenId.OpenParen)
					{
						Advance();
						if (!ParseIdentifier2(out SimpleName editsf))
						{
							return false;
						}
						body.Targets.Add(editsf);
						while (GetLookAheadTokenKind() == TokenId.Comma)
						{
							Advance();
							if (!ParseIdentifier2(out SimpleName gvs))
							{
								return false;
							}
							body.Targets.Add(gvs);
						}
						if (!TryConsumeToken(TokenId.CloseParen))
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
				#endregion
			}
			case TokenId.Filestream:
			{
				#region ""FILESTREAM_ON""
				// FILESTREAM must be followed by a separate On token. The target, either DEFAULT
				// through SimpleName.ReadIdentifier or a single identifier, goes into Remainder;
				// anything else returns false.
				Advance();
				if (!TryConsumeToken(TokenId.On))
				{
					return false;
				}
				body.SetOptionType(DropClusteredIndexOptionType.FileStreamOn);
				if (GetLookAheadTokenKind() == TokenId.Default)
				{
					Advance();
					body.Remainder = SimpleName.ReadIdentifier(this);
				}
				else if (AheadIsIdentifier())
				{
					if (!ParseIdentifier2(out SimpleName identifier002))
					{
						return false;
					}
					body.Remainder = identifier002;
				}
				else
				{
					return false;
				}
				break;
				#endregion
			}
			default:
			{
				return false;
			}
		}
		body.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// The dispatcher has already consumed COLUMN, so this node starts at ENCRYPTION. KEY is then
	/// required, and the single-part key name is stored as Literal.
	/// </summary>
	private bool ParseColumnEncryptionKey(out ClauseStatement body)
	{
		body = new ClauseStatement(LookAheadToken.TextRange);
		#region ""DROP"" ""COLUMN"" ""ENCRYPTION"" ""KEY""
		Advance();
		if (!TryConsumeToken(TokenId.Key))
		{
			return false;
		}
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Literal = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// The same shape as the encryption-key form: it starts at MASTER, which it consumes, requires
	/// KEY, and stores the key name as Content.
	/// </summary>
	private bool ParseColumnMasterKey(out ContentStatement body)
	{
		body = new ContentStatement(LookAheadToken.TextRange);
		#region ""DROP"" ""COLUMN"" ""MASTER"" ""KEY""
		Advance();
		if (!TryConsumeToken(TokenId.Key))
		{
			return false;
		}
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Content = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles DROP CONTRACT. The single-part contract name is stored in Body.
	/// </summary>
	private bool ParseContract(out WrappedStatement6 body)
	{
		body = new WrappedStatement6(LookAheadToken.TextRange);
		#region ""DROP"" ""CONTRACT""
		Advance();
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Body = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles DROP CREDENTIAL. It takes one single-part name into Inner, unlike the
	/// database-scoped form, which allows IF EXISTS and multi-part names.
	/// </summary>
	private bool ParseCredential(out WrapperStatement2 body)
	{
		body = new WrapperStatement2(LookAheadToken.TextRange);
		#region ""DROP"" ""CREDENTIAL""
		Advance();
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Inner = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles CRYPTOGRAPHIC PROVIDER: PROVIDER must follow CRYPTOGRAPHIC, and the single-part name
	/// goes into Inner.
	/// </summary>
	private bool ParseCryptographicProvider(out WrapperStatement6 body)
	{
		body = new WrapperStatement6(LookAheadToken.TextRange);
		#region ""DROP"" ""CRYPTOGRAPHIC"" ""PROVIDER""
		Advance();
		if (!TryConsumeToken(TokenId.Provider))
		{
			return false;
		}
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Inner = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Reads the list of database names. Unlike the other parsers it consumes no keyword first,
	/// because the dispatcher already consumed DATABASE, so the node starts at IF or at the first
	/// name. IF EXISTS sets the exclusive flag. At least one name is required and every comma must
	/// be followed by another name, so "a," fails while "IF EXISTS a, b" gives Options [a, b].
	/// </summary>
	private bool ParseDropDatabaseNames(out OptionStatement2 body)
	{
		body = new OptionStatement2(LookAheadToken.TextRange);
		#region ""DATABASE""|none
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
			{
				return false;
			}
			body.SetExclusive(true);
		}
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Options.Add(expression001);
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			if (!ParseIdentifier2(out SimpleName expression002))
			{
				return false;
			}
			body.Options.Add(expression002);
		}
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// DATABASE was consumed by the dispatcher, so this node starts at AUDIT. SPECIFICATION is then
	/// required, and the name goes into Inner.
	/// </summary>
	private bool ParseDatabaseAudit(out WrappedStatement4 body)
	{
		body = new WrappedStatement4(LookAheadToken.TextRange);
		#region ""DROP"" ""DATABASE"" ""AUDIT"" ""SPECIFICATION""
		Advance();
		if (!TryConsumeToken(TokenId.Specification))
		{
			return false;
		}
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Inner = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles DATABASE ENCRYPTION KEY, which carries no name. The parser only requires KEY after
	/// ENCRYPTION and records where the statement ends.
	/// </summary>
	private bool ParseDatabaseEncryptionKey(out ChildStatement body)
	{
		body = new ChildStatement(LookAheadToken.TextRange);
		#region ""DROP"" ""DATABASE"" ""ENCRYPTION"" ""KEY""
		Advance();
		if (!TryConsumeToken(TokenId.Key))
		{
			return false;
		}
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles DATABASE SCOPED CREDENTIAL. CREDENTIAL must follow SCOPED, and the optional IF
	/// EXISTS comes after it and sets the node's enabled flag. The credential name may be
	/// multi-part and is stored as Target.
	/// </summary>
	private bool ParseDatabaseScopedCredential(out OptionStatement3 body)
	{
		body = new OptionStatement3(LookAheadToken.TextRange);
		#region ""DROP"" ""DATABASE"" ""SCOPED"" ""CREDENTIAL""
		Advance();
		if (!TryConsumeToken(TokenId.Credential))
		{
			return false;
		}
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
			{
				return false;
			}
			body.SetIsEnabled(true);
		}
		if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode identifier001))
		{
			return false;
		}
		body.Target = identifier001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles DROP DEFAULT with optional IF EXISTS, which sets the node's flag, and one or more
	/// multi-part names. For example, "DROP DEFAULT IF EXISTS dbo.d1, d2" sets the flag and gives
	/// Items [dbo.d1, d2]. A trailing comma fails.
	/// </summary>
	private bool ParseDefault(out ItemListStatement2 body)
	{
		body = new ItemListStatement2(LookAheadToken.TextRange);
		#region ""DROP"" ""DEFAULT""
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
			{
				return false;
			}
			body.SetFlag(true);
		}
		if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode identifier001))
		{
			return false;
		}
		body.Items.Add(identifier001);
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode identifier002))
			{
				return false;
			}
			body.Items.Add(identifier002);
		}
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles DROP ENDPOINT. The single-part endpoint name is stored in Inner.
	/// </summary>
	private bool ParseEndpoint(out StatementHolderNode body)
	{
		body = new StatementHolderNode(LookAheadToken.TextRange);
		#region ""DROP"" ""ENDPOINT""
		Advance();
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Inner = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles EVENT NOTIFICATION: one or more notification names, a required ON, and then the
	/// scope. m100 holds the kind of the scope token. m101 first supplies the start range and is
	/// later reused to read the last consumed token for the end offset.
	/// </summary>
	private bool ParseDropEventNotification(out DropEventNotificationStatement body)
	{
		TokenId m100;
		var m101 = LookAheadToken;
		body = new DropEventNotificationStatement(m101.TextRange);
		#region ""DROP"" ""EVENT"" ""NOTIFICATION""
		Advance();
		if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode identifier001))
		{
			return false;
		}
		body.Events.Add(identifier001);
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode identifier002))
			{
				return false;
			}
			body.Events.Add(identifier002);
		}
		if (!TryConsumeToken(TokenId.On))
		{
			return false;
		}
		m100 = GetLookAheadTokenKind();
		switch (m100)
		{
			// DATABASE and SERVER take no further name, while QUEUE requires a single-part name
			// stored in Name. For "DROP EVENT NOTIFICATION n1, n2 ON QUEUE q", Events is [n1, n2],
			// the type is Queue and Name is q. Any other scope word returns false.
			case TokenId.Database:
			{
				Advance();
				body.SetNotificationType(DropEventNotificationType.Database);
				break;
			}
			case TokenId.Queue:
			{
				Advance();
				body.SetNotificationType(DropEventNotificationType.Queue);
				if (!ParseIdentifier2(out SimpleName expression001))
				{
					return false;
				}
				body.Name = expression001;
				break;
			}
			case TokenId.Server:
			{
				Advance();
				body.SetNotificationType(DropEventNotificationType.Server);
				break;
			}
			default:
			{
				return false;
			}
		}
		// Sets the end offset from the last consumed token through the temporaries, giving the
		// same result as the other parsers.
		var m102 = body;
		m101 = Token;
		m102.EndOffset = m101.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles EXTERNAL DATA SOURCE. The node starts at DATA, SOURCE is required, and the name goes
	/// into Body.
	/// </summary>
	private bool ParseExternalDataSource(out ReturnStatementNode body)
	{
		body = new ReturnStatementNode(LookAheadToken.TextRange);
		#region ""DROP"" ""EXTERNAL"" ""DATA"" ""SOURCE""
		Advance();
		if (!TryConsumeToken(TokenId.Source))
		{
			return false;
		}
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Body = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles EXTERNAL FILE FORMAT. FORMAT must follow FILE, and the single-part name is stored as
	/// Child.
	/// </summary>
	private bool ParseExternalFileFormat(out SingleChildStatement3 body)
	{
		body = new SingleChildStatement3(LookAheadToken.TextRange);
		#region ""DROP"" ""EXTERNAL"" ""FILE"" ""FORMAT""
		Advance();
		if (!TryConsumeToken(TokenId.Format))
		{
			return false;
		}
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Child = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles EXTERNAL LANGUAGE. The single-part language name is stored in Expression.
	/// </summary>
	private bool ParseExternalLanguage(out ExpressionStatement body)
	{
		body = new ExpressionStatement(LookAheadToken.TextRange);
		#region ""DROP"" ""EXTERNAL"" ""LANGUAGE""
		Advance();
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Expression = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles EXTERNAL LIBRARY with an optional AUTHORIZATION clause. The library name goes into
	/// First, and the owner goes into Second only when AUTHORIZATION is present; without it Second
	/// is never assigned.
	/// </summary>
	private bool ParseExternalLibrary(out CompoundStatement7 body)
	{
		body = new CompoundStatement7(LookAheadToken.TextRange);
		#region ""DROP"" ""EXTERNAL"" ""LIBRARY""
		Advance();
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.First = expression001;
		if (GetLookAheadTokenKind() == TokenId.Authorization)
		{
			Advance();
			if (!ParseIdentifier2(out SimpleName expression002))
			{
				return false;
			}
			body.Second = expression002;
		}
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles EXTERNAL RESOURCE POOL. POOL must follow RESOURCE, and the name goes into Body.
	/// </summary>
	private bool ParseExternalResourcePool(out WrapperStatement4 body)
	{
		body = new WrapperStatement4(LookAheadToken.TextRange);
		#region ""DROP"" ""EXTERNAL"" ""RESOURCE"" ""POOL""
		Advance();
		if (!TryConsumeToken(TokenId.Pool))
		{
			return false;
		}
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Body = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles EXTERNAL TABLE. The table name may be multi-part and is stored in Inner.
	/// </summary>
	private bool ParseExternalTable(out SingleChildStatement body)
	{
		body = new SingleChildStatement(LookAheadToken.TextRange);
		#region ""DROP"" ""EXTERNAL"" ""TABLE""
		Advance();
		if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode identifier001))
		{
			return false;
		}
		body.Inner = identifier001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles FULLTEXT CATALOG. The single-part catalog name is stored in Inner.
	/// </summary>
	private bool ParseFulltextCatalog(out ContractStatement body)
	{
		body = new ContractStatement(LookAheadToken.TextRange);
		#region ""DROP"" ""FULLTEXT"" ""CATALOG""
		Advance();
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Inner = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles FULLTEXT INDEX. There is no index name: ON is required and is followed by the
	/// multi-part name of the table, stored in Body.
	/// </summary>
	private bool ParseFulltextIndex(out TsqlWrapperStatement body)
	{
		body = new TsqlWrapperStatement(LookAheadToken.TextRange);
		#region ""DROP"" ""FULLTEXT"" ""INDEX""
		Advance();
		if (!TryConsumeToken(TokenId.On))
		{
			return false;
		}
		if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode identifier001))
		{
			return false;
		}
		body.Body = identifier001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles FULLTEXT STOPLIST. The single-part stoplist name is stored as Child.
	/// </summary>
	private bool ParseFulltextStoplist(out WrapperStatement9 body)
	{
		body = new WrapperStatement9(LookAheadToken.TextRange);
		#region ""DROP"" ""FULLTEXT"" ""STOPLIST""
		Advance();
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Child = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles DROP FUNCTION. An optional IF EXISTS sets the enabled flag, followed by one or more
	/// multi-part names collected into Statements in source order.
	/// </summary>
	private bool ParseDropFunctionList(out BlockStatement4 body)
	{
		body = new BlockStatement4(LookAheadToken.TextRange);
		#region ""DROP"" ""FUNCTION""
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
			{
				return false;
			}
			body.SetEnabled(true);
		}
		if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode identifier001))
		{
			return false;
		}
		body.Statements.Add(identifier001);
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode identifier002))
			{
				return false;
			}
			body.Statements.Add(identifier002);
		}
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles DROP INDEX. An optional IF EXISTS sets the flagged flag, followed by one or more
	/// index items separated by commas. Each item is parsed by ParseIndexItem, so every item can
	/// carry its own ON table and WITH options.
	/// </summary>
	private bool ParseDropIndexList(out DropIndexStatement body)
	{
		body = new DropIndexStatement(LookAheadToken.TextRange);
		#region ""DROP"" ""INDEX""
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
			{
				return false;
			}
			body.SetFlagged(true);
		}
		if (!ParseIndexItem(out RangeNode indexClause001))
		{
			return false;
		}
		body.Items.Add(indexClause001);
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			if (!ParseIndexItem(out RangeNode indexClause002))
			{
				return false;
			}
			body.Items.Add(indexClause002);
		}
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Reads one dropped index: the index name into Start, then an optional ON table into End. The
	/// WITH options are looked for only after ON, so "ix WITH (...)" stops after ix and leaves WITH
	/// unconsumed for the caller.
	/// </summary>
	private bool ParseIndexItem(out RangeNode body)
	{
		body = new RangeNode(LookAheadToken.TextRange);
		if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode identifier001))
		{
			return false;
		}
		body.Start = identifier001;
		if (GetLookAheadTokenKind() == TokenId.On)
		{
			Advance();
			if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode identifier002))
			{
				return false;
			}
			body.End = identifier002;
			// WITH requires parentheses around one or more comma-separated options. For "ix ON
			// dbo.t WITH (ONLINE = ON, MAXDOP = 2)", Start is ix, End is dbo.t, and Items holds
			// two option nodes.
			if (GetLookAheadTokenKind() == TokenId.With)
			{
				Advance();
				if (!TryConsumeToken(TokenId.OpenParen))
				{
					return false;
				}
				if (!ParseDropClusteredIndexOption(out DropClusteredIndexNode option001))
				{
					return false;
				}
				body.Items.Add(option001);
				while (GetLookAheadTokenKind() == TokenId.Comma)
				{
					Advance();
					if (!ParseDropClusteredIndexOption(out DropClusteredIndexNode option002))
					{
						return false;
					}
					body.Items.Add(option002);
				}
				if (!TryConsumeToken(TokenId.CloseParen))
				{
					return false;
				}
			}
		}
		body.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Handles DROP LOGIN. The single-part login name is stored as Target.
	/// </summary>
	private bool ParseLogin(out SingleNameStatement body)
	{
		body = new SingleNameStatement(LookAheadToken.TextRange);
		#region ""DROP"" ""LOGIN""
		Advance();
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Target = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles DROP MASTER KEY, which carries no name. The parser only requires KEY after MASTER.
	/// </summary>
	private bool ParseMasterKey(out EmptyStatement3 body)
	{
		body = new EmptyStatement3(LookAheadToken.TextRange);
		#region ""DROP"" ""MASTER"" ""KEY""
		Advance();
		if (!TryConsumeToken(TokenId.Key))
		{
			return false;
		}
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles MESSAGE TYPE. TYPE must follow MESSAGE, and the single-part name goes into Inner.
	/// </summary>
	private bool ParseMessageType(out WrappedStatement2 body)
	{
		body = new WrappedStatement2(LookAheadToken.TextRange);
		#region ""DROP"" ""MESSAGE"" ""TYPE""
		Advance();
		if (!TryConsumeToken(TokenId.Type))
		{
			return false;
		}
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Inner = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles PARTITION FUNCTION. The node starts at FUNCTION, since PARTITION was consumed by the
	/// dispatcher, and the name is stored as Child.
	/// </summary>
	private bool ParsePartitionFunction(out OtherSingleChildStatement body)
	{
		body = new OtherSingleChildStatement(LookAheadToken.TextRange);
		#region ""DROP"" ""PARTITION"" ""FUNCTION""
		Advance();
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Child = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles PARTITION SCHEME. The node starts at SCHEME, and the single-part scheme name is
	/// stored as Operand.
	/// </summary>
	private bool ParsePartitionScheme(out SingleOperandStatement2 body)
	{
		body = new SingleOperandStatement2(LookAheadToken.TextRange);
		#region ""DROP"" ""PARTITION"" ""SCHEME""
		Advance();
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Operand = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles DROP PROCEDURE. An optional IF EXISTS sets the distinct flag, followed by one or
	/// more multi-part names in Items; "DROP PROCEDURE dbo.p1, p2" gives two items and leaves the
	/// flag unset.
	/// </summary>
	private bool ParseProcedure(out ItemListStatement3 body)
	{
		body = new ItemListStatement3(LookAheadToken.TextRange);
		#region ""DROP"" ""PROCEDURE""
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
			{
				return false;
			}
			body.SetDistinct(true);
		}
		if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode identifier001))
		{
			return false;
		}
		body.Items.Add(identifier001);
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode identifier002))
			{
				return false;
			}
			body.Items.Add(identifier002);
		}
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	/// <summary>
	/// Handles DROP QUEUE. It takes exactly one single-part name, stored in Inner, with no IF
	/// EXISTS and no list.
	/// </summary>
	private bool ParseQueue(out SingleChildStatement2 body)
	{
		body = new SingleChildStatement2(LookAheadToken.TextRange);
		#region ""DROP"" ""QUEUE""
		Advance();
		if (!ParseIdentifier2(out SimpleName expression001))
		{
			return false;
		}
		body.Inner = expression001;
		body.EndOffset = Token.EndOffset;
		#endregion
		return true;
	}

	#endregion TransactSqlIIStatementProduction
}
