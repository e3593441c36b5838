/*
 * Parses the ALTER statements of T-SQL into syntax tree nodes by recursive descent over the
 * lexer's token stream. ParseAlterStatement consumes ALTER, reads one or two more keywords and
 * hands control to a parser for that statement; several of those parsers are defined here. Each
 * parser follows the same contract: it starts its node at the look-ahead token's text range and
 * reads tokens with Advance or TryConsumeToken. It returns false at the first token it cannot
 * accept, and on success sets the node's EndOffset to the end of Token. Nothing here moves the
 * position back after a false result, so tokens read before the failure stay consumed.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

sealed partial class TSqlClauseParser(BaseLexer lexer) : TSqlSemanticLookahead(lexer)
{
	/// <summary>
	/// Static, so every parser instance shares this one array.
	/// </summary>
	internal static bool[] TokenFlags = new bool[]{false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, true, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false, false};

	/// <summary>
	/// Parses "name = expression", for example "SIZE = 10": the name goes to Left and the
	/// expression, read by ParseOrExpression, goes to Right. It fails if the '=' is missing, and
	/// then ret holds only the name.
	/// </summary>
	bool ParseKeyValueOption(out PairNode8 ret)
	{
		// The node starts where the option's name begins, so its range covers the whole pair once
		// EndOffset is set.
		ret = new PairNode8(LookAheadToken.TextRange);

		if (!ParseObjectNameToken(out var name))
			return false;

		ret.Left = name;

		if (!TryConsumeToken(TokenId.Equality))
			return false;

		if (!ParseOrExpression(out var value))
			return false;

		ret.Right = value;
		ret.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts exactly one of fifteen algorithm keywords and consumes it. The node keeps only the
	/// source range, not which keyword it was, so a caller that needs the algorithm must read it
	/// from the text at that range. Any other token returns false without consuming anything.
	/// </summary>
	bool ParseEncryptionAlgorithm(out PunctuationNode ret)
	{
		ret = new PunctuationNode(LookAheadToken.TextRange);

		switch (GetLookAheadTokenKind())
		{
			case TokenId.Rsa_4096:
			{
				Advance();
				break;
			}
			case TokenId.Rsa_3072:
			{
				Advance();
				break;
			}
			case TokenId.Rsa_2048:
			{
				Advance();
				break;
			}
			case TokenId.Rsa_1024:
			{
				Advance();
				break;
			}
			case TokenId.Rsa_512:
			{
				Advance();
				break;
			}
			case TokenId.Des:
			{
				Advance();
				break;
			}
			case TokenId.Triple_Des:
			{
				Advance();
				break;
			}
			case TokenId.Triple_Des_3Key:
			{
				Advance();
				break;
			}
			case TokenId.Rc2:
			{
				Advance();
				break;
			}
			case TokenId.Rc4:
			{
				Advance();
				break;
			}
			case TokenId.Rc4_128:
			{
				Advance();
				break;
			}
			case TokenId.Desx:
			{
				Advance();
				break;
			}
			case TokenId.Aes_128:
			{
				Advance();
				break;
			}
			case TokenId.Aes_192:
			{
				Advance();
				break;
			}
			case TokenId.Aes_256:
			{
				Advance();
				break;
			}
			default:
				return false;
		}

		// Token is now the algorithm keyword just consumed, so the node covers that single token.
		ret.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Entry point for every ALTER statement, called with ALTER as the look-ahead token. It picks a
	/// sub-parser from the keyword that follows and, for DATABASE, EXTERNAL, FULLTEXT, PARTITION,
	/// RESOURCE and SERVER, from the keyword after that. On false, ret stays null, because it is
	/// assigned only after a sub-parser succeeds. Callers must therefore check the result before
	/// using ret.
	/// </summary>
	bool ParseAlterStatement(out Statement ret)
	{
		ret = null!;

		// Consumes ALTER, so each branch below sees the object-kind keyword as look-ahead.
		Advance();

		TokenId tokenKind = GetLookAheadTokenKind();

		// PROC and PROCEDURE are both accepted here and lead to the same parser.
		if (tokenKind is TokenId.Proc or TokenId.Procedure)
		{
			if (!ParseAlterProcedure(out var procedure))
				return false;
			ret = procedure;
		}
		else
		{
			switch (tokenKind)
			{
				case TokenId.Function:
				{
					if (!ParseAlterFunction(out var function))
						return false;
					ret = function;
					break;
				}
				case TokenId.Trigger:
				{
					if (!ParseAlterTrigger(out var trigger))
						return false;
					ret = trigger;
					break;
				}
				case TokenId.View:
				{
					if (!ParseAlterView(out var view))
						return false;
					ret = view;
					break;
				}
				// TABLE is consumed here, before ParseAlterTable is called. Most other branches
				// leave their keyword in place, because their parsers advance past it themselves,
				// as ParseAlterApplicationRole does.
				case TokenId.Table:
				{
					Advance();
					if (!ParseAlterTable(out var table))
						return false;
					ret = table;
					break;
				}
				case TokenId.Schema:
				{
					if (!ParseAlterSchema(out var schema))
						return false;
					ret = schema;
					break;
				}
				case TokenId.Application:
				{
					if (!ParseAlterApplicationRole(out var appRole))
						return false;
					ret = appRole;
					break;
				}
				case TokenId.Assembly:
				{
					if (!ParseAlterAssembly(out var assembly))
						return false;
					ret = assembly;
					break;
				}
				case TokenId.Asymmetric:
				{
					if (!ParseAlterAsymmetricKey(out var asymmetricKey))
						return false;
					ret = asymmetricKey;
					break;
				}
				case TokenId.Authorization:
				{
					if (!ParseAlterAuthorization(out var authorization))
						return false;
					ret = authorization;
					break;
				}
				case TokenId.Availability:
				{
					if (!ParseAlterAvailabilityGroup(out var availability))
						return false;
					ret = availability;
					break;
				}
				case TokenId.Broker:
				{
					if (!ParseAlterBroker(out var broker))
						return false;
					ret = broker;
					break;
				}
				case TokenId.Certificate:
				{
					if (!ParseAlterCertificate(out var certificate))
						return false;
					ret = certificate;
					break;
				}
				case TokenId.Column:
				{
					if (!ParseAlterColumnEncryptionKey(out var columnEncryptionKey))
						return false;
					ret = columnEncryptionKey;
					break;
				}
				case TokenId.Credential:
				{
					if (!ParseAlterCredential(out var credential))
						return false;
					ret = credential;
					break;
				}
				case TokenId.Cryptographic:
				{
					if (!ParseAlterCryptographicProvider(out var cryptographicProvider))
						return false;
					ret = cryptographicProvider;
					break;
				}
				case TokenId.Database:
				{
					// Consumes DATABASE, so the inner switch reads the word after it. That word is
					// either a sub-kind keyword or the start of a plain ALTER DATABASE name.
					Advance();

					switch (GetLookAheadTokenKind())
					{
						case TokenId.Audit:
						{
							if (!ParseAlterDatabaseAuditSpec(out var databaseAuditSpec))
								return false;
							ret = databaseAuditSpec;
							break;
						}
						case TokenId.Compatibility:
						{
							if (!ParseCompatibilityLevel(out var databaseCompatLevel))
								return false;
							ret = databaseCompatLevel;
							break;
						}
						case TokenId.Encryption:
						{
							if (!ParseAlterDatabaseEncryptionKey(out var databaseEncryptionKey))
								return false;
							ret = databaseEncryptionKey;
							break;
						}
						// SCOPED needs one more keyword: CONFIGURATION or CREDENTIAL picks the
						// parser, and anything else fails.
						case TokenId.Scoped:
						{
							Advance();

							switch (GetLookAheadTokenKind())
							{
								case TokenId.Configuration:
								{
									if (!ParseScopedConfigurationOption(out var databaseConfig))
										return false;
									ret = databaseConfig;
									break;
								}
								case TokenId.Credential:
								{
									if (!ParseItemNameStatement(out var databaseCred))
										return false;
									ret = databaseCred;
									break;
								}
								default:
									return false;
							}
							break;
						}
						case TokenId.Database:
						{
							if (!ParseAlterDatabaseOperation(out var db))
								return false;
							ret = db;
							break;
						}
						// Any other look-ahead counts as the target of a plain ALTER DATABASE only
						// when it is CURRENT or an identifier. Either way the token is left for
						// ParseAlterDatabaseOperation to read.
						default:
						{
							if (GetLookAheadTokenKind() == TokenId.Current || AheadIsIdentifier())
							{
								if (!ParseAlterDatabaseOperation(out AlterDatabaseStatement alterDB))
									return false;
								ret = alterDB;
							}
							else
								return false;
							break;
						}
					}
					break;
				}
				case TokenId.Endpoint:
				{
					if (!ParseEndpointStatement(out var endpoint))
						return false;
					ret = endpoint;
					break;
				}
				case TokenId.Event:
				{
					if (!ParseAlterEvent(out var evt))
						return false;
					ret = evt;
					break;
				}
				case TokenId.External:
				{
					// Consumes EXTERNAL; the next keyword (DATA, LANGUAGE, LIBRARY or RESOURCE)
					// picks the parser, and that keyword is left in place for it.
					Advance();

					switch (GetLookAheadTokenKind())
					{
						case TokenId.Data:
						{
							if (!ParseExternalDataSourceStatement(out var externalDataSource))
								return false;
							ret = externalDataSource;
							break;
						}
						case TokenId.Language:
						{
							if (!ParseAlterExternalLanguageStatement(out var externalLanguage))
								return false;
							ret = externalLanguage;
							break;
						}
						case TokenId.Library:
						{
							if (!ParseAlterExternalLibrary(out var externalLib))
								return false;
							ret = externalLib;
							break;
						}
						case TokenId.Resource:
						{
							if (!ParseWorkloadGroupStatement(out var externalResPool))
								return false;
							ret = externalResPool;
							break;
						}
						default:
							return false;
					}
					break;
				}
				case TokenId.Fulltext:
				{
					// Consumes FULLTEXT; CATALOG, INDEX or STOPLIST then choose the parser, and
					// any other token fails.
					Advance();

					switch (GetLookAheadTokenKind())
					{
						case TokenId.Catalog:
						{
							if (!ParseAlterFulltextCatalog(out var ftCatalog))
								return false;
							ret = ftCatalog;
							break;
						}
						case TokenId.Index:
						{
							if (!ParseAlterFulltextIndex(out var ftIndex))
								return false;
							ret = ftIndex;
							break;
						}
						case TokenId.Stoplist:
						{
							if (!ParseAlterFulltextStoplist(out var ftStoplist))
								return false;
							ret = ftStoplist;
							break;
						}
						default:
							return false;
					}
					break;
				}
				case TokenId.Index:
				{
					if (!ParseAlterIndex(out var index))
						return false;
					ret = index;
					break;
				}
				case TokenId.Login:
				{
					if (!ParseAlterLogin(out var login))
						return false;
					ret = login;
					break;
				}
				case TokenId.Master:
				{
					if (!ParseAlterMasterKey(out var masterKey))
						return false;
					ret = masterKey;
					break;
				}
				case TokenId.Message:
				{
					if (!ParseAlterMessageType(out var messageType))
						return false;
					ret = messageType;
					break;
				}
				case TokenId.Partition:
				{
					// Consumes PARTITION; only FUNCTION and SCHEME follow it here.
					Advance();

					switch (GetLookAheadTokenKind())
					{
						case TokenId.Function:
						{
							if (!ParseAlterPartitionFunction(out var partFunc))
								return false;
							ret = partFunc;
							break;
						}
						case TokenId.Scheme:
						{
							if (!ParseAlterPartitionScheme(out var partScheme))
								return false;
							ret = partScheme;
							break;
						}
						default:
							return false;
					}
					break;
				}
				case TokenId.Queue:
				{
					if (!ParseAlterQueue(out var queue))
						return false;
					ret = queue;
					break;
				}
				case TokenId.Remote:
				{
					if (!ParseAlterRemoteServiceBinding(out var remoteServiceBinding))
						return false;
					ret = remoteServiceBinding;
					break;
				}
				case TokenId.Resource:
				{
					// Consumes RESOURCE; GOVERNOR and POOL are the only accepted follow-ups.
					Advance();

					switch (GetLookAheadTokenKind())
					{
						case TokenId.Governor:
						{
							if (!ParseAlterResourceGovernor(out var resourceGovernor))
								return false;
							ret = resourceGovernor;
							break;
						}
						case TokenId.Pool:
						{
							if (!ParseAlterResourcePool(out ValueListStatement resourcePool))
								return false;
							ret = resourcePool;
							break;
						}
						default:
							return false;
					}
					break;
				}
				case TokenId.Role:
				{
					if (!ParseAlterRole(out var role))
						return false;
					ret = role;
					break;
				}
				case TokenId.Route:
				{
					if (!ParseAlterRoute(out var route))
						return false;
					ret = route;
					break;
				}
				case TokenId.Search:
				{
					if (!ParseAlterSearchProperty(out var search))
						return false;
					ret = search;
					break;
				}
				case TokenId.Security:
				{
					if (!ParseAlterSecurityPolicy(out var securityPolicy))
						return false;
					ret = securityPolicy;
					break;
				}
				case TokenId.Sequence:
				{
					if (!ParseAlterSequence(out var sequence))
						return false;
					ret = sequence;
					break;
				}
				case TokenId.Server:
				{
					Advance();

					switch (GetLookAheadTokenKind())
					{
						case TokenId.Audit:
						{
							// Both SERVER and AUDIT have been consumed by this point. The next
							// token decides between the two audit forms: SPECIFICATION selects the
							// specification parser, and an identifier is taken as the name of the
							// audit itself.
							Advance();

							if (AheadIsTokenSequence(TokenId.Specification))
							{
								if (!ParseAlterServerAuditSpecification(out var serverAuditSpec))
									return false;
								ret = serverAuditSpec;
							}
							else if (AheadIsIdentifier())
							{
								if (!ParseAlterServerAuditStatement(out var serverAudit))
									return false;
								ret = serverAudit;
							}
							else
								return false;
							break;
						}
						case TokenId.Configuration:
						{
							if (!ParseAlterServerConfiguration(out var serverConfig))
								return false;
							ret = serverConfig;
							break;
						}
						case TokenId.Role:
						{
							if (!ParseAlterServerRoleStatement(out var serverRole))
								return false;
							ret = serverRole;
							break;
						}
						default:
							return false;
					}
					break;
				}
				case TokenId.Service:
				{
					// After SERVICE is consumed, MASTER selects the service master key form and an
					// identifier is taken as a service name. Both are tested against the same
					// look-ahead token.
					Advance();

					if (AheadIsTokenSequence(TokenId.Master))
					{
						if (!ParseAlterServiceMasterKeyStatement(out var serviceMasterKey))
							return false;
						ret = serviceMasterKey;
					}
					else if (AheadIsIdentifier())
					{
						if (!ParseAlterIndexClause(out var service))
							return false;
						ret = service;
					}
					else
						return false;
					break;
				}
				case TokenId.Symmetric:
				{
					if (!ParseAlterSymmetricKey(out var symKey))
						return false;
					ret = symKey;
					break;
				}
				case TokenId.User:
				{
					if (!ParseAlterUserStatement(out var user))
						return false;
					ret = user;
					break;
				}
				case TokenId.Workload:
				{
					if (!ParseAlterWorkloadGroupStatement(out var workloadGroup))
						return false;
					ret = workloadGroup;
					break;
				}
				case TokenId.Xml:
				{
					if (!ParseAlterXmlSchemaCollection(out var xmlSchemaColl))
						return false;
					ret = xmlSchemaColl;
					break;
				}
				default:
					return false;
			}
		}

		// Overrides whatever end the sub-parser recorded, so every statement ends at Token. For
		// example, ALTER APPLICATION ROLE r WITH NAME = s ends at s.
		ret.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses "APPLICATION ROLE name WITH item [, item ...]". It requires at least one item and
	/// stores the items in the order they appear. A trailing comma makes the next item parse fail,
	/// and then the whole statement fails.
	/// </summary>
	bool ParseAlterApplicationRole(out TsqlBatchStatement ret)
	{
		ret = new TsqlBatchStatement(LookAheadToken.TextRange);

		// Consumes APPLICATION, which ParseAlterStatement left as look-ahead.
		Advance();

		if (!TryConsumeToken(TokenId.Role))
			return false;

		if (!ParseObjectNameToken(out var role))
			return false;

		ret.Target = role;

		if (!TryConsumeToken(TokenId.With))
			return false;

		if (!ParseApplicationRoleItem(out var items))
			return false;

		ret.Items.Add(items);
		// Each comma must be followed by another item; the loop ends at the first token that is
		// not a comma.
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			if (!ParseApplicationRoleItem(out var item))
				return false;
			ret.Items.Add(item);
		}

		ret.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses one WITH item of ALTER APPLICATION ROLE. Each kind stores its value in a different
	/// slot: NAME puts an object name in Left, PASSWORD puts a string operand in Option, and
	/// DEFAULT_SCHEMA puts an object name in Right. The other slots stay unset.
	/// </summary>
	bool ParseApplicationRoleItem(out AlterApplicationRoleNode ret)
	{
		ret = new AlterApplicationRoleNode(LookAheadToken.TextRange);

		switch (GetLookAheadTokenKind())
		{
			case TokenId.Name:
			{
				Advance();

				// The item type is recorded before the '=' is checked, so a node returned with
				// false still shows which option was being read.
				ret.SetItemType(AlterApplicationRoleItemType.Name);
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				if (!ParseObjectNameToken(out var newName))
					return false;
				ret.Left = newName;
				break;
			}
			case TokenId.Password:
			{
				Advance();

				ret.SetItemType(AlterApplicationRoleItemType.Password);
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				if (!ParseStringOperand(out var newPass))
					return false;

				ret.Option = newPass;
				break;
			}
			case TokenId.Default_Schema:
			{
				Advance();

				ret.SetItemType(AlterApplicationRoleItemType.DefaultSchema);
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				if (!ParseObjectNameToken(out var defSchema))
					return false;

				ret.Right = defSchema;
				break;
			}
			default:
				return false;
		}

		ret.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts a value with an optional "AS alias". The slot used depends on the first token: a hex
	/// integer literal is read by ParseStringLiteralToken into Operator, and a string literal into
	/// TestExpression. In both cases an alias after AS, which must be a string operand, goes to
	/// UpperExpression. Without AS, UpperExpression stays unset and the node ends at the value.
	/// </summary>
	bool ParseAliasedItem(out BetweenPredicate2 ret)
	{
		Token startToken = LookAheadToken;
		ret = new BetweenPredicate2(startToken.TextRange);

		switch (GetLookAheadTokenKind())
		{
			case TokenId.HexIntegerLiteral:
			{
				if (!ParseStringLiteralToken(out var priority))
					return false;

				ret.Operator = priority;

				// AS is optional; when it is absent the parse still succeeds and stops right after
				// the value.
				if (GetLookAheadTokenKind() != TokenId.As)
					break;

				Advance();

				if (!ParseStringOperand(out var description))
					return false;

				ret.UpperExpression = description;
				break;
			}
			case TokenId.StringLiteral:
			{
				if (!ParseStringOperand(out var description))
					return false;

				ret.TestExpression = description;

				if (GetLookAheadTokenKind() != TokenId.As)
					break;

				Advance();

				if (!ParseStringOperand(out var alias))
					return false;

				ret.UpperExpression = alias;
				break;
			}
			default:
				return false;
		}

		ret.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Alter Broker
	/// </summary>
	bool ParseBrokerPriorityItem(out BrokerPriorityStatement ret)
	{
		// Parses one "option = value" item of a broker priority. The option keyword sets the item
		// type, and the value goes to ContractName, ServiceName, PriorityValue or PriorityOption.
		// For every option, ANY and DEFAULT are consumed without storing a value, so the value
		// slot stays null for them. For example, CONTRACT_NAME = ANY leaves ContractName null with
		// the type set to ContractName.
		ret = new BrokerPriorityStatement(LookAheadToken.TextRange);

		switch (GetLookAheadTokenKind())
		{
			case TokenId.Contract_Name:
			{
				Advance();

				ret.SetPriorityItemType(AlterBrokerPriorityItemType.ContractName);
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				// The identifier test runs before the ANY test, so a contract name is tried first.
				if (AheadIsIdentifier())
				{
					if (!ParseObjectNameToken(out var text))
						return false;
					ret.ContractName = text;
				}
				else if (GetLookAheadTokenKind() == TokenId.Any)
				{
					if (!TryConsumeToken(TokenId.Any))
						return false;
				}
				else
					return false;
				break;
			}
			case TokenId.Local_Service_Name:
			{
				Advance();

				ret.SetPriorityItemType(AlterBrokerPriorityItemType.LocalServiceName);
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				if (AheadIsIdentifier())
				{
					if (!ParseObjectNameToken(out var text))
						return false;
					ret.ServiceName = text;
				}
				else if (GetLookAheadTokenKind() == TokenId.Any)
				{
					if (!TryConsumeToken(TokenId.Any))
						return false;
				}
				else
					return false;
				break;
			}
			case TokenId.Remote_Service_Name:
			{
				Advance();

				ret.SetPriorityItemType(AlterBrokerPriorityItemType.RemoteServiceName);
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				// Unlike the local service name, the remote service name must be a string literal,
				// not an identifier.
				switch (GetLookAheadTokenKind())
				{
					case TokenId.StringLiteral:
					{
						if (!ParseStringOperand(out var remoteName))
							return false;

						ret.PriorityValue = remoteName;
						break;
					}
					case TokenId.Any:
					{
						Advance();
						break;
					}
					default:
						return false;
				}
				break;
			}
			case TokenId.Priority_Level:
			{
				Advance();

				ret.SetPriorityItemType(AlterBrokerPriorityItemType.PriorityLevel);
				if (!TryConsumeToken(TokenId.Equality))
					return false;

				switch (GetLookAheadTokenKind())
				{
					// The integer literal is read with ParseIdentifierToken, so PriorityOption
					// holds the token as written, not a converted number.
					case TokenId.IntegerLiteral:
					{
						if (!ParseIdentifierToken(out NumericLiteral priority))
							return false;

						ret.PriorityOption = priority;
						break;
					}
					case TokenId.Default:
					{
						Advance();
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

		ret.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses "CRYPTOGRAPHIC PROVIDER name" followed by exactly one action: FROM FILE = path,
	/// ENABLE or DISABLE. The provider name goes to First. Only the FROM FILE form fills Second,
	/// with the path string.
	/// </summary>
	bool ParseAlterCryptographicProvider(out AlterCryptographicProviderStatement ret)
	{
		ret = new AlterCryptographicProviderStatement(LookAheadToken.TextRange);

		// Consumes CRYPTOGRAPHIC, which ParseAlterStatement left as look-ahead.
		Advance();

		if (!TryConsumeToken(TokenId.Provider))
			return false;

		if (!ParseObjectNameToken(out var providerFac))
			return false;

		ret.First = providerFac;

		switch (GetLookAheadTokenKind())
		{
			case TokenId.From:
			{
				Advance();

				if (!TryConsumeToken(TokenId.File))
					return false;
				// The provider type is set after FILE is matched but before '=' is checked, so a
				// failure at '=' still leaves FromFile recorded.
				ret.SetProviderType(AlterCryptographicProviderType.FromFile);

				if (!TryConsumeToken(TokenId.Equality))
					return false;

				if (!ParseStringOperand(out var path))
					return false;

				ret.Second = path;
				break;
			}
			case TokenId.Enable:
			{
				Advance();
				ret.SetProviderType(AlterCryptographicProviderType.Enable);
				break;
			}
			case TokenId.Disable:
			{
				Advance();
				ret.SetProviderType(AlterCryptographicProviderType.Disable);
				break;
			}
			default:
				return false;
		}

		ret.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses the body of a plain ALTER DATABASE: a target, which is a database name or CURRENT,
	/// then one action (MODIFY, ADD, REMOVE, COLLATE or SET). Each action writes to its own
	/// numbered option slot or list. SetAlterType is called only for MODIFY NAME, COLLATE and SET,
	/// so the other actions leave the alter type at the node's default. That means callers must
	/// tell those actions apart by which slots are filled.
	/// </summary>
	bool ParseAlterDatabaseOperation(out AlterDatabaseStatement ret)
	{
		ret = new AlterDatabaseStatement(LookAheadToken.TextRange);

		if (AheadIsIdentifier())
		{
			// DB name
			if (!ParseObjectNameToken(out var dbName))
				return false;
			ret.FirstOption = dbName;
		}
		else if (GetLookAheadTokenKind() == TokenId.Current)
		{
			// With CURRENT, FirstOption stays null, which is how a null name marks the current
			// database.
			if (!TryConsumeToken(TokenId.Current))
				return false;
		}
		else
			return false;

		switch (GetLookAheadTokenKind())
		{
			case TokenId.Modify:
			{
				Advance();

				// FILE and FILEGROUP are the named cases; NAME is handled in the default branch,
				// and every other keyword after MODIFY fails.
				switch (GetLookAheadTokenKind())
				{
					case TokenId.File:
					{
						Advance();

						if (!ParseFileSpec(out var fileSpec))
							return false;

						ret.FileGroup = fileSpec;
						break;
					}
					case TokenId.Filegroup:
					{
						Advance();
						if (!ParseObjectNameToken(out var filegroup))
							return false;

						ret.SixthOption = filegroup;

						// Exactly one filegroup property must follow the filegroup name. Only the
						// NAME = newname form stores a value, in SeventhOption; the other keywords
						// are consumed without being recorded.
						switch (GetLookAheadTokenKind())
						{
							case TokenId.Readonly:
							{
								Advance();
								break;
							}
							case TokenId.Readwrite:
							{
								Advance();
								break;
							}
							case TokenId.Read_Only:
							{
								Advance();
								break;
							}
							case TokenId.Read_Write:
							{
								Advance();
								break;
							}
							case TokenId.Default:
							{
								Advance();
								break;
							}
							case TokenId.Name:
							{
								Advance();
								if (!TryConsumeToken(TokenId.Equality))
									return false;

								if (!ParseObjectNameToken(out var name))
									return false;

								ret.SeventhOption = name;
								break;
							}
							case TokenId.Autogrow_Single_File:
							{
								Advance();
								break;
							}
							case TokenId.Autogrow_All_Files:
							{
								Advance();
								break;
							}
							default:
								return false;
						}
						break;
					}
					default:
					{
						// MODIFY NAME = newname renames the database. The new name goes to
						// SecondOption and the alter type becomes ModifyName.
						if (GetLookAheadTokenKind() == TokenId.Name)
						{
							Advance();
							ret.SetAlterType(AlterDatabaseType.ModifyName);

							if (!TryConsumeToken(TokenId.Equality))
								return false;

							if (!ParseObjectNameToken(out var newDbName))
								return false;

							ret.SecondOption = newDbName;
						}
						else
							return false;
						break;
					}
				}

				break;
			}
			case TokenId.Add:
			{
				Advance();

				switch (GetLookAheadTokenKind())
				{
					case TokenId.File:
					{
						Advance();

						if (!ParseFileSpec(out var fileSpec))
							return false;

						ret.AddFileGroups.Add(fileSpec);
						// ADD FILE takes a comma-separated list of at least one file spec, all
						// collected in AddFileGroups in order.
						while (GetLookAheadTokenKind() == TokenId.Comma)
						{
							Advance();

							if (!ParseFileSpec(out var newFileSpec))
								return false;

							ret.AddFileGroups.Add(newFileSpec);
						}

						// The optional TO FILEGROUP clause must name a filegroup once TO is seen,
						// and that name goes to NinthOption.
						if (GetLookAheadTokenKind() == TokenId.To)
						{
							Advance();

							if (!TryConsumeToken(TokenId.Filegroup))
								return false;

							if (!ParseObjectNameToken(out var filegroup))
								return false;

							ret.NinthOption = filegroup;
						}
						break;
					}
					case TokenId.Log:
					{
						Advance();

						if (!TryConsumeToken(TokenId.File))
							return false;

						if (!ParseFileSpec(out var logFile))
							return false;

						// The ADD LOG FILE specs are collected in RemoveFileGroups, with the same
						// one-or-more comma list as ADD FILE.
						ret.RemoveFileGroups.Add(logFile);
						while (GetLookAheadTokenKind() == TokenId.Comma)
						{
							Advance();

							if (!ParseFileSpec(out var newLogFile))
								return false;

							ret.RemoveFileGroups.Add(newLogFile);
						}
						break;
					}
					case TokenId.Filegroup:
					{
						Advance();

						if (!ParseObjectNameToken(out var fileGroup))
							return false;
						ret.FifthOption = fileGroup;

						// CONTAINS is optional, but once it is present it must be followed by
						// FILESTREAM or MEMORY_OPTIMIZED_DATA. The keyword is consumed without
						// being stored.
						if (GetLookAheadTokenKind() == TokenId.Contains)
						{
							Advance();

							switch (GetLookAheadTokenKind())
							{
								case TokenId.Filestream:
								{
									Advance();
									break;
								}
								case TokenId.Memory_Optimized_Data:
								{
									Advance();
									break;
								}
								default:
									return false;
							}
						}
						break;
					}
					default:
						return false;
				}
				break;
			}
			case TokenId.Remove:
			{
				Advance();

				// REMOVE FILE stores the name in FourthOption and REMOVE FILEGROUP stores it in
				// EighthOption. Each takes exactly one name.
				switch (GetLookAheadTokenKind())
				{
					case TokenId.File:
					{
						Advance();

						if (!ParseObjectNameToken(out var fileName))
							return false;
						ret.FourthOption = fileName;
						break;
					}
					case TokenId.Filegroup:
					{
						Advance();

						if (!ParseObjectNameToken(out var filegroup))
							return false;
						ret.EighthOption = filegroup;
						break;
					}
					default:
						return false;
				}
				break;
			}
			case TokenId.Collate:
			{
				Advance();
				ret.SetAlterType(AlterDatabaseType.Collate);

				if (!ParseObjectNameToken(out var collationName))
					return false;

				ret.ThirdOption = collationName;
				break;
			}
			case TokenId.Set:
			{
				Advance();
				ret.SetAlterType(AlterDatabaseType.Set);

				// SET takes at least one option, parsed by ParseSetTermination; further options
				// are separated by commas and all go to Files in order.
				if (!ParseSetTermination(out var settermination))
					return false;

				ret.Files.Add(settermination);
				while (GetLookAheadTokenKind() == TokenId.Comma)
				{
					Advance();

					if (!ParseSetTermination(out var newSettermination))
						return false;

					ret.Files.Add(newSettermination);
				}

				// The optional WITH clause takes ROLLBACK AFTER n [SECONDS], ROLLBACK IMMEDIATE or
				// NO_WAIT. Only the AFTER count is stored, in TerminationOption. For example, "SET
				// a, b WITH ROLLBACK AFTER 10 SECONDS" puts two entries in Files and the 10 token
				// in TerminationOption, consumes SECONDS, and ends the statement there.
				if (GetLookAheadTokenKind() == TokenId.With)
				{
					Advance();

					switch (GetLookAheadTokenKind())
					{
						case TokenId.Rollback:
						{
							Advance();

							switch (GetLookAheadTokenKind())
							{
								case TokenId.After:
								{
									Advance();
									if (!ParseIdentifierToken(out NumericLiteral timeout))
										return false;

									ret.TerminationOption = timeout;
									// SECONDS is optional after the count; without it the
									// statement ends at the number.
									if (GetLookAheadTokenKind() == TokenId.Seconds)
										Advance();
									break;
								}
								case TokenId.Immediate:
								{
									Advance();
									break;
								}
								default:
									return false;
							}
							break;
						}
						case TokenId.No_Wait:
						{
							Advance();
							break;
						}
						default:
							return false;
					}
				}
				break;
			}
			default:
				return false;
		}

		ret.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses "COMPATIBILITY LEVEL value", called with COMPATIBILITY as look-ahead. The level is
	/// read with ParseObjectNameToken and stored in Operand as a token, not as a number.
	/// </summary>
	bool ParseCompatibilityLevel(out SingleOperandStatement3 ret)
	{
		ret = new SingleOperandStatement3(LookAheadToken.TextRange);

		// Consumes COMPATIBILITY, which the DATABASE branch of ParseAlterStatement left as
		// look-ahead.
		Advance();

		if (!TryConsumeToken(TokenId.Level))
			return false;

		if (!ParseObjectNameToken(out var compatLevel))
			return false;

		ret.Operand = compatLevel;
		ret.EndOffset = Token.EndOffset;
		return true;
	}
}
