internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
	/// <summary>
	/// The lexer goes to the base class. Every method below walks the token stream through
	/// LookAheadToken, Token, Advance and TryConsumeToken.
	/// </summary>
	internal AlterStatementParser(Parser.Base.BaseLexer lexer):base(lexer)
	{}
	internal static bool[] KeywordFlags = new bool[]{false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,true,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false,false};
	/// <summary>
	/// Parses "identifier = expression" into a pair. Like the other parsers here, it starts the
	/// node's span at the lookahead token before consuming anything and returns false at the first
	/// token that does not fit. On success it closes the span at the last consumed token. On
	/// failure the out node is still returned, partly filled, and any tokens already consumed stay
	/// consumed.
	/// </summary>
	private bool ParseNameValuePair(out PairNode8 pair)
	{
		pair=new PairNode8(LookAheadToken.TextRange);
		SimpleName name;
		if(!ParseIdentifier2(out name))
		{
			return false;
		}
		pair.Left=name;
		// The equals sign is mandatory: "x 5" fails here with Left already set.
		if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
		{
			return false;
		}
		SqlExpression value;
		// The right side is read as an expression rather than as a single literal token.
		if(!ParseOrExpression(out value))
		{
			return false;
		}
		pair.Right=value;
		// Token is now the last token of the value, so the pair's span covers the name, the equals
		// sign and the whole value.
		pair.EndOffset=Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Accepts exactly one of fifteen encryption algorithm keywords and consumes it. Every case
	/// does the same thing, so the node keeps only the text span of the keyword, and the algorithm
	/// that was written must be read from that span. Any other token returns false without
	/// consuming, which leaves the lookahead where it was for the caller.
	/// </summary>
	private bool ParseEncryptionAlgorithm(out PunctuationNode algorithm)
	{
		algorithm=new PunctuationNode(LookAheadToken.TextRange);
		switch(GetLookAheadTokenKind())
		{
			case Parser.TSQL.Base.TokenId.Rsa_4096:
			{
				Advance();
				break;
			}
			case Parser.TSQL.Base.TokenId.Rsa_3072:
			{
				Advance();
				break;
			}
			case Parser.TSQL.Base.TokenId.Rsa_2048:
			{
				Advance();
				break;
			}
			case Parser.TSQL.Base.TokenId.Rsa_1024:
			{
				Advance();
				break;
			}
			case Parser.TSQL.Base.TokenId.Rsa_512:
			{
				Advance();
				break;
			}
			case Parser.TSQL.Base.TokenId.Des:
			{
				Advance();
				break;
			}
			case Parser.TSQL.Base.TokenId.Triple_Des:
			{
				Advance();
				break;
			}
			case Parser.TSQL.Base.TokenId.Triple_Des_3Key:
			{
				Advance();
				break;
			}
			case Parser.TSQL.Base.TokenId.Rc2:
			{
				Advance();
				break;
			}
			case Parser.TSQL.Base.TokenId.Rc4:
			{
				Advance();
				break;
			}
			case Parser.TSQL.Base.TokenId.Rc4_128:
			{
				Advance();
				break;
			}
			case Parser.TSQL.Base.TokenId.Desx:
			{
				Advance();
				break;
			}
			case Parser.TSQL.Base.TokenId.Aes_128:
			{
				Advance();
				break;
			}
			case Parser.TSQL.Base.TokenId.Aes_192:
			{
				Advance();
				break;
			}
			case Parser.TSQL.Base.TokenId.Aes_256:
			{
				Advance();
				break;
			}
			default:
			{
				return false;
			}
		}
		// Start and end both come from the single algorithm token. For "AES_256" the span covers
		// just that word.
		algorithm.EndOffset=Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Entry point for an ALTER statement. It consumes ALTER, then dispatches on the next token,
	/// and for some groups on a second or third token, to a dedicated parser. Most sub-parsers are
	/// called with the lookahead still on their own leading keyword and consume it themselves. The
	/// dispatcher advances past it for TABLE, DATABASE, EXTERNAL, FULLTEXT, PARTITION, RESOURCE,
	/// SERVER and SERVICE. Any unrecognised keyword returns false with statement still null.
	/// </summary>
	private bool ParseAlterStatement(out Parser.TSQL.Base.Ast.Statement statement)
	{
		// Stays null unless a branch succeeds, because every failing path returns before the end
		// offset is set at the bottom.
		statement=null;
		// The lookahead is expected to be ALTER here; it is consumed without being checked.
		Advance();
		Parser.TSQL.Base.TokenId tokenKind=GetLookAheadTokenKind();
		// PROC and PROCEDURE are two spellings of the same statement, so both go to the procedure
		// parser, which sees whichever keyword was written.
		if(tokenKind==Parser.TSQL.Base.TokenId.Proc||tokenKind==Parser.TSQL.Base.TokenId.Procedure)
		{
			CompoundStatement8 procedure;
			if(!ParseAlterProcedure(out procedure))
			{
				return false;
			}
			statement=procedure;
		}
		else
		{
			// The lookahead has not moved since the PROC test, so this switch reads the same token
			// again.
			switch(GetLookAheadTokenKind())
			{
				case Parser.TSQL.Base.TokenId.Function:
				{
					CreateFunctionStatement2 function;
					if(!ParseAlterFunction(out function))
					{
						return false;
					}
					statement=function;
					break;
				}
				case Parser.TSQL.Base.TokenId.Trigger:
				{
					TriggerStatement2 trigger;
					if(!ParseAlterTrigger(out trigger))
					{
						return false;
					}
					statement=trigger;
					break;
				}
				case Parser.TSQL.Base.TokenId.View:
				{
					FlaggedStatement5 view;
					if(!ParseAlterView(out view))
					{
						return false;
					}
					statement=view;
					break;
				}
				case Parser.TSQL.Base.TokenId.Table:
				{
					// Unlike the neighbouring single-keyword cases, TABLE is consumed here, so
					// ParseAlterTable starts at the token after it.
					Advance();
					AlterTableStatement3 table;
					if(!ParseAlterTable(out table))
					{
						return false;
					}
					statement=table;
					break;
				}
				case Parser.TSQL.Base.TokenId.Schema:
				{
					SchemaTransferStatement schema;
					if(!ParseAlterSchema(out schema))
					{
						return false;
					}
					statement=schema;
					break;
				}
				case Parser.TSQL.Base.TokenId.Application:
				{
					TsqlBatchStatement applicationRole;
					if(!ParseAlterApplicationRole(out applicationRole))
					{
						return false;
					}
					statement=applicationRole;
					break;
				}
				case Parser.TSQL.Base.TokenId.Assembly:
				{
					MergeStatement2 assembly;
					if(!ParseAlterAssembly(out assembly))
					{
						return false;
					}
					statement=assembly;
					break;
				}
				case Parser.TSQL.Base.TokenId.Asymmetric:
				{
					AlterAsymmetricKeyStatement asymmetricKey;
					if(!ParseAlterAsymmetricKey(out asymmetricKey))
					{
						return false;
					}
					statement=asymmetricKey;
					break;
				}
				case Parser.TSQL.Base.TokenId.Authorization:
				{
					TripleOperandStatement authorization;
					if(!ParseAlterAuthorization(out authorization))
					{
						return false;
					}
					statement=authorization;
					break;
				}
				case Parser.TSQL.Base.TokenId.Availability:
				{
					AlterAvailabilityGroupStatement availabilityGroup;
					if(!ParseAlterAvailabilityGroup(out availabilityGroup))
					{
						return false;
					}
					statement=availabilityGroup;
					break;
				}
				case Parser.TSQL.Base.TokenId.Broker:
				{
					BrokerStatement brokerPriority;
					if(!ParseAlterBrokerPriority(out brokerPriority))
					{
						return false;
					}
					statement=brokerPriority;
					break;
				}
				case Parser.TSQL.Base.TokenId.Certificate:
				{
					AlterCertificateStatement certificate;
					if(!ParseAlterCertificate(out certificate))
					{
						return false;
					}
					statement=certificate;
					break;
				}
				case Parser.TSQL.Base.TokenId.Column:
				{
					AlterColumnEncryptionKeyStatement columnEncryptionKey;
					if(!ParseAlterColumnEncryptionKey(out columnEncryptionKey))
					{
						return false;
					}
					statement=columnEncryptionKey;
					break;
				}
				case Parser.TSQL.Base.TokenId.Credential:
				{
					IfStatement3 credential;
					if(!ParseAlterCredential(out credential))
					{
						return false;
					}
					statement=credential;
					break;
				}
				case Parser.TSQL.Base.TokenId.Cryptographic:
				{
					AlterCryptographicProviderStatement cryptographicProvider;
					if(!ParseAlterCryptographicProvider(out cryptographicProvider))
					{
						return false;
					}
					statement=cryptographicProvider;
					break;
				}
				case Parser.TSQL.Base.TokenId.Database:
				{
					// DATABASE is consumed so that the nested switch can look at the following
					// token. Plain alterations therefore reach ParseAlterDatabase with the
					// database name or CURRENT as the lookahead.
					Advance();
					switch(GetLookAheadTokenKind())
					{
						case Parser.TSQL.Base.TokenId.Audit:
						{
							Parser.TSQL.Base.MultiPartStatement2 audit;
							if(!ParseAlterDatabaseAudit(out audit))
							{
								return false;
							}
							statement=audit;
							break;
						}
						// COMPATIBILITY is left as the lookahead for the callee, which consumes it
						// itself.
						case Parser.TSQL.Base.TokenId.Compatibility:
						{
							SingleOperandStatement3 compatibilityLevel;
							if(!ParseAlterDatabaseCompatibilityLevel(out compatibilityLevel))
							{
								return false;
							}
							statement=compatibilityLevel;
							break;
						}
						case Parser.TSQL.Base.TokenId.Encryption:
						{
							PairStatement2 encryptionKey;
							if(!ParseAlterDatabaseEncryptionKey(out encryptionKey))
							{
								return false;
							}
							statement=encryptionKey;
							break;
						}
						case Parser.TSQL.Base.TokenId.Scoped:
						{
							// SCOPED is consumed here, so the callees see CONFIGURATION or
							// CREDENTIAL as their lookahead. Any other token after SCOPED rejects
							// the statement.
							Advance();
							Parser.TSQL.Base.TokenId scopedKind=GetLookAheadTokenKind();
							if(scopedKind==Parser.TSQL.Base.TokenId.Configuration)
							{
								AlterScopedConfigurationStatement scopedConfiguration;
								if(!ParseAlterDatabaseScopedConfiguration(out scopedConfiguration))
								{
									return false;
								}
								statement=scopedConfiguration;
							}
							else if(scopedKind==Parser.TSQL.Base.TokenId.Credential)
							{
								ArgumentStatement scopedCredential;
								if(!ParseAlterDatabaseScopedCredential(out scopedCredential))
								{
									return false;
								}
								statement=scopedCredential;
							}
							else
							{
								return false;
							}
							break;
						}
						// A second DATABASE keyword goes to its own parser and is matched before
						// the identifier test in the default branch.
						case Parser.TSQL.Base.TokenId.Database:
						{
							WrappedStatement8 nestedDatabase;
							if(!ParseAlterNestedDatabase(out nestedDatabase))
							{
								return false;
							}
							statement=nestedDatabase;
							break;
						}
						default:
						{
							// Only CURRENT or an identifier can begin a plain database alteration;
							// for example, "ALTER DATABASE Sales SET ..." arrives here with Sales
							// as the lookahead. A token the lexer reports as AUDIT, ENCRYPTION,
							// SCOPED or COMPATIBILITY is taken by its case above and never reaches
							// this test.
							if(GetLookAheadTokenKind()==Parser.TSQL.Base.TokenId.Current||AheadIsIdentifier())
							{
								AlterDatabaseStatement database;
								if(!ParseAlterDatabase(out database))
								{
									return false;
								}
								statement=database;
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
				case Parser.TSQL.Base.TokenId.Endpoint:
				{
					BulkLoadNode endpoint;
					if(!ParseAlterEndpoint(out endpoint))
					{
						return false;
					}
					statement=endpoint;
					break;
				}
				case Parser.TSQL.Base.TokenId.Event:
				{
					AlterEventSessionStatement eventSession;
					if(!ParseAlterEventSession(out eventSession))
					{
						return false;
					}
					statement=eventSession;
					break;
				}
				case Parser.TSQL.Base.TokenId.External:
				{
					// EXTERNAL is consumed, so the callees start on the second keyword (DATA,
					// LANGUAGE, LIBRARY or RESOURCE) that selected them. Anything else after
					// EXTERNAL is rejected.
					Advance();
					switch(GetLookAheadTokenKind())
					{
						case Parser.TSQL.Base.TokenId.Data:
						{
							ValuesStatement dataSource;
							if(!ParseAlterExternalDataSource(out dataSource))
							{
								return false;
							}
							statement=dataSource;
							break;
						}
						case Parser.TSQL.Base.TokenId.Language:
						{
							AlterExternalLanguageStatement language;
							if(!ParseAlterExternalLanguage(out language))
							{
								return false;
							}
							statement=language;
							break;
						}
						case Parser.TSQL.Base.TokenId.Library:
						{
							CaseNode library;
							if(!ParseAlterExternalLibrary(out library))
							{
								return false;
							}
							statement=library;
							break;
						}
						case Parser.TSQL.Base.TokenId.Resource:
						{
							DropTableStatement resourcePool;
							if(!ParseAlterExternalResourcePool(out resourcePool))
							{
								return false;
							}
							statement=resourcePool;
							break;
						}
						default:
						{
							return false;
						}
					}
					break;
				}
				case Parser.TSQL.Base.TokenId.Fulltext:
				{
					// FULLTEXT is consumed, so CATALOG, INDEX or STOPLIST is the lookahead each
					// callee receives.
					Advance();
					switch(GetLookAheadTokenKind())
					{
						case Parser.TSQL.Base.TokenId.Catalog:
						{
							Parser.Db2.Ast.AlterFulltextCatalogStatement catalog;
							if(!ParseAlterFulltextCatalog(out catalog))
							{
								return false;
							}
							statement=catalog;
							break;
						}
						case Parser.TSQL.Base.TokenId.Index:
						{
							BlockStatement2 fulltextIndex;
							if(!ParseAlterFulltextIndex(out fulltextIndex))
							{
								return false;
							}
							statement=fulltextIndex;
							break;
						}
						case Parser.TSQL.Base.TokenId.Stoplist:
						{
							AlterFulltextStoplistStatement stoplist;
							if(!ParseAlterFulltextStoplist(out stoplist))
							{
								return false;
							}
							statement=stoplist;
							break;
						}
						default:
						{
							return false;
						}
					}
					break;
				}
				case Parser.TSQL.Base.TokenId.Index:
				{
					AlterIndexStatement index;
					if(!ParseAlterIndex(out index))
					{
						return false;
					}
					statement=index;
					break;
				}
				case Parser.TSQL.Base.TokenId.Login:
				{
					AlterLoginStatement login;
					if(!ParseAlterLogin(out login))
					{
						return false;
					}
					statement=login;
					break;
				}
				case Parser.TSQL.Base.TokenId.Master:
				{
					AlterMasterKeyStatement masterKey;
					if(!ParseAlterMasterKey(out masterKey))
					{
						return false;
					}
					statement=masterKey;
					break;
				}
				case Parser.TSQL.Base.TokenId.Message:
				{
					AlterMessageTypeValidationStatement messageType;
					if(!ParseAlterMessageType(out messageType))
					{
						return false;
					}
					statement=messageType;
					break;
				}
				case Parser.TSQL.Base.TokenId.Partition:
				{
					// PARTITION is consumed, so the function and scheme parsers start on FUNCTION
					// or SCHEME respectively.
					Advance();
					switch(GetLookAheadTokenKind())
					{
						case Parser.TSQL.Base.TokenId.Function:
						{
							AlterPartitionFunctionNode partitionFunction;
							if(!ParseAlterPartitionFunction(out partitionFunction))
							{
								return false;
							}
							statement=partitionFunction;
							break;
						}
						case Parser.TSQL.Base.TokenId.Scheme:
						{
							SetStatement3 partitionScheme;
							if(!ParseAlterPartitionScheme(out partitionScheme))
							{
								return false;
							}
							statement=partitionScheme;
							break;
						}
						default:
						{
							return false;
						}
					}
					break;
				}
				case Parser.TSQL.Base.TokenId.Queue:
				{
					AlterQueueStatement queue;
					if(!ParseAlterQueue(out queue))
					{
						return false;
					}
					statement=queue;
					break;
				}
				case Parser.TSQL.Base.TokenId.Remote:
				{
					TransactionStatement remoteServiceBinding;
					if(!ParseAlterRemoteServiceBinding(out remoteServiceBinding))
					{
						return false;
					}
					statement=remoteServiceBinding;
					break;
				}
				case Parser.TSQL.Base.TokenId.Resource:
				{
					// RESOURCE is consumed, so the governor and pool parsers start on GOVERNOR or
					// POOL.
					Advance();
					switch(GetLookAheadTokenKind())
					{
						case Parser.TSQL.Base.TokenId.Governor:
						{
							AlterResourceGovernorStatement governor;
							if(!ParseAlterResourceGovernor(out governor))
							{
								return false;
							}
							statement=governor;
							break;
						}
						case Parser.TSQL.Base.TokenId.Pool:
						{
							ValueListStatement pool;
							if(!ParseAlterResourcePool(out pool))
							{
								return false;
							}
							statement=pool;
							break;
						}
						default:
						{
							return false;
						}
					}
					break;
				}
				case Parser.TSQL.Base.TokenId.Role:
				{
					AlterRoleStatement role;
					if(!ParseAlterRole(out role))
					{
						return false;
					}
					statement=role;
					break;
				}
				case Parser.TSQL.Base.TokenId.Route:
				{
					AlterIndexStatement3 route;
					if(!ParseAlterRoute(out route))
					{
						return false;
					}
					statement=route;
					break;
				}
				case Parser.TSQL.Base.TokenId.Search:
				{
					AlterSearchPropertyListStatement propertyList;
					if(!ParseAlterSearchPropertyList(out propertyList))
					{
						return false;
					}
					statement=propertyList;
					break;
				}
				case Parser.TSQL.Base.TokenId.Security:
				{
					UpdateStatement securityPolicy;
					if(!ParseAlterSecurityPolicy(out securityPolicy))
					{
						return false;
					}
					statement=securityPolicy;
					break;
				}
				case Parser.TSQL.Base.TokenId.Sequence:
				{
					ConstraintListStatement sequence;
					if(!ParseAlterSequence(out sequence))
					{
						return false;
					}
					statement=sequence;
					break;
				}
				case Parser.TSQL.Base.TokenId.Server:
				{
					// SERVER is consumed, so AUDIT, CONFIGURATION or ROLE selects the branch. For
					// the last two, the callee consumes that keyword itself.
					Advance();
					switch(GetLookAheadTokenKind())
					{
						case Parser.TSQL.Base.TokenId.Audit:
						{
							// For SERVER AUDIT both words are consumed here, so the next token
							// alone separates an audit specification from a named audit. The
							// SPECIFICATION test runs first, so that token goes to the
							// specification parser even if AheadIsIdentifier would also accept it.
							Advance();
							if(AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Specification))
							{
								ListedStatementNode auditSpecification;
								if(!ParseAlterServerAuditSpecification(out auditSpecification))
								{
									return false;
								}
								statement=auditSpecification;
							}
							else if(AheadIsIdentifier())
							{
								NameAndListStatement serverAudit;
								if(!ParseAlterServerAuditStatement(out serverAudit))
								{
									return false;
								}
								statement=serverAudit;
							}
							else
							{
								return false;
							}
							break;
						}
						case Parser.TSQL.Base.TokenId.Configuration:
						{
							AlterServerConfigurationStatement configuration;
							if(!ParseAlterServerConfiguration(out configuration))
							{
								return false;
							}
							statement=configuration;
							break;
						}
						case Parser.TSQL.Base.TokenId.Role:
						{
							AlterServerRoleStatement serverRole;
							if(!ParseAlterServerRoleStatement(out serverRole))
							{
								return false;
							}
							statement=serverRole;
							break;
						}
						default:
						{
							return false;
						}
					}
					break;
				}
				case Parser.TSQL.Base.TokenId.Service:
				{
					// SERVICE is consumed here. MASTER is tested before the identifier check, so
					// it always leads to the service master key parser, and any other identifier
					// names a service.
					Advance();
					if(AheadIsTokenSequence(Parser.TSQL.Base.TokenId.Master))
					{
						AlterServiceMasterKeyStatement serviceMasterKey;
						if(!ParseAlterServiceMasterKeyStatement(out serviceMasterKey))
						{
							return false;
						}
						statement=serviceMasterKey;
					}
					else if(AheadIsIdentifier())
					{
						InsertStatement3 service;
						if(!ParseAlterServiceStatement(out service))
						{
							return false;
						}
						statement=service;
					}
					else
					{
						return false;
					}
					break;
				}
				case Parser.TSQL.Base.TokenId.Symmetric:
				{
					AlterSymmetricKeyStatement symmetricKey;
					if(!ParseAlterSymmetricKey(out symmetricKey))
					{
						return false;
					}
					statement=symmetricKey;
					break;
				}
				case Parser.TSQL.Base.TokenId.User:
				{
					BlockStatement5 user;
					if(!ParseAlterUserStatement(out user))
					{
						return false;
					}
					statement=user;
					break;
				}
				case Parser.TSQL.Base.TokenId.Workload:
				{
					IfStatement2 workloadGroup;
					if(!ParseAlterWorkloadGroupStatement(out workloadGroup))
					{
						return false;
					}
					statement=workloadGroup;
					break;
				}
				case Parser.TSQL.Base.TokenId.Xml:
				{
					AssignmentStatement3 xmlSchemaCollection;
					if(!ParseAlterXmlSchemaCollection(out xmlSchemaCollection))
					{
						return false;
					}
					statement=xmlSchemaCollection;
					break;
				}
				default:
				{
					return false;
				}
			}
		}
		// Every branch that reaches this line has assigned statement, so it is not null here. The
		// end offset is reset to the last consumed token whatever the sub-parser set.
		statement.EndOffset=Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Parses APPLICATION ROLE name WITH item [, item ...]. Advance consumes APPLICATION, which the
	/// dispatcher left as the lookahead. ROLE and WITH are mandatory, and at least one item must
	/// follow. Items are collected in source order and duplicates are not checked, so "NAME = a,
	/// NAME = b" yields two items.
	/// </summary>
	private bool ParseAlterApplicationRole(out TsqlBatchStatement applicationRole)
	{
		applicationRole=new TsqlBatchStatement(LookAheadToken.TextRange);
		Advance();
		if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Role))
		{
			return false;
		}
		SimpleName roleName;
		if(!ParseIdentifier2(out roleName))
		{
			return false;
		}
		applicationRole.Target=roleName;
		if(!TryConsumeToken(Parser.TSQL.Base.TokenId.With))
		{
			return false;
		}
		AlterApplicationRoleNode firstItem;
		if(!ParseAlterApplicationRoleItem(out firstItem))
		{
			return false;
		}
		applicationRole.Items.Add(firstItem);
		// After each comma another item must parse. A trailing comma, as in "WITH NAME = a,",
		// makes the item parser fail and rejects the whole statement.
		while(GetLookAheadTokenKind()==Parser.TSQL.Base.TokenId.Comma)
		{
			Advance();
			AlterApplicationRoleNode nextItem;
			if(!ParseAlterApplicationRoleItem(out nextItem))
			{
				return false;
			}
			applicationRole.Items.Add(nextItem);
		}
		applicationRole.EndOffset=Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Parses one NAME, PASSWORD or DEFAULT_SCHEMA assignment. Each kind fills a different slot:
	/// the new name goes to Left, the password string to Option and the schema to Right, so a
	/// consumer must read the slot that matches the item type. The type is set right after the
	/// keyword, before the equals sign is checked, so a failed item still carries its type.
	/// </summary>
	private bool ParseAlterApplicationRoleItem(out AlterApplicationRoleNode item)
	{
		item=new AlterApplicationRoleNode(LookAheadToken.TextRange);
		Parser.TSQL.Base.TokenId tokenKind=GetLookAheadTokenKind();
		switch(tokenKind)
		{
			case Parser.TSQL.Base.TokenId.Name:
			{
				Advance();
				item.SetItemType(Parser.TSQL.Base.AlterApplicationRoleItemType.Name);
				if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
				{
					return false;
				}
				SimpleName name;
				if(!ParseIdentifier2(out name))
				{
					return false;
				}
				item.Left=name;
				break;
			}
			case Parser.TSQL.Base.TokenId.Password:
			{
				Advance();
				item.SetItemType(Parser.TSQL.Base.AlterApplicationRoleItemType.Password);
				if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
				{
					return false;
				}
				QuotedStringLiteral password;
				// PASSWORD accepts only a quoted string literal; an identifier or any other
				// expression fails here.
				if(!ParseStringLiteral(out password))
				{
					return false;
				}
				item.Option=password;
				break;
			}
			case Parser.TSQL.Base.TokenId.Default_Schema:
			{
				Advance();
				item.SetItemType(Parser.TSQL.Base.AlterApplicationRoleItemType.DefaultSchema);
				if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
				{
					return false;
				}
				SimpleName schema;
				if(!ParseIdentifier2(out schema))
				{
					return false;
				}
				item.Right=schema;
				break;
			}
			// Any other keyword fails without consuming, so the caller's list loop ends by
			// returning false.
			default:
			{
				return false;
			}
		}
		item.EndOffset=Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Parses a string literal or a hexadecimal literal, either one optionally followed by AS and a
	/// second string literal. The two forms land in different slots: a string goes to
	/// TestExpression, a hex literal to Operator, and the AS value to UpperExpression in both
	/// forms. On success exactly one of TestExpression and Operator is set.
	/// </summary>
	private bool ParseLiteralSource(out BetweenPredicate2 source)
	{
		// The lookahead is captured before anything is consumed, so the node's span starts at the
		// literal.
		Parser.Base.Token token=LookAheadToken;
		source=new BetweenPredicate2(token.TextRange);
		switch(GetLookAheadTokenKind())
		{
			case Parser.TSQL.Base.TokenId.StringLiteral:
			{
				QuotedStringLiteral text;
				if(!ParseStringLiteral(out text))
				{
					return false;
				}
				source.TestExpression=text;
				if(GetLookAheadTokenKind()==Parser.TSQL.Base.TokenId.As)
				{
					Advance();
					QuotedStringLiteral alias;
					if(!ParseStringLiteral(out alias))
					{
						return false;
					}
					source.UpperExpression=alias;
				}
				break;
			}
			case Parser.TSQL.Base.TokenId.HexIntegerLiteral:
			{
				NamedNode3 binary;
				// A different ParseStringLiteral overload fills a NamedNode3 for the hex token.
				if(!ParseStringLiteral(out binary))
				{
					return false;
				}
				source.Operator=binary;
				// AS is optional. "'abc' AS 'x'" fills TestExpression and UpperExpression, while a
				// plain "'abc'" leaves UpperExpression unset.
				if(GetLookAheadTokenKind()==Parser.TSQL.Base.TokenId.As)
				{
					Advance();
					QuotedStringLiteral alias;
					if(!ParseStringLiteral(out alias))
					{
						return false;
					}
					source.UpperExpression=alias;
				}
				break;
			}
			default:
			{
				return false;
			}
		}
		// Token now refers to the last consumed literal: the alias if AS was present, otherwise
		// the source itself.
		token=Token;
		source.EndOffset=token.EndOffset;
		return true;
	}
	/// <summary>
	/// Parses one broker priority setting: CONTRACT_NAME, LOCAL_SERVICE_NAME, REMOTE_SERVICE_NAME
	/// or PRIORITY_LEVEL, each followed by an equals sign and a value. The item type is set from
	/// the keyword, and the value goes to a slot that depends on the kind. When ANY or DEFAULT is
	/// written, no value slot is filled, so a set type with an empty slot means ANY or DEFAULT was
	/// given.
	/// </summary>
	private bool ParseBrokerPriorityItem(out BrokerPriorityStatement item)
	{
		item=new BrokerPriorityStatement(LookAheadToken.TextRange);
		Parser.TSQL.Base.TokenId tokenKind=GetLookAheadTokenKind();
		switch(tokenKind)
		{
			case Parser.TSQL.Base.TokenId.Contract_Name:
			{
				Advance();
				item.SetPriorityItemType(Parser.TSQL.Base.AlterBrokerPriorityItemType.ContractName);
				if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
				{
					return false;
				}
				// The identifier test runs before the ANY test, so ANY is parsed as a name
				// whenever AheadIsIdentifier accepts it.
				if(AheadIsIdentifier())
				{
					SimpleName contractName;
					if(!ParseIdentifier2(out contractName))
					{
						return false;
					}
					item.ContractName=contractName;
				}
				else if(GetLookAheadTokenKind()==Parser.TSQL.Base.TokenId.Any)
				{
					// ANY is already known to be the lookahead here, so this call consumes it.
					if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Any))
					{
						return false;
					}
				}
				else
				{
					return false;
				}
				break;
			}
			case Parser.TSQL.Base.TokenId.Local_Service_Name:
			{
				Advance();
				item.SetPriorityItemType(Parser.TSQL.Base.AlterBrokerPriorityItemType.LocalServiceName);
				if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
				{
					return false;
				}
				if(AheadIsIdentifier())
				{
					SimpleName serviceName;
					if(!ParseIdentifier2(out serviceName))
					{
						return false;
					}
					item.ServiceName=serviceName;
				}
				else if(GetLookAheadTokenKind()==Parser.TSQL.Base.TokenId.Any)
				{
					if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Any))
					{
						return false;
					}
				}
				else
				{
					return false;
				}
				break;
			}
			case Parser.TSQL.Base.TokenId.Remote_Service_Name:
			{
				Advance();
				item.SetPriorityItemType(Parser.TSQL.Base.AlterBrokerPriorityItemType.RemoteServiceName);
				if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
				{
					return false;
				}
				// Unlike the other two names, the remote service name must be a quoted string, as
				// in "REMOTE_SERVICE_NAME = 'svc'"; an identifier fails.
				switch(GetLookAheadTokenKind())
				{
					case Parser.TSQL.Base.TokenId.StringLiteral:
					{
						QuotedStringLiteral remoteServiceName;
						if(!ParseStringLiteral(out remoteServiceName))
						{
							return false;
						}
						item.PriorityValue=remoteServiceName;
						break;
					}
					case Parser.TSQL.Base.TokenId.Any:
					{
						Advance();
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case Parser.TSQL.Base.TokenId.Priority_Level:
			{
				Advance();
				item.SetPriorityItemType(Parser.TSQL.Base.AlterBrokerPriorityItemType.PriorityLevel);
				if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
				{
					return false;
				}
				switch(GetLookAheadTokenKind())
				{
					case Parser.TSQL.Base.TokenId.IntegerLiteral:
					{
						NumericLiteral priorityLevel;
						// The integer is read through ParseKeyword into a NumericLiteral.
						// "PRIORITY_LEVEL = 5" stores 5 in PriorityOption, while "= DEFAULT" only
						// consumes the keyword.
						if(!ParseKeyword(out priorityLevel))
						{
							return false;
						}
						item.PriorityOption=priorityLevel;
						break;
					}
					case Parser.TSQL.Base.TokenId.Default:
					{
						Advance();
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
		item.EndOffset=Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Parses CRYPTOGRAPHIC PROVIDER name followed by exactly one of FROM FILE = 'path', ENABLE or
	/// DISABLE. Advance consumes CRYPTOGRAPHIC. The provider name goes to First, and for the file
	/// form only, the path goes to Second. SetProviderType records which of the three forms was
	/// written.
	/// </summary>
	private bool ParseAlterCryptographicProvider(out AlterCryptographicProviderStatement provider)
	{
		provider=new AlterCryptographicProviderStatement(LookAheadToken.TextRange);
		Advance();
		if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Provider))
		{
			return false;
		}
		SimpleName providerName;
		if(!ParseIdentifier2(out providerName))
		{
			return false;
		}
		provider.First=providerName;
		switch(GetLookAheadTokenKind())
		{
			case Parser.TSQL.Base.TokenId.From:
			{
				Advance();
				// FROM must be followed by FILE, and the type is set only after both words are
				// seen. So "FROM x" fails with no type recorded.
				if(!TryConsumeToken(Parser.TSQL.Base.TokenId.File))
				{
					return false;
				}
				provider.SetProviderType(Parser.TSQL.Base.AlterCryptographicProviderType.FromFile);
				if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
				{
					return false;
				}
				QuotedStringLiteral path;
				if(!ParseStringLiteral(out path))
				{
					return false;
				}
				provider.Second=path;
				break;
			}
			case Parser.TSQL.Base.TokenId.Enable:
			{
				Advance();
				provider.SetProviderType(Parser.TSQL.Base.AlterCryptographicProviderType.Enable);
				break;
			}
			case Parser.TSQL.Base.TokenId.Disable:
			{
				Advance();
				provider.SetProviderType(Parser.TSQL.Base.AlterCryptographicProviderType.Disable);
				break;
			}
			// A provider name with no action after it fails here.
			default:
			{
				return false;
			}
		}
		provider.EndOffset=Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Parses a plain database alteration after DATABASE: a target (a name or CURRENT), then one
	/// action introduced by MODIFY, ADD, REMOVE, COLLATE or SET. Each action stores its operands in
	/// its own numbered slot or list, so a consumer tells the actions apart by which slot is
	/// filled. SetAlterType is called only for MODIFY NAME, COLLATE and SET. Filegroup properties,
	/// CONTAINS kinds, ROLLBACK IMMEDIATE and NO_WAIT are consumed without any field recording
	/// them.
	/// </summary>
	private bool ParseAlterDatabase(out AlterDatabaseStatement database)
	{
		database=new AlterDatabaseStatement(LookAheadToken.TextRange);
		// A name goes to FirstOption. CURRENT is consumed and leaves FirstOption unset, which is
		// how the node tells the two targets apart.
		if(AheadIsIdentifier())
		{
			SimpleName databaseName;
			if(!ParseIdentifier2(out databaseName))
			{
				return false;
			}
			database.FirstOption=databaseName;
		}
		else if(GetLookAheadTokenKind()==Parser.TSQL.Base.TokenId.Current)
		{
			if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Current))
			{
				return false;
			}
		}
		else
		{
			return false;
		}
		// An action keyword is required; a target with nothing after it fails in the default
		// branch.
		switch(GetLookAheadTokenKind())
		{
			case Parser.TSQL.Base.TokenId.Modify:
			{
				Advance();
				switch(GetLookAheadTokenKind())
				{
					case Parser.TSQL.Base.TokenId.File:
					{
						Advance();
						SizeSpecNode2 file;
						// MODIFY FILE takes a single file spec, stored in FileGroup.
						if(!ParseFileSpec(out file))
						{
							return false;
						}
						database.FileGroup=file;
						break;
					}
					case Parser.TSQL.Base.TokenId.Filegroup:
					{
						Advance();
						SimpleName fileGroupName;
						if(!ParseIdentifier2(out fileGroupName))
						{
							return false;
						}
						database.SixthOption=fileGroupName;
						// One filegroup property must follow the filegroup name, and only NAME =
						// new stores anything, in SeventhOption. "MODIFY FILEGROUP fg READ_ONLY"
						// sets SixthOption to fg and leaves READ_ONLY only within the node's span.
						switch(GetLookAheadTokenKind())
						{
							case Parser.TSQL.Base.TokenId.Readonly:
							{
								Advance();
								break;
							}
							case Parser.TSQL.Base.TokenId.Readwrite:
							{
								Advance();
								break;
							}
							case Parser.TSQL.Base.TokenId.Read_Only:
							{
								Advance();
								break;
							}
							case Parser.TSQL.Base.TokenId.Read_Write:
							{
								Advance();
								break;
							}
							case Parser.TSQL.Base.TokenId.Default:
							{
								Advance();
								break;
							}
							case Parser.TSQL.Base.TokenId.Name:
							{
								Advance();
								if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
								{
									return false;
								}
								SimpleName newFileGroupName;
								if(!ParseIdentifier2(out newFileGroupName))
								{
									return false;
								}
								database.SeventhOption=newFileGroupName;
								break;
							}
							case Parser.TSQL.Base.TokenId.Autogrow_Single_File:
							{
								Advance();
								break;
							}
							case Parser.TSQL.Base.TokenId.Autogrow_All_Files:
							{
								Advance();
								break;
							}
							default:
							{
								return false;
							}
						}
						break;
					}
					case Parser.TSQL.Base.TokenId.Name:
					{
						Advance();
						// MODIFY NAME is the only MODIFY form that sets an alter type; MODIFY FILE
						// and MODIFY FILEGROUP leave it as it was.
						database.SetAlterType(Parser.TSQL.Base.AlterDatabaseType.ModifyName);
						if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Equality))
						{
							return false;
						}
						SimpleName newName;
						if(!ParseIdentifier2(out newName))
						{
							return false;
						}
						database.SecondOption=newName;
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case Parser.TSQL.Base.TokenId.Add:
			{
				Advance();
				switch(GetLookAheadTokenKind())
				{
					case Parser.TSQL.Base.TokenId.File:
					{
						Advance();
						SizeSpecNode2 firstFile;
						if(!ParseFileSpec(out firstFile))
						{
							return false;
						}
						database.AddFileGroups.Add(firstFile);
						// ADD FILE accepts a comma-separated list. Two file specs separated by a
						// comma and followed by "TO FILEGROUP fg" add two entries to AddFileGroups
						// and set NinthOption to fg.
						while(GetLookAheadTokenKind()==Parser.TSQL.Base.TokenId.Comma)
						{
							Advance();
							SizeSpecNode2 nextFile;
							if(!ParseFileSpec(out nextFile))
							{
								return false;
							}
							database.AddFileGroups.Add(nextFile);
						}
						// TO FILEGROUP is optional; without it, NinthOption stays unset.
						if(GetLookAheadTokenKind()==Parser.TSQL.Base.TokenId.To)
						{
							Advance();
							if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Filegroup))
							{
								return false;
							}
							SimpleName targetFileGroup;
							if(!ParseIdentifier2(out targetFileGroup))
							{
								return false;
							}
							database.NinthOption=targetFileGroup;
						}
						break;
					}
					case Parser.TSQL.Base.TokenId.Log:
					{
						Advance();
						if(!TryConsumeToken(Parser.TSQL.Base.TokenId.File))
						{
							return false;
						}
						SizeSpecNode2 firstLogFile;
						if(!ParseFileSpec(out firstLogFile))
						{
							return false;
						}
						// Files added with ADD LOG FILE are collected in RemoveFileGroups, which
						// keeps them apart from the data files in AddFileGroups.
						database.RemoveFileGroups.Add(firstLogFile);
						while(GetLookAheadTokenKind()==Parser.TSQL.Base.TokenId.Comma)
						{
							Advance();
							SizeSpecNode2 nextLogFile;
							if(!ParseFileSpec(out nextLogFile))
							{
								return false;
							}
							database.RemoveFileGroups.Add(nextLogFile);
						}
						break;
					}
					case Parser.TSQL.Base.TokenId.Filegroup:
					{
						Advance();
						SimpleName newFileGroup;
						if(!ParseIdentifier2(out newFileGroup))
						{
							return false;
						}
						database.FifthOption=newFileGroup;
						// CONTAINS is optional, but once present it must be followed by FILESTREAM
						// or MEMORY_OPTIMIZED_DATA, and neither of these is stored.
						if(GetLookAheadTokenKind()==Parser.TSQL.Base.TokenId.Contains)
						{
							Advance();
							switch(GetLookAheadTokenKind())
							{
								case Parser.TSQL.Base.TokenId.Filestream:
								{
									Advance();
									break;
								}
								case Parser.TSQL.Base.TokenId.Memory_Optimized_Data:
								{
									Advance();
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
					default:
					{
						return false;
					}
				}
				break;
			}
			case Parser.TSQL.Base.TokenId.Remove:
			{
				Advance();
				switch(GetLookAheadTokenKind())
				{
					case Parser.TSQL.Base.TokenId.File:
					{
						Advance();
						SimpleName fileName;
						if(!ParseIdentifier2(out fileName))
						{
							return false;
						}
						// REMOVE FILE takes a bare name rather than a file spec and stores it in
						// FourthOption. REMOVE FILEGROUP uses EighthOption instead.
						database.FourthOption=fileName;
						break;
					}
					case Parser.TSQL.Base.TokenId.Filegroup:
					{
						Advance();
						SimpleName removedFileGroup;
						if(!ParseIdentifier2(out removedFileGroup))
						{
							return false;
						}
						database.EighthOption=removedFileGroup;
						break;
					}
					default:
					{
						return false;
					}
				}
				break;
			}
			case Parser.TSQL.Base.TokenId.Collate:
			{
				Advance();
				// COLLATE takes a single identifier as the collation name and stores it in
				// ThirdOption.
				database.SetAlterType(Parser.TSQL.Base.AlterDatabaseType.Collate);
				SimpleName collation;
				if(!ParseIdentifier2(out collation))
				{
					return false;
				}
				database.ThirdOption=collation;
				break;
			}
			case Parser.TSQL.Base.TokenId.Set:
			{
				Advance();
				database.SetAlterType(Parser.TSQL.Base.AlterDatabaseType.Set);
				CreateTableStatement firstOption;
				if(!ParseDatabaseSetOption(out firstOption))
				{
					return false;
				}
				// SET options are gathered in Files in source order, and at least one option is
				// required.
				database.Files.Add(firstOption);
				while(GetLookAheadTokenKind()==Parser.TSQL.Base.TokenId.Comma)
				{
					Advance();
					CreateTableStatement nextOption;
					if(!ParseDatabaseSetOption(out nextOption))
					{
						return false;
					}
					database.Files.Add(nextOption);
				}
				// The termination clause is optional and applies to the whole option list. "WITH
				// ROLLBACK AFTER 10 SECONDS" stores 10 in TerminationOption, and the SECONDS
				// keyword may be left out. ROLLBACK IMMEDIATE and NO_WAIT are consumed but leave
				// TerminationOption unset.
				if(GetLookAheadTokenKind()==Parser.TSQL.Base.TokenId.With)
				{
					Advance();
					switch(GetLookAheadTokenKind())
					{
						case Parser.TSQL.Base.TokenId.Rollback:
						{
							Advance();
							switch(GetLookAheadTokenKind())
							{
								case Parser.TSQL.Base.TokenId.After:
								{
									Advance();
									NumericLiteral seconds;
									// The number of seconds is read through ParseKeyword into a
									// NumericLiteral.
									if(!ParseKeyword(out seconds))
									{
										return false;
									}
									database.TerminationOption=seconds;
									if(GetLookAheadTokenKind()==Parser.TSQL.Base.TokenId.Seconds)
									{
										Advance();
									}
									break;
								}
								case Parser.TSQL.Base.TokenId.Immediate:
								{
									Advance();
									break;
								}
								default:
								{
									return false;
								}
							}
							break;
						}
						case Parser.TSQL.Base.TokenId.No_Wait:
						{
							Advance();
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
			default:
			{
				return false;
			}
		}
		// The span ends at the last token of the chosen action, including any termination clause.
		database.EndOffset=Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Parses COMPATIBILITY LEVEL followed by a single identifier, which is stored as the
	/// statement's only operand. Advance consumes COMPATIBILITY, which the dispatcher left as the
	/// lookahead. LEVEL is mandatory, and no equals sign is read between LEVEL and the value.
	/// </summary>
	private bool ParseAlterDatabaseCompatibilityLevel(out SingleOperandStatement3 compatibility)
	{
		compatibility=new SingleOperandStatement3(LookAheadToken.TextRange);
		Advance();
		if(!TryConsumeToken(Parser.TSQL.Base.TokenId.Level))
		{
			return false;
		}
		SimpleName level;
		if(!ParseIdentifier2(out level))
		{
			return false;
		}
		compatibility.Operand=level;
		compatibility.EndOffset=Token.EndOffset;
		return true;
	}
}
