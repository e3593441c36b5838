/*
 * Parses the text after an ALTER keyword into syntax tree nodes, one statement at a time.
 * ParseCreateStatement consumes ALTER, reads the object kind from the lookahead token and hands
 * control to a per-kind method. For some kinds it first consumes one or two more keywords that
 * pick between variants. Each per-kind method starts its node at the lookahead token's range and
 * fills named slots or lists as it consumes tokens. It returns false at the first unexpected token
 * and, on success, closes the node at Token's end offset. The helpers for option assignments,
 * encryption algorithm names, aliased values, broker priority items and application role items
 * each parse one clause under the same contract.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using System.Reflection.Emit;

/* Notes: T-SQL Alter DDL statement parser
 *
 * References: <https://learn.microsoft.com/sql/t-sql/statements/statements#ddl>
 *
 * EBNF:
 *
 * --------------------------------------------------------------------------
 *
 *   <alter_application_role> ::=
 *   ALTER APPLICATION ROLE application_role_name
 *     WITH <application_role_option> [,...n]
 *   [;]
 *
 *   <application_role_option> ::=
 *         NAME = new_application_role_name
 *       | PASSWORD = { password | default }
 *       | DEFAULT_SCHEMA = schema_name
 *
 * --------------------------------------------------------------------------
 *
 *   <alter_broker_priority> ::=
 *   ALTER BROKER PRIORITY ConversationPriorityName
 *   FOR CONVERSATION
 *   SET
 *    (
 *       { [ CONTRACT_NAME = { ContractName | ANY } ] } |
 *       { [[ ,] LOCAL_SERVICE_NAME = { LocalService | ANY }]} |
 *       { [[ ,] REMOTE_SERVICE_NAME = { 'RemoteService' | ANY }]} |
 *       { [[ ,] PRIORITY_LEVEL = { PriorityValue | DEFAULT }]})
 *       [;]
 *   }
 *
 * --------------------------------------------------------------------------
 *
 *   <alter_cryptographic_provider> ::=
 *   ALTER CRYPTOGRAPHIC PROVIDER provider_name
 *   (   FROM FILE = path_of_dll
 *     | <enable_disable>
 *   )
 *   [;]
 *
 *   <enable_disable> ::=
 *   { ENABLE | DISABLE }
 *
 * --------------------------------------------------------------------------
 *
 *   <alter_database> ::=
 *   ALTER DATABASE database_name
 *   {
 *          MODIFY NAME = new_database_name
 *        | COLLATE collation_name
 *        | <file_and_filegroup_options>
 *        | SET <database_optionspec> [ ,...n ] [ WITH <termination> ]
 *   }
 *   [;]
 *
 *   <file_and_filegroup_options> ::=
 *   {
 *         ADD FILE <filespec> [ ,...n ] [ TO FILEGROUP { filegroup_name | DEFAULT } ]
 *       | ADD LOG FILE <filespec> [ ,...n ]
 *       | REMOVE FILE logical_file_name
 *       | ADD FILEGROUP filegroup_name [ CONTAINS { FILESTREAM | MEMORY_OPTIMIZED_DATA} ]
 *       | REMOVE FILEGROUP filegroup_name
 *       | MODIFY FILE <filespec>
 *       | MODIFY FILEGROUP filegroup_name { <filegroup_updatability_option>
 *                                           | DEFAULT
 *                                           | NAME = new_filegroup_name
 *                                           | { AUTOGROW_SINGLE_FILE | AUTOGROW_ALL_FILES } }
 *   }
 *
 *   <filegroup_updatability_option> ::=
 *   { READONLY | READWRITE | READ_ONLY | READ_WRITE }
 *
 *   <session_termination_clause> ::=
 *   {
 *   [ NO_WAIT | ROLLBACK AFTER integer [ SECONDS ] | ROLLBACK IMMEDIATE ]
 *   }
 *
 * --------------------------------------------------------------------------
 */

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
	/// <summary>
	/// Passes the lexer to TSqlSemanticLookahead; every parse method here reads and consumes tokens
	/// through the lookahead members that base class exposes.
	/// </summary>
	internal AlterStatementParser2(BaseLexer lexer) : base(lexer)
	{
	}

	/// <summary>
	/// Built once when the type is initialized and shared by every instance of the parser, so a
	/// change to its contents is seen by all of them.
	/// </summary>
	internal static bool[] TokenFlagTable = CreateTokenFlagTable();

	/// <summary>
	/// Valid indexes run from 0 through 511; a lookup with a negative index or one of 512 or more
	/// throws IndexOutOfRangeException rather than yielding false.
	/// </summary>
	private static bool[] CreateTokenFlagTable()
	{
		bool[] table = new bool[512];

		// Only entry 71 is set, so the table answers true for that single index and false for
		// every other index in range.
		table[71] = true;

		return table;
	}

	/// <summary>
	/// Adapts the concrete Statement from ParseStatement to the IStatement interface; the out value
	/// is whatever ParseStatement produced, assigned even when the result is false.
	/// </summary>
	public override bool MatchStatement(out IStatement statement)
	{
		bool result = ParseStatement(out Statement parsedStatement);

		statement = parsedStatement;

		return result;
	}

	/// <summary>
	/// Same adaptation for expressions: ParseOrExpression's SqlExpression is handed back as
	/// IExpression, whether or not parsing succeeded.
	/// </summary>
	public override bool MatchExpression(out IExpression expression)
	{
		bool result = ParseOrExpression(out SqlExpression parsedExpression);

		expression = parsedExpression;

		return result;
	}

	/// <summary>
	/// Matches a keyword that reaches the parser as a plain identifier. The lookahead text is
	/// compared with word ordinally and case-insensitively, so "Specification" and "SPECIFICATION"
	/// both match. Because &amp;&amp; short-circuits, nothing is consumed on a text mismatch, and a
	/// match also requires TryConsumeToken(TokenId.Identifier) to succeed.
	/// </summary>
	private bool MatchWord(string word)
	{
		return MemoryExtensions.Equals(LookAheadSpan, word.AsSpan(), StringComparison.OrdinalIgnoreCase) &&
			TryConsumeToken(TokenId.Identifier);
	}

	/// <summary>
	/// Parses one name = value pair: the name goes to Left and the value, parsed with
	/// ParseOrExpression, to Right. On failure the out node is partial. For example, when the '='
	/// is missing, Left is set and Right stays null.
	/// </summary>
	private bool ParseOptionAssignment(out PairNode8 astNode)
	{
		astNode = new PairNode8(LookAheadToken.TextRange);

		if (ParseIdentifier(out SimpleName optionName) == false)
		{
			return false;
		}

		astNode.Left = optionName;

		if (TryConsumeToken(TokenId.Equality) == false)
		{
			return false;
		}

		if (ParseOrExpression(out SqlExpression optionValue) == false)
		{
			return false;
		}

		astNode.Right = optionValue;

		astNode.EndOffset = Token.EndOffset;

		return true;
	}

	/// <summary>
	/// Accepts exactly one token from the fixed list of algorithm keywords and stores nothing but
	/// its text range, so the chosen algorithm is known only from the source text the node spans.
	/// Any other token returns false before Advance, leaving the lookahead unconsumed.
	/// </summary>
	private bool ParseEncryptionAlgorithm(out PunctuationNode astNode)
	{
		astNode = new PunctuationNode(LookAheadToken.TextRange);

		switch (GetLookAheadTokenKind())
		{
			case TokenId.Rsa_4096:
			case TokenId.Rsa_3072:
			case TokenId.Rsa_2048:
			case TokenId.Rsa_1024:
			case TokenId.Rsa_512:
			case TokenId.Des:
			case TokenId.Triple_Des:
			case TokenId.Triple_Des_3Key:
			case TokenId.Rc2:
			case TokenId.Rc4:
			case TokenId.Rc4_128:
			case TokenId.Desx:
			case TokenId.Aes_128:
			case TokenId.Aes_192:
			case TokenId.Aes_256:
			{
				Advance();

				break;
			}

			default:
			{
				return false;
			}
		}

		// Only one token was consumed, so the node's range is exactly that token, for instance the
		// span of AES_256.
		astNode.EndOffset = Token.EndOffset;

		return true;
	}

	/// <summary>
	/// Requires the lookahead to be ALTER, which is consumed without a check. Kinds whose keyword
	/// alone chooses the parser leave that keyword for the sub-parser to consume. Kinds with
	/// variants (TABLE, DATABASE, EXTERNAL, FULLTEXT, PARTITION, RESOURCE, SERVER, SERVICE) consume
	/// it here and switch on the next token. Moving a keyword's consumption from one side to the
	/// other would start the sub-parser one token off.
	/// </summary>
	private bool ParseCreateStatement(out Statement statement)
	{
		// The statement stays null on every false return because it is assigned only after a
		// sub-parser succeeds; every true path assigns it before the closing EndOffset write.
		statement = null;
		Advance(); // Alter

		TokenId objectKind = GetLookAheadTokenKind();

		// PROC and PROCEDURE share one parser and are tested before the switch.
		if (objectKind == TokenId.Proc || objectKind == TokenId.Procedure)
		{
			if (!ParseAlterProcedure(out CompoundStatement8 alterProcedure))
			{
				return false;
			}
			statement = alterProcedure;
		}
		else
		{
			switch (objectKind)
			{
				case TokenId.Function:
					{
						if (!ParseAlterFunction(out CreateFunctionStatement2 alterFunction))
						{
							return false;
						}
						statement = alterFunction;
						break;
					}
				case TokenId.Trigger:
					{
						if (!ParseAlterTrigger(out TriggerStatement2 alterTrigger))
						{
							return false;
						}
						statement = alterTrigger;
						break;
					}
				case TokenId.View:
					{
						if (!ParseAlterView(out FlaggedStatement5 alterView))
						{
							return false;
						}
						statement = alterView;
						break;
					}
				case TokenId.Table:
					{
						// TABLE is consumed here, so ParseAlterTable starts at the token after it.
						Advance(); // TokenId.Table
						if (!ParseAlterTable(out AlterTableStatement3 alterTable))
						{
							return false;
						}
						statement = alterTable;
						break;
					}
				case TokenId.Schema:
					{
						if (!ParseAlterSchema(out SchemaTransferStatement alterSchema))
						{
							return false;
						}
						statement = alterSchema;
						break;
					}
				// ParseAlterApplicationRole consumes APPLICATION itself, which is why it is not
				// advanced here.
				case TokenId.Application:
					{
						if (!ParseAlterApplicationRole(out TsqlBatchStatement alterApplicationRole))
						{
							return false;
						}
						statement = alterApplicationRole;
						break;
					}
				case TokenId.Assembly:
					{
						if (!ParseAlterAssembly(out MergeStatement2 alterAssembly))
						{
							return false;
						}
						statement = alterAssembly;
						break;
					}
				case TokenId.Asymmetric:
					{
						if (!ParseAlterAsymmetricKey(out AlterAsymmetricKeyStatement alterAsymmetricKey))
						{
							return false;
						}
						statement = alterAsymmetricKey;
						break;
					}
				case TokenId.Authorization:
					{
						if (!ParseAlterAuthorization(out TripleOperandStatement alterAuthorization))
						{
							return false;
						}
						statement = alterAuthorization;
						break;
					}
				case TokenId.Availability:
					{
						if (!ParseAlterAvailabilityGroup(out AlterAvailabilityGroupStatement alterAvailabilityGroup))
						{
							return false;
						}
						statement = alterAvailabilityGroup;
						break;
					}
				case TokenId.Broker:
					{
						if (!ParseAlterBrokerPriority(out BrokerStatement alterBrokerPriority))
						{
							return false;
						}
						statement = alterBrokerPriority;
						break;
					}
				case TokenId.Certificate:
					{
						if (!ParseAlterCertificate(out var alterCertificate))
						{
							return false;
						}
						statement = alterCertificate;
						break;
					}
				case TokenId.Column:
					{
						if (!ParseAlterColumnEncryptionKey(out AlterColumnEncryptionKeyStatement alterColumnEncryptionKey))
						{
							return false;
						}
						statement = alterColumnEncryptionKey;
						break;
					}
				case TokenId.Credential:
					{
						if (!ParseAlterCredential(out IfStatement3 alterCredential))
						{
							return false;
						}
						statement = alterCredential;
						break;
					}
				// ParseAlterCryptographicProvider consumes CRYPTOGRAPHIC itself.
				case TokenId.Cryptographic:
					{
						if (!ParseAlterCryptographicProvider(out AlterCryptographicProviderStatement alterCryptographicProvider))
						{
							return false;
						}
						statement = alterCryptographicProvider;
						break;
					}
				case TokenId.Database:
					{
						// DATABASE is consumed here so the next token can choose among the audit
						// specification, compatibility, encryption key, scoped, second DATABASE
						// and plain ALTER DATABASE forms.
						Advance(); // TokenId.Database
						switch (GetLookAheadTokenKind())
						{
							case TokenId.Audit: // ALTER DATABASE AUDIT SPECIFICATION etc
								{
									if (!ParseAlterDatabaseAuditSpecification(out MultiPartStatement2 alterDatabaseAuditSpecification))
									{
										return false;
									}
									statement = alterDatabaseAuditSpecification;
									break;
								}
							case TokenId.Compatibility:
								{
									if (!ParseAlterDatabaseCompatibility(out SingleOperandStatement3 alterDatabaseCompatibility))
									{
										return false;
									}
									statement = alterDatabaseCompatibility;
									break;
								}
							case TokenId.Encryption: // ALTER DATABASE ENCRYPTION KEY
								{
									if (!ParseAlterDatabaseEncryptionKey(out PairStatement2 alterDatabaseEncryptionKey))
									{
										return false;
									}
									statement = alterDatabaseEncryptionKey;
									break;
								}
							case TokenId.Scoped:
								{
									// SCOPED is consumed here, so the sub-parsers start at
									// CONFIGURATION or CREDENTIAL; any other token after SCOPED
									// fails the whole statement.
									Advance(); // TokenId.Scoped
									switch (GetLookAheadTokenKind())
									{
										case TokenId.Configuration: // ALTER DATABASE SCOPED CONFIGURATION
											{
												if (!ParseScopedConfiguration(
													out AlterScopedConfigurationStatement alterDatabaseScopedConfiguration))
												{
													return false;
												}
												statement = alterDatabaseScopedConfiguration;
												break;
											}
										case TokenId.Credential: // ALTER DATABASE SCOPED CREDENTIAL
											{
												if (!ParseOwnerClause(
													out ArgumentStatement alterDatabaseScopedCredential))
												{
													return false;
												}
												statement = alterDatabaseScopedCredential;
												break;
											}
										default:
											{
												return false;
											}
									}

									break;
								}
							// A second DATABASE token right after the first one selects
							// ParseAlterDatabaseSet.
							case TokenId.Database:
								{
									if (!ParseAlterDatabaseSet(out WrappedStatement8 alterDatabaseSet))
									{
										return false;
									}
									statement = alterDatabaseSet;
									break;
								}
							default:
								{
									// Fallback for ALTER DATABASE name and ALTER DATABASE CURRENT.
									// The lookahead is tested first so an unrecognized token fails
									// here with statement still null. ParseAlterDatabase then
									// repeats the same test when it reads the name.
									if (GetLookAheadTokenKind() == TokenId.Current || AheadIsIdentifier())
									{
										if (!ParseAlterDatabase(out AlterDatabaseStatement alterDatabase))
										{
											return false;
										}
										statement = alterDatabase;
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
				case TokenId.Endpoint:
					{
						if (!ParseEndpointDefinition(out BulkLoadNode alterEndpoint))
						{
							return false;
						}
						statement = alterEndpoint;
						break;
					}
				case TokenId.Event:
					{
						if (!ParseAlterEventSession(out AlterEventSessionStatement alterEvent))
						{
							return false;
						}
						statement = alterEvent;
						break;
					}
				case TokenId.External:
					{
						// EXTERNAL is consumed here; DATA, LANGUAGE, LIBRARY or RESOURCE stays as
						// the lookahead for the chosen sub-parser.
						Advance();
						switch (GetLookAheadTokenKind())
						{
							case TokenId.Data:
								{
									if (!ParseExternalDataSource(out ValuesStatement alterExternalDataSource))
									{
										return false;
									}
									statement = alterExternalDataSource;
									break;
								}
							case TokenId.Language:
								{
									if (!ParseExternalLanguage(out AlterExternalLanguageStatement alterExternalLanguage))
									{
										return false;
									}
									statement = alterExternalLanguage;
									break;
								}
							case TokenId.Library:
								{
									if (!ParseAlterExternalLibrary(out CaseNode alterExternalLibrary))
									{
										return false;
									}
									statement = alterExternalLibrary;
									break;
								}
							case TokenId.Resource:
								{
									if (!ParseResourceGovernorSetting(out DropTableStatement alterExternalResourcePool))
									{
										return false;
									}
									statement = alterExternalResourcePool;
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
						// FULLTEXT is consumed here; CATALOG, INDEX or STOPLIST is left for the
						// sub-parser.
						Advance();
						switch (GetLookAheadTokenKind())
						{
							case TokenId.Catalog:
								{
									if (!ParseAlterFulltextCatalogStatement(out Parser.Db2.Ast.AlterFulltextCatalogStatement alterFulltextCatalog))
									{
										return false;
									}
									statement = alterFulltextCatalog;
									break;
								}
							case TokenId.Index:
								{
									if (!ParseAlterFulltextIndex(out BlockStatement2 alterFulltextIndex))
									{
										return false;
									}
									statement = alterFulltextIndex;
									break;
								}
							case TokenId.Stoplist:
								{
									if (!ParseAlterFulltextStoplist(out AlterFulltextStoplistStatement alterFulltextStoplist))
									{
										return false;
									}
									statement = alterFulltextStoplist;
									break;
								}
							default:
								{
									return false;
								}
						}

						break;
					}
				case TokenId.Index:
					{
						if (!ParseAlterIndex(out AlterIndexStatement alterIndex))
						{
							return false;
						}
						statement = alterIndex;
						break;
					}
				case TokenId.Login:
					{
						if (!ParseAlterLogin(out AlterLoginStatement alterLogin))
						{
							return false;
						}
						statement = alterLogin;
						break;
					}
				case TokenId.Master:
					{
						if (!ParseAlterMasterKey(out AlterMasterKeyStatement alterMasterKey))
						{
							return false;
						}
						statement = alterMasterKey;
						break;
					}
				case TokenId.Message:
					{
						if (!ParseAlterMessageType(out AlterMessageTypeValidationStatement alterMessageType))
						{
							return false;
						}
						statement = alterMessageType;
						break;
					}
				case TokenId.Partition:
					{
						// PARTITION is consumed here; FUNCTION or SCHEME is left for the
						// sub-parser.
						Advance();
						switch (GetLookAheadTokenKind())
						{
							case TokenId.Function: // ALTER PARTITION FUNCTION
								{
									if (!ParseAlterPartitionFunction(out AlterPartitionFunctionNode alterPartitionFunction))
									{
										return false;
									}
									statement = alterPartitionFunction;
									break;
								}
							case TokenId.Scheme: // ALTER PARTITION SCHEME
								{
									if (!ParseAlterPartitionScheme(out SetStatement3 alterPartitionScheme))
									{
										return false;
									}
									statement = alterPartitionScheme;
									break;
								}
							default:
								{
									return false;
								}
						}

						break;
					}
				case TokenId.Queue:
					{
						if (!ParseAlterQueue(out AlterQueueStatement alterQueue))
						{
							return false;
						}
						statement = alterQueue;
						break;
					}
				case TokenId.Remote:
					{
						if (!ParseAlterRemoteServiceBinding(out TransactionStatement alterRemoteServiceBinding))
						{
							return false;
						}
						statement = alterRemoteServiceBinding;
						break;
					}
				case TokenId.Resource:
					{
						// RESOURCE is consumed here; GOVERNOR or POOL is left for the sub-parser.
						Advance();
						switch (GetLookAheadTokenKind())
						{
							case TokenId.Governor:
								{
									if (!ParseAlterResourceGovernor(out AlterResourceGovernorStatement alterResourceGovernor))
									{
										return false;
									}
									statement = alterResourceGovernor;
									break;
								}
							case TokenId.Pool:
								{
									if (!ParseAlterFulltextCatalog(out ValueListStatement alterResourcePool))
									{
										return false;
									}
									statement = alterResourcePool;
									break;
								}
							default:
								{
									return false;
								}
						}

						break;
					}
				case TokenId.Role:
					{
						if (!ParseAlterRole(out AlterRoleStatement alterRole))
						{
							return false;
						}
						statement = alterRole;
						break;
					}
				case TokenId.Route:
					{
						if (!ParseAlterRoute(out AlterIndexStatement3 alterRoute))
						{
							return false;
						}
						statement = alterRoute;
						break;
					}
				case TokenId.Search:
					{
						if (!ParseAlterSearchPropertyList(out AlterSearchPropertyListStatement alterSearchPropertyList))
						{
							return false;
						}
						statement = alterSearchPropertyList;
						break;
					}
				case TokenId.Security:
					{
						if (!ParseAlterSecurityPolicy(out var alterSecurityPolicy))
						{
							return false;
						}
						statement = alterSecurityPolicy;
						break;
					}
				case TokenId.Sequence:
					{
						if (!ParseAlterXmlSchemaCollection(out ConstraintListStatement alterSequence))
						{
							return false;
						}
						statement = alterSequence;
						break;
					}
				case TokenId.Server:
					{
						Advance();
						switch (GetLookAheadTokenKind())
						{
							case TokenId.Audit:
								{
									// AUDIT is also consumed, so the SPECIFICATION test looks at
									// the token after it. If that token is not SPECIFICATION, an
									// identifier is taken as the audit name, and anything else
									// fails.
									Advance();
									if (AheadIsTokenSequence(TokenId.Specification)) // ALTER SERVER AUDIT SPECIFICATION
									{
										if (!ParseAlterServerAuditSpecification(out ListedStatementNode alterServerAuditSpecification))
										{
											return false;
										}
										statement = alterServerAuditSpecification;
									}
									else if (AheadIsIdentifier()) // ALTER SERVER AUDIT
									{
										if (!ParseAlterServerAuditBody(out NameAndListStatement alterServerAudit))
										{
											return false;
										}
										statement = alterServerAudit;
									}
									else
									{
										return false;
									}

									break;
								}
							case TokenId.Configuration:
								{
									if (!ParseAlterServerConfiguration(out AlterServerConfigurationStatement alterServerConfiguration))
									{
										return false;
									}
									statement = alterServerConfiguration;
									break;
								}
							case TokenId.Role:
								{
									if (!ParseAlterServerRoleStatement(out AlterServerRoleStatement alterServerRole))
									{
										return false;
									}
									statement = alterServerRole;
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
						// SERVICE is consumed first. MASTER then selects the service master key
						// form; otherwise an identifier is read as the service name.
						Advance();
						if (AheadIsTokenSequence(TokenId.Master)) // ALTER SERVICE MASTER KEY
						{
							if (!ParseAlterServiceMasterKeyStatement(out AlterServiceMasterKeyStatement alterServiceMasterKey))
							{
								return false;
							}
							statement = alterServiceMasterKey;
						}
						else if (AheadIsIdentifier()) // ALTER SERVICE
						{
							if (!ParseAuditSpecificationPart(out InsertStatement3 alterService))
							{
								return false;
							}
							statement = alterService;
						}
						else
						{
							return false;
						}

						break;
					}
				case TokenId.Symmetric:
					{
						if (!ParseAlterSymmetricKey(out var alterSymmetricKey))
						{
							return false;
						}
						statement = alterSymmetricKey;
						break;
					}
				case TokenId.User:
					{
						if (!ParseAlterUserStatement(out BlockStatement5 alterUser))
						{
							return false;
						}
						statement = alterUser;
						break;
					}
				case TokenId.Workload:
					{
						if (!ParseAlterAssemblyStatement(out IfStatement2 alterWorkloadGroup))
						{
							return false;
						}
						statement = alterWorkloadGroup;
						break;
					}
				case TokenId.Xml:
					{
						if (!ParseAlterXmlSchemaCollectionStatement(out AssignmentStatement3 alterXmlSchemaCollection))
						{
							return false;
						}
						statement = alterXmlSchemaCollection;
						break;
					}
				default:
					{
						return false;
					}
			}
		}

		// Every successful branch has assigned statement, so this write never sees null; it ends
		// the statement at Token's end offset, the same point the sub-parsers shown here use.
		statement.EndOffset = Token.EndOffset;

		return true;
	}

	/// <summary>
	/// Expects the lookahead on APPLICATION and consumes APPLICATION, ROLE, the role name (stored
	/// in Target) and WITH. It then reads one or more comma-separated options into Items. For WITH
	/// NAME = r2, DEFAULT_SCHEMA = s, Items ends with two entries. A trailing semicolon is left
	/// unconsumed.
	/// </summary>
	private bool ParseAlterApplicationRole(out TsqlBatchStatement astNode)
	{
		astNode = new TsqlBatchStatement(LookAheadToken.TextRange);

		Advance();	// TokenId.Application

		if (TryConsumeToken(TokenId.Role) == false)
		{
			return false;
		}

		if (ParseIdentifier(out SimpleName applicationRoleName) == false)
		{
			return false;
		}

		astNode.Target = applicationRoleName;

		if (TryConsumeToken(TokenId.With) == false)
		{
			return false;
		}

		if (ParseApplicationRoleItem(out AlterApplicationRoleNode astItem) == false)
		{
			return false;
		}

		astNode.Items.Add(astItem);

		// Each comma commits to another item with no backtracking, so a trailing comma fails
		// because the following token must start a valid option.
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();

			if (ParseApplicationRoleItem(out AlterApplicationRoleNode astAlterApplicationRoleItem) == false)
			{
				return false;
			}

			astNode.Items.Add(astAlterApplicationRoleItem);
		}

		astNode.EndOffset = Token.EndOffset;

		return true;
	}

	/// <summary>
	/// Each option stores its value in a different slot: NAME in Left, PASSWORD in Option and
	/// DEFAULT_SCHEMA in Right, and the item type tells readers which slot to look at. The type is
	/// set right after the keyword, before '=' is checked, so a failed item can still carry a type.
	/// </summary>
	private bool ParseApplicationRoleItem(out AlterApplicationRoleNode astNode)
	{
		astNode = new AlterApplicationRoleNode(LookAheadToken.TextRange);

		switch (GetLookAheadTokenKind())
		{
			case TokenId.Name:
			{
				Advance();

				astNode.SetItemType(AlterApplicationRoleItemType.Name);

				if (TryConsumeToken(TokenId.Equality) == false)
				{
					return false;
				}

				if (ParseIdentifier(out SimpleName newApplicationRoleName) == false)
				{
					return false;
				}

				astNode.Left = newApplicationRoleName;

				break;
			}

			case TokenId.Password:
			{
				Advance();

				astNode.SetItemType(AlterApplicationRoleItemType.Password);

				if (TryConsumeToken(TokenId.Equality) == false)
				{
					return false;
				}

				// The password is read as a quoted string literal, unlike NAME and DEFAULT_SCHEMA,
				// which take identifiers.
				if (ParseStringLiteralOperand(out QuotedStringLiteral passwordLiteral) == false)
				{
					return false;
				}

				astNode.Option = passwordLiteral;

				break;
			}

			case TokenId.Default_Schema:
			{
				Advance();

				astNode.SetItemType(AlterApplicationRoleItemType.DefaultSchema);

				if (TryConsumeToken(TokenId.Equality) == false)
				{
					return false;
				}

				if (ParseIdentifier(out SimpleName defaultSchema) == false)
				{
					return false;
				}

				astNode.Right = defaultSchema;

				break;
			}

			default:
			{
				return false;
			}
		}

		astNode.EndOffset = Token.EndOffset;

		return true;
	}

	/// <summary>
	/// Parses a hex or string literal with an optional AS 'alias'. A hex literal lands in Operator,
	/// a string literal in TestExpression and the alias in UpperExpression in both cases. So for
	/// 0x1F AS 'x', Operator and UpperExpression are set while TestExpression stays null.
	/// </summary>
	private bool ParseAliasedValue(out BetweenPredicate2 astNode)
	{
		astNode = new BetweenPredicate2(LookAheadToken.TextRange);

		switch (GetLookAheadTokenKind())
		{
			case TokenId.HexIntegerLiteral:
			{
				if (ParseLiteral(out NamedNode3 hexLiteral) == false)
				{
					return false;
				}

				astNode.Operator = hexLiteral;

				// AS is optional; without it the node ends at the literal and UpperExpression
				// stays null.
				if (GetLookAheadTokenKind() == TokenId.As)
				{
					Advance();

					if (ParseStringLiteralOperand(out QuotedStringLiteral aliasLiteral) == false)
					{
						return false;
					}

					astNode.UpperExpression = aliasLiteral;
				}

				break;
			}

			case TokenId.StringLiteral:
			{
				if (ParseStringLiteralOperand(out QuotedStringLiteral stringLiteral) == false)
				{
					return false;
				}

				astNode.TestExpression = stringLiteral;

				if (GetLookAheadTokenKind() == TokenId.As)
				{
					Advance();

					if (ParseStringLiteralOperand(out QuotedStringLiteral aliasLiteral) == false)
					{
						return false;
					}

					astNode.UpperExpression = aliasLiteral;
				}

				break;
			}

			default:
			{
				return false;
			}
		}

		astNode.EndOffset = Token.EndOffset;

		return true;
	}

	/// <summary>
	/// Parses one SET option of ALTER BROKER PRIORITY; separating commas and surrounding
	/// parentheses are not consumed here. ANY and DEFAULT are consumed but not stored, so such an
	/// item is known by its item type plus an empty value slot. For example, with
	/// LOCAL_SERVICE_NAME = ANY, ServiceName stays null.
	/// </summary>
	private bool ParseBrokerPriorityItem(out BrokerPriorityStatement astNode)
	{
		astNode = new BrokerPriorityStatement(LookAheadToken.TextRange);

		switch (GetLookAheadTokenKind())
		{
			case TokenId.Contract_Name:
			{
				Advance(); // Contract_Name

				astNode.SetPriorityItemType(AlterBrokerPriorityItemType.ContractName);

				if (TryConsumeToken(TokenId.Equality) == false)
				{
					return false;
				}

				// The identifier test runs before the ANY test. A token that matches neither fails
				// after '=' has already been consumed.
				if (AheadIsIdentifier())
				{
					if (ParseIdentifier(out SimpleName contractName) == false)
					{
						return false;
					}

					astNode.ContractName = contractName;
				}
				else if (GetLookAheadTokenKind() == TokenId.Any)
				{
					// The lookahead was just checked to be ANY, so this consume takes that token.
					if (TryConsumeToken(TokenId.Any) == false)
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

			case TokenId.Local_Service_Name:
			{
				Advance(); // Local_Service_Name

				astNode.SetPriorityItemType(AlterBrokerPriorityItemType.LocalServiceName);

				if (TryConsumeToken(TokenId.Equality) == false)
				{
					return false;
				}

				if (AheadIsIdentifier())
				{
					if (ParseIdentifier(out SimpleName localServiceName) == false)
					{
						return false;
					}

					astNode.ServiceName = localServiceName;
				}
				else if (GetLookAheadTokenKind() == TokenId.Any)
				{
					if (TryConsumeToken(TokenId.Any) == false)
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

			case TokenId.Remote_Service_Name:
			{
				Advance(); // Remote_Service_Name

				astNode.SetPriorityItemType(AlterBrokerPriorityItemType.RemoteServiceName);

				if (TryConsumeToken(TokenId.Equality) == false)
				{
					return false;
				}

				// Unlike the contract and local service names, the remote service name must be a
				// quoted string and is stored in PriorityValue.
				switch (GetLookAheadTokenKind())
				{
					case TokenId.StringLiteral:
					{
						if (ParseStringLiteralOperand(out QuotedStringLiteral remoteServiceName) == false)
						{
							return false;
						}

						astNode.PriorityValue = remoteServiceName;

						break;
					}

					case TokenId.Any:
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

			case TokenId.Priority_Level:
			{
				Advance(); // Priority_Level

				astNode.SetPriorityItemType(AlterBrokerPriorityItemType.PriorityLevel);

				if (TryConsumeToken(TokenId.Equality) == false)
				{
					return false;
				}

				switch (GetLookAheadTokenKind())
				{
					// The level must be an integer literal, read with ParseNameLiteral into
					// PriorityOption; DEFAULT leaves PriorityOption empty.
					case TokenId.IntegerLiteral:
					{
						if (ParseNameLiteral(out NumericLiteral priorityLevel) == false)
						{
							return false;
						}

						astNode.PriorityOption = priorityLevel;

						break;
					}

					case TokenId.Default:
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

		// The item's range runs from its option keyword through its value, for example from
		// PRIORITY_LEVEL through the integer.
		astNode.EndOffset = Token.EndOffset;

		return true;
	}

	/// <summary>
	/// Consumes CRYPTOGRAPHIC and PROVIDER, stores the provider name in First and then requires
	/// exactly one action. FROM FILE = 'path' sets type FromFile and puts the path literal in
	/// Second. ENABLE and DISABLE set only the type and leave Second empty.
	/// </summary>
	private bool ParseAlterCryptographicProvider(out AlterCryptographicProviderStatement astNode)
	{
		astNode = new AlterCryptographicProviderStatement(LookAheadToken.TextRange);

		Advance(); // TokenId.Cryptographic

		if (TryConsumeToken(TokenId.Provider) == false)
		{
			return false;
		}

		if (ParseIdentifier(out SimpleName identifier) == false)
		{
			return false;
		}

		astNode.First = identifier;

		switch (GetLookAheadTokenKind())
		{
			case TokenId.From:
			{
				Advance();

				if (TryConsumeToken(TokenId.File) == false)
				{
					return false;
				}

				// Set after FILE but before '=' and the path are checked, so a failure past this
				// point returns a node already typed FromFile.
				astNode.SetProviderType(AlterCryptographicProviderType.FromFile);

				if (TryConsumeToken(TokenId.Equality) == false)
				{
					return false;
				}

				if (ParseStringLiteralOperand(out QuotedStringLiteral literal) == false)
				{
					return false;
				}

				astNode.Second = literal;

				break;
			}

			case TokenId.Enable:
			{
				Advance();

				astNode.SetProviderType(AlterCryptographicProviderType.Enable);

				break;
			}

			case TokenId.Disable:
			{
				Advance();

				astNode.SetProviderType(AlterCryptographicProviderType.Disable);

				break;
			}

			default:
			{
				return false;
			}
		}

		astNode.EndOffset = Token.EndOffset;

		return true;
	}

	/// <summary>
	/// Runs after the dispatcher has consumed DATABASE and starts at the database name or CURRENT.
	/// It then parses exactly one action and spreads its parts over numbered option slots and
	/// lists. Only MODIFY NAME, COLLATE and SET record an alter type, so the file and filegroup
	/// actions are told apart by which slot or list is filled.
	/// </summary>
	private bool ParseAlterDatabase(out AlterDatabaseStatement astNode)
	{
		astNode = new AlterDatabaseStatement(LookAheadToken.TextRange);

		if (AheadIsIdentifier())
		{
			if (ParseIdentifier(out SimpleName databaseName) == false)
			{
				return false;
			}

			astNode.FirstOption = databaseName;
		}
		else if (GetLookAheadTokenKind() == TokenId.Current)
		{
			if (TryConsumeToken(TokenId.Current) == false)
			{
				return false;
			}
		}
		else
		{
			return false;
		}

		switch (GetLookAheadTokenKind())
		{
			case TokenId.Modify:
			{
				Advance();

				switch (GetLookAheadTokenKind())
				{
					case TokenId.File:
					{
						// MODIFY FILE takes a single file spec, stored in FileGroup; no comma list
						// is read here.
						Advance();

						if (ParseFileSpec(out SizeSpecNode2 fileSpec) == false)
						{
							return false;
						}

						astNode.FileGroup = fileSpec;

						break;
					}

					case TokenId.Filegroup:
					{
						Advance();

						if (ParseIdentifier(out SimpleName filegroupName) == false)
						{
							return false;
						}

						astNode.SixthOption = filegroupName;

						// These filegroup keywords are consumed but not stored; only NAME =
						// new_name keeps a value, in SeventhOption. For MODIFY FILEGROUP fg
						// READ_ONLY, the node holds fg in SixthOption, and READ_ONLY survives only
						// as text inside the node's range.
						switch (GetLookAheadTokenKind())
						{
							case TokenId.Readonly:
							case TokenId.Readwrite:
							case TokenId.Read_Only:
							case TokenId.Read_Write:
							case TokenId.Default:
							case TokenId.Autogrow_Single_File:
							case TokenId.Autogrow_All_Files:
							{
								Advance();

								break;
							}

							case TokenId.Name:
							{
								Advance();

								if (TryConsumeToken(TokenId.Equality) == false)
								{
									return false;
								}

								if (ParseIdentifier(out SimpleName newFilegroupName) == false)
								{
									return false;
								}

								astNode.SeventhOption = newFilegroupName;

								break;
							}

							default:
							{
								return false;
							}
						}

						break;
					}

					// MODIFY NAME is the one MODIFY form that sets an alter type; the new name
					// goes to SecondOption.
					case TokenId.Name:
					{
						Advance();

						astNode.SetAlterType(AlterDatabaseType.ModifyName);

						if (TryConsumeToken(TokenId.Equality) == false)
						{
							return false;
						}

						if (ParseIdentifier(out SimpleName newDatabaseName) == false)
						{
							return false;
						}

						astNode.SecondOption = newDatabaseName;

						break;
					}

					default:
					{
						return false;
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

						if (ParseFileSpec(out SizeSpecNode2 fileSpec) == false)
						{
							return false;
						}

						astNode.AddFileGroups.Add(fileSpec);

						// Comma-separated file specs accumulate in AddFileGroups in source order.
						// With two specs and TO FILEGROUP fg, the list has two entries and fg goes
						// to NinthOption.
						while (GetLookAheadTokenKind() == TokenId.Comma)
						{
							Advance();

							if (ParseFileSpec(out SizeSpecNode2 nextFileSpec) == false)
							{
								return false;
							}

							astNode.AddFileGroups.Add(nextFileSpec);
						}

						if (GetLookAheadTokenKind() == TokenId.To)
						{
							Advance();

							if (TryConsumeToken(TokenId.Filegroup) == false)
							{
								return false;
							}

							if (ParseIdentifier(out SimpleName filegroupName) == false)
							{
								return false;
							}

							astNode.NinthOption = filegroupName;
						}

						break;
					}

					case TokenId.Log:
					{
						Advance();

						if (TryConsumeToken(TokenId.File) == false)
						{
							return false;
						}

						if (ParseFileSpec(out SizeSpecNode2 logFileSpec) == false)
						{
							return false;
						}

						// Specs for ADD LOG FILE are collected in RemoveFileGroups, apart from the
						// AddFileGroups list used by ADD FILE, and this form reads no TO FILEGROUP
						// clause.
						astNode.RemoveFileGroups.Add(logFileSpec);

						while (GetLookAheadTokenKind() == TokenId.Comma)
						{
							Advance();

							if (ParseFileSpec(out SizeSpecNode2 nextLogFileSpec) == false)
							{
								return false;
							}

							astNode.RemoveFileGroups.Add(nextLogFileSpec);
						}

						break;
					}

					case TokenId.Filegroup:
					{
						Advance();

						if (ParseIdentifier(out SimpleName filegroupName) == false)
						{
							return false;
						}

						astNode.FifthOption = filegroupName;

						// CONTAINS is optional, but when present it must be followed by FILESTREAM
						// or MEMORY_OPTIMIZED_DATA, which is consumed and not stored.
						if (GetLookAheadTokenKind() == TokenId.Contains)
						{
							Advance();

							switch (GetLookAheadTokenKind())
							{
								case TokenId.Filestream:
								case TokenId.Memory_Optimized_Data:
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

			case TokenId.Remove:
			{
				Advance();

				switch (GetLookAheadTokenKind())
				{
					// REMOVE FILE stores the logical file name in FourthOption, while REMOVE
					// FILEGROUP stores its name in EighthOption.
					case TokenId.File:
					{
						Advance();

						if (ParseIdentifier(out SimpleName logicalFileName) == false)
						{
							return false;
						}

						astNode.FourthOption = logicalFileName;

						break;
					}

					case TokenId.Filegroup:
					{
						Advance();

						if (ParseIdentifier(out SimpleName filegroup) == false)
						{
							return false;
						}

						astNode.EighthOption = filegroup;

						break;
					}

					default:
					{
						return false;
					}
				}

				break;
			}

			case TokenId.Collate:
			{
				Advance();

				astNode.SetAlterType(AlterDatabaseType.Collate);

				// The collation name is read as an identifier into ThirdOption.
				if (ParseIdentifier(out SimpleName collationName) == false)
				{
					return false;
				}

				astNode.ThirdOption = collationName;

				break;
			}

			case TokenId.Set:
			{
				Advance();

				// SET takes one or more database options, each parsed by ParseDatabaseOption and
				// appended to Files in source order, followed by an optional termination clause.
				astNode.SetAlterType(AlterDatabaseType.Set);

				if (ParseDatabaseOption(out CreateTableStatement item) == false)
				{
					return false;
				}

				astNode.Files.Add(item);

				while (GetLookAheadTokenKind() == TokenId.Comma)
				{
					Advance();

					if (ParseDatabaseOption(out CreateTableStatement databaseOptionspecItem) == false)
					{
						return false;
					}

					astNode.Files.Add(databaseOptionspecItem);
				}

				if (GetLookAheadTokenKind() == TokenId.With)
				{
					Advance();

					// Only ROLLBACK AFTER keeps a value. For WITH ROLLBACK AFTER 30 SECONDS,
					// TerminationOption holds the literal 30, and SECONDS is consumed when
					// present. ROLLBACK IMMEDIATE and NO_WAIT are consumed without being stored,
					// and ROLLBACK followed by anything else fails.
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

									if (ParseNameLiteral(out NumericLiteral rollbackAfterSeconds) == false)
									{
										return false;
									}

									astNode.TerminationOption = rollbackAfterSeconds;

									if (GetLookAheadTokenKind() == TokenId.Seconds)
									{
										Advance();
									}

									break;
								}

								case TokenId.Immediate:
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

						case TokenId.No_Wait:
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

		// No trailing semicolon is consumed, so the range ends at the last token of the action,
		// such as the termination clause of a SET.
		astNode.EndOffset = Token.EndOffset;

		return true;
	}

	/// <summary>
	/// Runs after the dispatcher has consumed DATABASE. It consumes COMPATIBILITY, requires LEVEL
	/// and reads the level with ParseIdentifier into Operand, so the node spans from COMPATIBILITY
	/// through that value.
	/// </summary>
	private bool ParseAlterDatabaseCompatibility(out SingleOperandStatement3 astNode)
	{
		astNode = new SingleOperandStatement3(LookAheadToken.TextRange);

		Advance();	// TokenId.Compatibility

		if (TryConsumeToken(TokenId.Level) == false)
		{
			return false;
		}

		if (ParseIdentifier(out SimpleName compatibilityLevel) == false)
		{
			return false;
		}

		astNode.Operand = compatibilityLevel;

		astNode.EndOffset = Token.EndOffset;

		return true;
	}
}
