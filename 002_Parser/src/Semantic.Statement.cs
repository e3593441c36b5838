/*
 * Builds syntax tree nodes for a SQL Server dialect by recursive descent over a token stream.
 * LookAheadToken is the next unconsumed token, Advance consumes it, and Token then holds the last
 * consumed one. Each method creates its node from the lookahead token's text range, consumes its
 * own keyword and hands each sub-part to another Parse or TryParse method. On success it sets
 * EndOffset from Token, so the node ends at its last consumed token. Any mismatch returns false at
 * once with the node only partly filled, and the caller is expected to give up on that path.
 * ParseCreateStatement2 dispatches CREATE: it consumes CREATE, picks a sub-parser from one or two
 * lookahead tokens, records OR ALTER for the programmable kinds and stretches the result back to
 * the CREATE token.
 */
using System;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.FabricWarehouse;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
	/// <summary>
	/// Parses a single value term by trying branches in a fixed order: NULL, then tokens flagged in
	/// SignedSimpleStartTokens, variables, string literals, booleans, brace literals and DEFAULT,
	/// then the lookahead predicates, and only then a bare parenthesis. A token that satisfies two
	/// checks always goes to the earlier branch. A token that matches none of them returns false
	/// before anything is consumed.
	/// </summary>
	private bool ParseValueExpression(out SqlExpression antlrNode)
	{
		// Assigned up front so the out parameter is set on every early false return; on success it
		// always holds a node.
		antlrNode = null;
		Parser.Base.Token next = LookAheadToken;
		// Offset of the first token of the value. It is kept because the parenthesised branch
		// builds its wrapper range from it after the tokens in between have been consumed.
		int start = next.StartOffset;

		if (GetLookAheadTokenKind() == TokenId.Null)
		{
			Advance();
			next = Token;
			// After Advance, Token is the NULL keyword itself, so this node spans exactly that one
			// token.
			antlrNode = new EmptyTypedNode(next.TextRange);
		}
		else if (SignedSimpleStartTokens[(int)LookAheadToken.Id] != 0)
		{
			SqlExpression signedNode;

			// The lookup table is indexed by token id, so every token kind with a non-zero entry
			// is routed here and must be fully handled by TryParseSignedSimple.
			if (!TryParseSignedSimple(out signedNode))
			{
				return (false);
			}

			antlrNode = signedNode;
		}
		else
		{
			switch (GetLookAheadTokenKind())
			{
			case TokenId.LocalVar:
				// A local variable token is parsed through ParseStringIdentifier and becomes a
				// SimpleName node.
				if (!ParseStringIdentifier(out SimpleName variableNode))
				{
					return (false);
				}
				antlrNode = variableNode;
				break;

			case TokenId.StringLiteral:
				if (!ParseStringLiteralOperand(out QuotedStringLiteral stringNode))
				{
					return (false);
				}
				antlrNode = stringNode;

				// An optional COLLATE binds to the string literal. For 'abc' COLLATE SomeCollation
				// the collation name goes into the literal node's Inner, and the EndOffset set at
				// the end of the method then reaches the end of the collation name.
				if (GetLookAheadTokenKind() == TokenId.Collate)
				{
					Advance();

					if (!ParseIdentifier(out SimpleName collationNode))
					{
						return (false);
					}

					antlrNode.Inner = collationNode;
				}
				break;

			default:
				TokenId kind = GetLookAheadTokenKind();

				if (kind == TokenId.False || kind == TokenId.True)
				{
					if (!ParseBooleanLiteral(out GenericNode booleanNode))
					{
						return (false);
					}
					antlrNode = booleanNode;
				}
				else if (kind == TokenId.OpenBrace)
				{
					if (!ParseOdbcLiteral(out OdbcExpressionNode odbcNode))
					{
						return (false);
					}
					antlrNode = odbcNode;
				}
				else if (kind == TokenId.Default)
				{
					// DEFAULT in value position is handled by ParseNullOption, which yields a
					// SimpleNode.
					if (!ParseNullOption(out SimpleNode defaultNode))
					{
						return (false);
					}
					antlrNode = defaultNode;
				}
				else if (AheadIsRankingFunctionCall())
				{
					// Ranking calls are checked before the system value and general expression
					// predicates, so such a call is always parsed as a function call.
					if (!TryParseFunctionCall(out TypedNodeBase functionNode))
					{
						return (false);
					}
					antlrNode = functionNode;
				}
				else if (SystemValueFunctionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsStatementKeyword())
				{
					// Entered either for a token flagged in SystemValueFunctionStartTokens or when
					// a statement keyword is ahead.
					if (!ParseSystemValueFunction(out WrappedExpressionNode systemValueNode))
					{
						return (false);
					}
					antlrNode = systemValueNode;
				}
				else if (AheadIsExpressionStart())
				{
					// AheadIsExpressionStart is tested before the plain open parenthesis. If a
					// parenthesis also counts as an expression start, it goes to ParseQueryOptions
					// rather than to the bracketed branch.
					if (!ParseQueryOptions(out QueryOptionsNode queryOptionsNode))
					{
						return (false);
					}
					antlrNode = queryOptionsNode;
				}
				else if (kind == TokenId.OpenParen)
				{
					// Consumes the open parenthesis. The inner part may be any full expression,
					// not just a value term, and the closing parenthesis is mandatory.
					Advance();

					if (!ParseOrExpression(out SqlExpression bracketedNode))
					{
						return (false);
					}

					antlrNode = bracketedNode;

					if (!TryConsumeToken(TokenId.CloseParen))
					{
						return (false);
					}

					next = Token;

					// The wrapper spans from the open parenthesis through the close parenthesis.
					// For "(a)" starting at offset 10, the wrapper starts at 10 and ends with the
					// close parenthesis, while the inner node keeps only the span of a.
					DelegatingExpression wrapperNode = new DelegatingExpression(new Parser.Base.TextRange(start, next.EndOffset));
					wrapperNode.Inner6 = antlrNode;
					antlrNode = wrapperNode;
				}
				else
				{
					return (false);
				}
				break;
			}
		}

		// Every successful branch ends here. The node's EndOffset is reset to the last consumed
		// token, which also covers a trailing COLLATE name.
		SqlExpression node = antlrNode;
		next = Token;
		node.EndOffset = next.EndOffset;
		return (true);
	}

	/// <summary>
	/// Parses a full-text table call: the function keyword, an open parenthesis, a column
	/// specification, a comma, a search condition, an optional comma with LANGUAGE and its
	/// expression, and the closing parenthesis. The keyword is consumed without a check, so the
	/// caller must already have matched it. SetFunctionParameterType records which of the four
	/// column forms was used.
	/// </summary>
	private bool ParseContainsTable(out ContainsPredicate antlrNode)
	{
		antlrNode = new ContainsPredicate(LookAheadToken.TextRange);
		Advance();

		if (!TryConsumeToken(TokenId.OpenParen))
		{
			return (false);
		}

		// The column specification has four forms, tested in this order: a parenthesised list of
		// multi-part names, PROPERTY(column, 'name'), a single multi-part name, or *.
		if (GetLookAheadTokenKind() == TokenId.OpenParen)
		{
			Advance();
			antlrNode.SetFunctionParameterType(ContainsFunctionParameterType.ColumnList);

			FullyQualifiedNameNode columnNode;

			if (!ParseMultiPartIdentifier(out columnNode))
			{
				return (false);
			}

			antlrNode.Arguments.Add(columnNode);

			// The list needs at least one name, and each comma must be followed by another name,
			// so "(a, b)" adds two entries to Arguments.
			while (GetLookAheadTokenKind() == TokenId.Comma)
			{
				Advance();

				if (!ParseMultiPartIdentifier(out columnNode))
				{
					return (false);
				}

				antlrNode.Arguments.Add(columnNode);
			}

			if (!TryConsumeToken(TokenId.CloseParen))
			{
				return (false);
			}
		}
		else if (AheadIsTokenSequence(TokenId.Property) && AheadTwoIs(TokenId.OpenParen))
		{
			// This branch needs both PROPERTY and a following open parenthesis. PROPERTY without
			// one is left to the later branches.
			Advance();
			antlrNode.SetFunctionParameterType(ContainsFunctionParameterType.Property);

			if (!TryConsumeToken(TokenId.OpenParen))
			{
				return (false);
			}

			SimpleName propertyColumnNode;

			if (!ParseIdentifier(out propertyColumnNode))
			{
				return (false);
			}

			// The property form stores the column in SearchColumns and the quoted property name in
			// SearchTerm instead of adding to Arguments.
			antlrNode.SearchColumns = propertyColumnNode;

			if (!TryConsumeToken(TokenId.Comma))
			{
				return (false);
			}

			QuotedStringLiteral propertyNameNode;

			if (!ParseStringLiteralOperand(out propertyNameNode))
			{
				return (false);
			}

			antlrNode.SearchTerm = propertyNameNode;

			if (!TryConsumeToken(TokenId.CloseParen))
			{
				return (false);
			}
		}
		else if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
		{
			FullyQualifiedNameNode singleColumnNode;

			if (!ParseMultiPartIdentifier(out singleColumnNode))
			{
				return (false);
			}

			antlrNode.Arguments.Add(singleColumnNode);
			antlrNode.SetFunctionParameterType(ContainsFunctionParameterType.SingleColumn);
		}
		else if (GetLookAheadTokenKind() == TokenId.Multiplication)
		{
			// The kind was just checked, so this consume always succeeds. Only the parameter type
			// is recorded, and Arguments stays empty for *.
			if (!TryConsumeToken(TokenId.Multiplication))
			{
				return (false);
			}

			antlrNode.SetFunctionParameterType(ContainsFunctionParameterType.Star);
		}
		else
		{
			return (false);
		}

		if (!TryConsumeToken(TokenId.Comma))
		{
			return (false);
		}

		SqlExpression searchConditionNode;

		// The search condition is parsed as an OR-level expression and stored as FirstOperand.
		if (!ParseOrExpression(out searchConditionNode))
		{
			return (false);
		}

		antlrNode.FirstOperand = searchConditionNode;

		// A comma after the search condition commits to the LANGUAGE form. Any token other than
		// LANGUAGE after it fails the whole call.
		if (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();

			if (!TryConsumeToken(TokenId.Language))
			{
				return (false);
			}

			SqlExpression languageNode;

			if (!ParseOrExpression(out languageNode))
			{
				return (false);
			}

			antlrNode.SecondOperand = languageNode;
		}

		if (!TryConsumeToken(TokenId.CloseParen))
		{
			return (false);
		}

		antlrNode.EndOffset = Token.EndOffset;
		return (true);
	}

	/// <summary>
	/// Parses a full-text table call whose table name comes first, storing the parts in
	/// IndexDefinition2's properties. Owner holds the table name and IndexColumns the columns,
	/// parsed as select elements. Filegroup holds the free-text expression, PartitionScheme the
	/// language expression and Compression the trailing expression. The function keyword at the
	/// lookahead is consumed without a check.
	/// </summary>
	private bool ParseFreeTextTable(out IndexDefinition2 antlrNode)
	{
		antlrNode = new IndexDefinition2(LookAheadToken.TextRange);
		Advance();

		if (!TryConsumeToken(TokenId.OpenParen))
		{
			return (false);
		}

		FullyQualifiedNameNode tableNode;

		if (!ParseMultiPartIdentifier(out tableNode))
		{
			return (false);
		}

		antlrNode.Owner = tableNode;

		if (!TryConsumeToken(TokenId.Comma))
		{
			return (false);
		}

		// Columns are either a parenthesised list of select elements or one select element. The
		// single form is accepted only when one of the listed lookahead checks holds.
		if (GetLookAheadTokenKind() == TokenId.OpenParen)
		{
			Advance();

			AssignmentNode2 columnNode;

			if (!ParseSelectElement(out columnNode))
			{
				return (false);
			}

			antlrNode.IndexColumns.Add(columnNode);

			// The list needs at least one element, and each comma must be followed by another
			// element.
			while (GetLookAheadTokenKind() == TokenId.Comma)
			{
				Advance();

				if (!ParseSelectElement(out columnNode))
				{
					return (false);
				}

				antlrNode.IndexColumns.Add(columnNode);
			}

			if (!TryConsumeToken(TokenId.CloseParen))
			{
				return (false);
			}
		}
		else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsNamedArgument() || AheadIsCompoundAssignment() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
		{
			AssignmentNode2 singleColumnNode;

			if (!ParseSelectElement(out singleColumnNode))
			{
				return (false);
			}

			antlrNode.IndexColumns.Add(singleColumnNode);
		}
		else
		{
			return (false);
		}

		if (!TryConsumeToken(TokenId.Comma))
		{
			return (false);
		}

		SqlExpression freeTextNode;

		if (!ParseOrExpression(out freeTextNode))
		{
			return (false);
		}

		antlrNode.Filegroup = freeTextNode;

		// The optional tail after the free-text expression is ", LANGUAGE x" with an optional ",
		// n", or ", n" alone. For ", LANGUAGE 10, 5", PartitionScheme gets 10 and Compression gets
		// 5. For ", 5", only Compression is set and PartitionScheme stays unset.
		if (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();

			if (GetLookAheadTokenKind() == TokenId.Language)
			{
				Advance();

				SqlExpression languageNode;

				if (!ParseOrExpression(out languageNode))
				{
					return (false);
				}

				antlrNode.PartitionScheme = languageNode;

				if (GetLookAheadTokenKind() == TokenId.Comma)
				{
					Advance();

					SqlExpression topNode;

					if (!ParseOrExpression(out topNode))
					{
						return (false);
					}

					antlrNode.Compression = topNode;
				}
			}
			else if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall())
			{
				SqlExpression topOnlyNode;

				if (!ParseOrExpression(out topOnlyNode))
				{
					return (false);
				}

				antlrNode.Compression = topOnlyNode;
			}
			else
			{
				return (false);
			}
		}

		if (!TryConsumeToken(TokenId.CloseParen))
		{
			return (false);
		}

		antlrNode.EndOffset = Token.EndOffset;
		return (true);
	}

	/// <summary>
	/// Builds a node for a lone keyword. It consumes exactly one token, so both start and end come
	/// from that token.
	/// </summary>
	private bool ParseKeywordOnly(out PlainStatement antlrNode)
	{
		antlrNode = new PlainStatement(LookAheadToken.TextRange);
		Advance();
		antlrNode.EndOffset = Token.EndOffset;
		return (true);
	}

	/// <summary>
	/// Parses a conversion call whose data type comes first, (type, value [, style]), optionally
	/// followed by COLLATE name. The keyword at the lookahead is consumed without a check. The type
	/// goes into Selector, the value into WhenValue, the style into ElseValue and the collation
	/// into Inner.
	/// </summary>
	private bool ParseConvertFunction(out PredicateExpression antlrNode)
	{
		antlrNode = new PredicateExpression(LookAheadToken.TextRange);
		Advance();

		if (!TryConsumeToken(TokenId.OpenParen))
		{
			return (false);
		}

		DataTypeReference dataTypeNode;

		if (!ParseDataType(out dataTypeNode))
		{
			return (false);
		}

		antlrNode.Selector = dataTypeNode;

		if (!TryConsumeToken(TokenId.Comma))
		{
			return (false);
		}

		SqlExpression valueNode;

		if (!ParseOrExpression(out valueNode))
		{
			return (false);
		}

		antlrNode.WhenValue = valueNode;

		// The style is optional; with only two arguments ElseValue stays unset.
		if (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();

			SqlExpression styleNode;

			if (!ParseOrExpression(out styleNode))
			{
				return (false);
			}

			antlrNode.ElseValue = styleNode;
		}

		if (!TryConsumeToken(TokenId.CloseParen))
		{
			return (false);
		}

		// COLLATE is looked for only after the closing parenthesis. When it is present, the
		// EndOffset set below covers the collation name.
		if (GetLookAheadTokenKind() == TokenId.Collate)
		{
			Advance();

			SimpleName collationNode;

			if (!ParseIdentifier(out collationNode))
			{
				return (false);
			}

			antlrNode.Inner = collationNode;
		}

		antlrNode.EndOffset = Token.EndOffset;
		return (true);
	}

	/// <summary>
	/// Dispatches a CREATE statement to the sub-parser for its object kind. Most kinds are keyed by
	/// a single token and some by two (CLUSTERED COLUMNSTORE, XML SCHEMA). Some prefix keywords are
	/// consumed here before the sub-parser sees the second keyword. Whatever node comes back is
	/// then re-spanned to start at CREATE.
	/// </summary>
	private bool ParseCreateStatement2(out Statement antlrNode)
	{
		antlrNode = null;
		Parser.Base.Token next = LookAheadToken;
		// Offset of CREATE, used at the end as the statement's start.
		int start = next.StartOffset;
		bool orAlter = false;

		// Consumes CREATE without checking it, so the caller must already have matched it.
		Advance();

		// Tokens flagged in OrAlterCreatableTokens lead to the branch that understands OR ALTER.
		// OR must be followed by ALTER, otherwise the statement fails.
		if (OrAlterCreatableTokens[(int)LookAheadToken.Id] != 0)
		{
			if (GetLookAheadTokenKind() == TokenId.Or)
			{
				Advance();

				if (!TryConsumeToken(TokenId.Alter))
				{
					return (false);
				}

				orAlter = true;
			}

			TokenId programmableKind = GetLookAheadTokenKind();

			// PROC and PROCEDURE reach the same sub-parser.
			if (programmableKind == TokenId.Proc || programmableKind == TokenId.Procedure)
			{
				if (!ParseCreateProcedure(out CreateProcedureStatement procedureNode))
				{
					return (false);
				}
				antlrNode = procedureNode;
			}
			else
			{
				switch (programmableKind)
				{
				case TokenId.Function:
					if (!ParseCreateFunction(out CreateFunctionStatement functionNode))
					{
						return (false);
					}
					antlrNode = functionNode;
					break;

				case TokenId.Trigger:
					if (!ParseCreateTrigger(out CreateTriggerStatement triggerNode))
					{
						return (false);
					}
					antlrNode = triggerNode;
					break;

				case TokenId.View:
					if (!ParseCreateView(out CreateViewStatement3 viewNode))
					{
						return (false);
					}
					antlrNode = viewNode;
					break;

				case TokenId.Materialized:
					if (!ParseCreateMaterializedView(out CreateViewStatement2 materializedViewNode))
					{
						return (false);
					}
					antlrNode = materializedViewNode;
					break;

				default:
					return (false);
				}
			}

			// Only nodes derived from AlterableStatement carry the flag. SetOrAlter is called with
			// false when OR ALTER was absent, and for any other node type the flag is dropped.
			AlterableStatement alterableNode = antlrNode as AlterableStatement;

			if (alterableNode != null)
			{
				alterableNode.SetOrAlter(orAlter);
			}
		}
		else
		{
			// For these kinds the sub-parser is entered with the object keyword still at the
			// lookahead. The exceptions are cases below that first consume a prefix keyword:
			// COLUMN, DATABASE, EVENT, EXTERNAL, FULLTEXT, PARTITION or SERVER.
			switch (GetLookAheadTokenKind())
			{
			case TokenId.Table:
				if (!ParseCreateTable(out CreateTableStatement3 tableNode))
				{
					return (false);
				}
				antlrNode = tableNode;
				break;

			case TokenId.Aggregate:
				if (!ParseCreateAggregate(out CaseStatement2 aggregateNode))
				{
					return (false);
				}
				antlrNode = aggregateNode;
				break;

			case TokenId.Application:
				if (!ParseCreateApplicationRole(out CreateApplicationRoleStatement applicationRoleNode))
				{
					return (false);
				}
				antlrNode = applicationRoleNode;
				break;

			case TokenId.Assembly:
				if (!ParseCreateAssembly(out CreateAssemblyStatement assemblyNode))
				{
					return (false);
				}
				antlrNode = assemblyNode;
				break;

			case TokenId.Asymmetric:
				if (!ParseCreateAsymmetricKey(out MergeStatement asymmetricKeyNode))
				{
					return (false);
				}
				antlrNode = asymmetricKeyNode;
				break;

			case TokenId.Availability:
				if (!ParseCreateAvailabilityGroup(out CompoundStatement4 availabilityGroupNode))
				{
					return (false);
				}
				antlrNode = availabilityGroupNode;
				break;

			case TokenId.Broker:
				if (!ParseCreateBrokerPriority(out ClauseStatement2 brokerPriorityNode))
				{
					return (false);
				}
				antlrNode = brokerPriorityNode;
				break;

			case TokenId.Certificate:
				if (!ParseCreateCertificate(out CreateIndexStatement3 certificateNode))
				{
					return (false);
				}
				antlrNode = certificateNode;
				break;

			case TokenId.Column:
				// COLUMN is consumed here; ENCRYPTION or MASTER must follow, and it stays at the
				// lookahead for the sub-parser.
				Advance();

				switch (GetLookAheadTokenKind())
				{
				case TokenId.Encryption:
					if (!ParseCreateColumnEncryptionKey(out WhenStatement columnEncryptionKeyNode))
					{
						return (false);
					}
					antlrNode = columnEncryptionKeyNode;
					break;

				case TokenId.Master:
					if (!ParseCreateColumnMasterKey(out NameListStatement columnMasterKeyNode))
					{
						return (false);
					}
					antlrNode = columnMasterKeyNode;
					break;

				default:
					return (false);
				}
				break;

			case TokenId.Contract:
				if (!ParseCreateContract(out TwoChildStatement contractNode))
				{
					return (false);
				}
				antlrNode = contractNode;
				break;

			case TokenId.Credential:
				if (!ParseCreateCredential(out BinaryStatement credentialNode))
				{
					return (false);
				}
				antlrNode = credentialNode;
				break;

			case TokenId.Cryptographic:
				if (!ParseCreateCryptographicProvider(out PairStatement3 cryptographicProviderNode))
				{
					return (false);
				}
				antlrNode = cryptographicProviderNode;
				break;

			case TokenId.Database:
				// After DATABASE, SCOPED is consumed as well before the scoped-credential
				// sub-parser is called. Otherwise a name must follow, and ParseCreateDatabase
				// begins at that name.
				Advance();

				if (GetLookAheadTokenKind() == TokenId.Scoped)
				{
					Advance();

					if (!ParseCreateDatabaseScopedCredential(out TripleBodyStatement scopedCredentialNode))
					{
						return (false);
					}
					antlrNode = scopedCredentialNode;
				}
				else if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
				{
					if (!ParseCreateDatabase(out CopyIntoStatement databaseNode))
					{
						return (false);
					}
					antlrNode = databaseNode;
				}
				else
				{
					return (false);
				}
				break;

			case TokenId.Default:
				if (!ParseCreateDefault(out IdentifierExpressionPair defaultNode))
				{
					return (false);
				}
				antlrNode = defaultNode;
				break;

			case TokenId.Endpoint:
				if (!ParseCreateEndpoint(out TableSourceClause endpointNode))
				{
					return (false);
				}
				antlrNode = endpointNode;
				break;

			case TokenId.Event:
				// EVENT is consumed here; NOTIFICATION or SESSION must follow.
				Advance();

				switch (GetLookAheadTokenKind())
				{
				case TokenId.Notification:
					if (!ParseCreateEventNotification(out MultiBlockStatement eventNotificationNode))
					{
						return (false);
					}
					antlrNode = eventNotificationNode;
					break;

				case TokenId.Session:
					if (!ParseCreateEventSession(out MultiPartStatement eventSessionNode))
					{
						return (false);
					}
					antlrNode = eventSessionNode;
					break;

				default:
					return (false);
				}
				break;

			case TokenId.External:
				// EXTERNAL is consumed here. The next keyword selects one of six sub-parsers and
				// stays at the lookahead for it.
				Advance();

				switch (GetLookAheadTokenKind())
				{
				case TokenId.Data:
					if (!ParseCreateExternalDataSource(out AlterStatement externalDataSourceNode))
					{
						return (false);
					}
					antlrNode = externalDataSourceNode;
					break;

				case TokenId.File:
					if (!ParseCreateExternalFileFormat(out GroupedItemsStatement externalFileFormatNode))
					{
						return (false);
					}
					antlrNode = externalFileFormatNode;
					break;

				case TokenId.Language:
					if (!ParseCreateExternalLanguage(out CreateExternalLanguageStatement externalLanguageNode))
					{
						return (false);
					}
					antlrNode = externalLanguageNode;
					break;

				case TokenId.Library:
					if (!ParseCreateExternalLibrary(out MergeStatementNode externalLibraryNode))
					{
						return (false);
					}
					antlrNode = externalLibraryNode;
					break;

				case TokenId.Resource:
					if (!ParseCreateResourcePool(out ListStatementNode2 externalResourcePoolNode))
					{
						return (false);
					}
					antlrNode = externalResourcePoolNode;
					break;

				case TokenId.Table:
					if (!ParseCreateExternalTable(out CreateExternalTableStatement externalTableNode))
					{
						return (false);
					}
					antlrNode = externalTableNode;
					break;

				default:
					return (false);
				}
				break;

			case TokenId.Fulltext:
				// FULLTEXT is consumed here; CATALOG, INDEX or STOPLIST must follow.
				Advance();

				switch (GetLookAheadTokenKind())
				{
				case TokenId.Catalog:
					if (!ParseCreateFulltextCatalog(out RowSourceStatement fulltextCatalogNode))
					{
						return (false);
					}
					antlrNode = fulltextCatalogNode;
					break;

				case TokenId.Index:
					if (!ParseCreateFulltextIndex(out ExecuteStatement2 fulltextIndexNode))
					{
						return (false);
					}
					antlrNode = fulltextIndexNode;
					break;

				case TokenId.Stoplist:
					if (!ParseCreateFromSource(out ConditionalStatement5 fulltextStoplistNode))
					{
						return (false);
					}
					antlrNode = fulltextStoplistNode;
					break;

				default:
					return (false);
				}
				break;

			default:
				// Index-starting tokens are tested before the keyword switch, so a token flagged
				// in IndexStartTokens is parsed as an index even if a case below lists it.
				// CLUSTERED COLUMNSTORE is caught by a two-token check. The break leaves the outer
				// switch.
				if (IndexStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsTokenSequence(TokenId.Clustered) && AheadTwoIs(TokenId.Columnstore))
				{
					if (!ParseCreateIndex(out AlterIndexStatement2 indexNode))
					{
						return (false);
					}
					antlrNode = indexNode;
					break;
				}

				switch (GetLookAheadTokenKind())
				{
				case TokenId.Login:
					if (!ParseCreateLogin(out CreateStatementNode loginNode))
					{
						return (false);
					}
					antlrNode = loginNode;
					break;

				case TokenId.Master:
					if (!ParseCreateMasterKey(out ExpressionStatement2 masterKeyNode))
					{
						return (false);
					}
					antlrNode = masterKeyNode;
					break;

				case TokenId.Message:
					if (!ParseCreateMessageType(out ThreeOperandStatement messageTypeNode))
					{
						return (false);
					}
					antlrNode = messageTypeNode;
					break;

				case TokenId.Partition:
					// PARTITION is consumed here; FUNCTION or SCHEME must follow.
					Advance();

					switch (GetLookAheadTokenKind())
					{
					case TokenId.Function:
						if (!ParseCreatePartitionFunction(out CompoundStatement3 partitionFunctionNode))
						{
							return (false);
						}
						antlrNode = partitionFunctionNode;
						break;

					case TokenId.Scheme:
						if (!ParseCreatePartitionScheme(out NameListNode partitionSchemeNode))
						{
							return (false);
						}
						antlrNode = partitionSchemeNode;
						break;

					default:
						return (false);
					}
					break;

				case TokenId.Queue:
					if (!ParseCreateQueue(out CreateTableStatement8 queueNode))
					{
						return (false);
					}
					antlrNode = queueNode;
					break;

				case TokenId.Remote:
					if (!ParseCreateRemoteServiceBinding(out DeclarationStatement remoteServiceBindingNode))
					{
						return (false);
					}
					antlrNode = remoteServiceBindingNode;
					break;

				case TokenId.Resource:
					if (!ParseResourcePoolAffinity(out AlterResourcePoolAffinityStatement resourcePoolNode))
					{
						return (false);
					}
					antlrNode = resourcePoolNode;
					break;

				case TokenId.Role:
					if (!ParseCreateWithAuthorization(out TwoBranchStatement roleNode))
					{
						return (false);
					}
					antlrNode = roleNode;
					break;

				case TokenId.Route:
					if (!ParseCreateRoute(out MergeStatement3 routeNode))
					{
						return (false);
					}
					antlrNode = routeNode;
					break;

				case TokenId.Rule:
					if (!ParseCreateNameAsExpression(out AssignmentNode7 ruleNode))
					{
						return (false);
					}
					antlrNode = ruleNode;
					break;

				case TokenId.Schema:
					if (!ParseCreateSchema(out PairStatement schemaNode))
					{
						return (false);
					}
					antlrNode = schemaNode;
					break;

				case TokenId.Search:
					if (!ParseCreateSearchPropertyList(out AssignmentStatement2 searchPropertyListNode))
					{
						return (false);
					}
					antlrNode = searchPropertyListNode;
					break;

				case TokenId.Security:
					if (!ParseCreateSecurityPolicy(out CompoundStatement securityPolicyNode))
					{
						return (false);
					}
					antlrNode = securityPolicyNode;
					break;

				case TokenId.Selective:
					if (!ParseCreateSelectiveXmlIndex(out CreateSelectiveXmlIndexStatement selectiveXmlIndexNode))
					{
						return (false);
					}
					antlrNode = selectiveXmlIndexNode;
					break;

				case TokenId.Sequence:
					if (!ParseCreateSequence(out CreateSequenceStatement2 sequenceNode))
					{
						return (false);
					}
					antlrNode = sequenceNode;
					break;

				case TokenId.Server:
					// SERVER is consumed here. After AUDIT, which is consumed too, SPECIFICATION
					// is checked first, so that token always selects the audit specification
					// parser; an identifier selects the server audit parser.
					Advance();

					switch (GetLookAheadTokenKind())
					{
					case TokenId.Audit:
						Advance();

						if (AheadIsTokenSequence(TokenId.Specification))
						{
							if (!ParseCreateServerAuditSpecification(out MergeStatement6 auditSpecificationNode))
							{
								return (false);
							}
							antlrNode = auditSpecificationNode;
						}
						else if (AheadIsIdentifier())
						{
							if (!ParseCreateServerAudit(out CreateServerAuditStatement serverAuditNode))
							{
								return (false);
							}
							antlrNode = serverAuditNode;
						}
						else
						{
							return (false);
						}
						break;

					case TokenId.Role:
						if (!ParseCreateWithOwner(out PairedExpressionNode serverRoleNode))
						{
							return (false);
						}
						antlrNode = serverRoleNode;
						break;

					default:
						return (false);
					}
					break;

				case TokenId.Service:
					if (!ParseCreateService(out TsqlListStatement serviceNode))
					{
						return (false);
					}
					antlrNode = serviceNode;
					break;

				case TokenId.Type:
					if (!ParseCreateGeneric(out CreateGenericStatement genericNode))
					{
						return (false);
					}
					antlrNode = genericNode;
					break;

				case TokenId.Statistics:
					if (!ParseCreateStatistics(out TableDefinitionStatement2 statisticsNode))
					{
						return (false);
					}
					antlrNode = statisticsNode;
					break;

				case TokenId.Symmetric:
					if (!ParseCreateSymmetricKey(out CaseStatement symmetricKeyNode))
					{
						return (false);
					}
					antlrNode = symmetricKeyNode;
					break;

				case TokenId.Synonym:
					if (!ParseNameAssignment(out CreateSynonymStatement synonymNode))
					{
						return (false);
					}
					antlrNode = synonymNode;
					break;

				case TokenId.User:
					if (!ParseCreateUser(out CreateUserTypeStatement userNode))
					{
						return (false);
					}
					antlrNode = userNode;
					break;

				case TokenId.Workload:
					if (!ParseCreateWorkloadGroup(out MultiPartStatement3 workloadGroupNode))
					{
						return (false);
					}
					antlrNode = workloadGroupNode;
					break;

				default:
					// XML SCHEMA is checked before the XML index test because both start with XML.
					// PRIMARY, or XML not followed by SCHEMA, goes to ParseCreateXmlIndex.
					if (AheadIsTokenSequence(TokenId.Xml) && AheadTwoIs(TokenId.Schema))
					{
						if (!ParseCreateXmlSchemaCollection(out ControlStatement xmlSchemaCollectionNode))
						{
							return (false);
						}
						antlrNode = xmlSchemaCollectionNode;
					}
					else
					{
						TokenId xmlIndexKind = GetLookAheadTokenKind();

						if (xmlIndexKind == TokenId.Primary || xmlIndexKind == TokenId.Xml)
						{
							if (!ParseCreateXmlIndex(out LoopStatement xmlIndexNode))
							{
								return (false);
							}
							antlrNode = xmlIndexNode;
						}
						else
						{
							return (false);
						}
					}
					break;
				}
				break;
			}
		}

		// The sub-parser's start is replaced by the CREATE offset, so the statement covers CREATE,
		// OR ALTER and any prefix keywords. For "CREATE OR ALTER VIEW v ..." at offset 0, the
		// statement starts at 0 although VIEW sits at offset 16.
		antlrNode.StartOffset = start;
		Statement node = antlrNode;
		next = Token;
		// The end is reset to the last consumed token, whatever the sub-parser recorded.
		node.EndOffset = next.EndOffset;
		return (true);
	}

	private bool ParseVariableAssignment(out LikePredicate antlrNode)
	{
		antlrNode = new LikePredicate(LookAheadToken.TextRange);

		SimpleName variableNode;

		if (!ParseStringIdentifier(out variableNode))
		{
			return (false);
		}

		antlrNode.Operand = variableNode;

		DataTypeReference dataTypeNode;

		if (!ParseDataType(out dataTypeNode))
		{
			return (false);
		}

		antlrNode.Pattern = dataTypeNode;
		antlrNode.EndOffset = Token.EndOffset;
		return (true);
	}

	/// <summary>
	/// Parses a comma-separated list of column encryption key value items into Statements, closed
	/// by a close parenthesis. The token at the lookahead on entry is consumed without a check, so
	/// the caller must already have matched the list's opening token. At least one item is
	/// required.
	/// </summary>
	private bool ParseColumnEncryptionKeyValues(out StatementBlock4 antlrNode)
	{
		antlrNode = new StatementBlock4(LookAheadToken.TextRange);
		Advance();

		ColumnEncryptionKeySubItem valueNode;

		if (!ParseColumnEncryptionKeyValue(out valueNode))
		{
			return (false);
		}

		antlrNode.Statements.Add(valueNode);

		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();

			if (!ParseColumnEncryptionKeyValue(out valueNode))
			{
				return (false);
			}

			antlrNode.Statements.Add(valueNode);
		}

		if (!TryConsumeToken(TokenId.CloseParen))
		{
			return (false);
		}

		antlrNode.EndOffset = Token.EndOffset;
		return (true);
	}

	/// <summary>
	/// Parses one item of the form NAME = value, where the name picks both the value parser and the
	/// slot. COLUMN_MASTER_KEY takes an identifier into PrimaryPart, ALGORITHM a quoted string into
	/// SecondaryPart and ENCRYPTED_VALUE a literal into TertiaryPart. Each item fills only its own
	/// slot. Repeats and order are not checked, so "ALGORITHM = 'a', ALGORITHM = 'b'" yields two
	/// items.
	/// </summary>
	private bool ParseColumnEncryptionKeyValue(out ColumnEncryptionKeySubItem antlrNode)
	{
		antlrNode = new ColumnEncryptionKeySubItem(LookAheadToken.TextRange);

		switch (GetLookAheadTokenKind())
		{
		case TokenId.Column_Master_Key:
			Advance();
			antlrNode.SetSubItemType(CreateColumnEncryptionKeySubItemType.ColumnMasterKey);

			if (!TryConsumeToken(TokenId.Equality))
			{
				return (false);
			}

			if (!ParseIdentifier(out SimpleName masterKeyNode))
			{
				return (false);
			}

			antlrNode.PrimaryPart = masterKeyNode;
			break;

		case TokenId.Algorithm:
			Advance();
			antlrNode.SetSubItemType(CreateColumnEncryptionKeySubItemType.ColumnMasterKeAlgorithm);

			if (!TryConsumeToken(TokenId.Equality))
			{
				return (false);
			}

			if (!ParseStringLiteralOperand(out QuotedStringLiteral algorithmNode))
			{
				return (false);
			}

			antlrNode.SecondaryPart = algorithmNode;
			break;

		case TokenId.Encrypted_Value:
			Advance();
			antlrNode.SetSubItemType(CreateColumnEncryptionKeySubItemType.EncryptedValue);

			if (!TryConsumeToken(TokenId.Equality))
			{
				return (false);
			}

			if (!ParseLiteral(out NamedNode3 encryptedValueNode))
			{
				return (false);
			}

			antlrNode.TertiaryPart = encryptedValueNode;
			break;

		default:
			// Any other token fails before anything is consumed.
			return (false);
		}

		antlrNode.EndOffset = Token.EndOffset;
		return (true);
	}

	/// <summary>
	/// Parses CONTRACT name [AUTHORIZATION owner] (message, ...). The name goes into LeftOperand
	/// and the owner into RightOperand, which stays unset without AUTHORIZATION. Each message from
	/// ParseContractMessage is added to ListItems. The parenthesised list is mandatory and must
	/// hold at least one message.
	/// </summary>
	private bool ParseCreateContract(out TwoChildStatement antlrNode)
	{
		antlrNode = new TwoChildStatement(LookAheadToken.TextRange);
		Advance();

		SimpleName contractNameNode;

		if (!ParseIdentifier(out contractNameNode))
		{
			return (false);
		}

		antlrNode.LeftOperand = contractNameNode;

		if (GetLookAheadTokenKind() == TokenId.Authorization)
		{
			Advance();

			SimpleName ownerNode;

			if (!ParseIdentifier(out ownerNode))
			{
				return (false);
			}

			antlrNode.RightOperand = ownerNode;
		}

		if (!TryConsumeToken(TokenId.OpenParen))
		{
			return (false);
		}

		UnaryNode messageNode;

		if (!ParseContractMessage(out messageNode))
		{
			return (false);
		}

		antlrNode.ListItems.Add(messageNode);

		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();

			if (!ParseContractMessage(out messageNode))
			{
				return (false);
			}

			antlrNode.ListItems.Add(messageNode);
		}

		if (!TryConsumeToken(TokenId.CloseParen))
		{
			return (false);
		}

		antlrNode.EndOffset = Token.EndOffset;
		return (true);
	}

	/// <summary>
	/// Parses what follows CREATE DATABASE: a multi-part name, an optional COLLATE name and a
	/// mandatory parenthesised list of at least one option. It consumes no keyword first, since
	/// ParseCreateStatement2 already took DATABASE and left the name at the lookahead. The name
	/// goes into CopyTargetNode, the collation into CopySourceNode and the options into
	/// CopyColumnList.
	/// </summary>
	private bool ParseCreateDatabase(out CopyIntoStatement antlrNode)
	{
		antlrNode = new CopyIntoStatement(LookAheadToken.TextRange);

		FullyQualifiedNameNode databaseNameNode;

		if (!ParseMultiPartIdentifier(out databaseNameNode))
		{
			return (false);
		}

		antlrNode.CopyTargetNode = databaseNameNode;

		if (GetLookAheadTokenKind() == TokenId.Collate)
		{
			Advance();

			SimpleName collationNode;

			if (!ParseIdentifier(out collationNode))
			{
				return (false);
			}

			antlrNode.CopySourceNode = collationNode;
		}

		if (!TryConsumeToken(TokenId.OpenParen))
		{
			return (false);
		}

		DatabaseOptionNode optionNode;

		if (!ParseDatabaseOption(out optionNode))
		{
			return (false);
		}

		antlrNode.CopyColumnList.Add(optionNode);

		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();

			if (!ParseDatabaseOption(out optionNode))
			{
				return (false);
			}

			antlrNode.CopyColumnList.Add(optionNode);
		}

		if (!TryConsumeToken(TokenId.CloseParen))
		{
			return (false);
		}

		antlrNode.EndOffset = Token.EndOffset;
		return (true);
	}

	/// <summary>
	/// Parses one database option of the form KEYWORD = value. Each kind writes a different
	/// property, so a node has only one of Value, First or Second set. "MAXSIZE = 10 GB" sets Value
	/// to the numeric literal 10, and the GB unit is mandatory. EDITION and SERVICE_OBJECTIVE take
	/// quoted strings.
	/// </summary>
	private bool ParseDatabaseOption(out DatabaseOptionNode antlrNode)
	{
		antlrNode = new DatabaseOptionNode(LookAheadToken.TextRange);

		switch (GetLookAheadTokenKind())
		{
		case TokenId.Maxsize:
			Advance();
			antlrNode.SetOptionKind(FabricWarehouseDatabaseOptionType.MaxSize);

			if (!TryConsumeToken(TokenId.Equality))
			{
				return (false);
			}

			if (!ParseNameLiteral(out NumericLiteral maxSizeNode))
			{
				return (false);
			}

			antlrNode.Value = maxSizeNode;

			if (!TryConsumeToken(TokenId.Gb))
			{
				return (false);
			}
			break;

		case TokenId.Edition:
			Advance();
			antlrNode.SetOptionKind(FabricWarehouseDatabaseOptionType.Edition);

			if (!TryConsumeToken(TokenId.Equality))
			{
				return (false);
			}

			if (!ParseStringLiteralOperand(out QuotedStringLiteral editionNode))
			{
				return (false);
			}

			antlrNode.First = editionNode;
			break;

		case TokenId.Service_Objective:
			Advance();
			antlrNode.SetOptionKind(FabricWarehouseDatabaseOptionType.ServiceObjective);

			if (!TryConsumeToken(TokenId.Equality))
			{
				return (false);
			}

			if (!ParseStringLiteralOperand(out QuotedStringLiteral serviceObjectiveNode))
			{
				return (false);
			}

			antlrNode.Second = serviceObjectiveNode;
			break;

		default:
			// Any other token fails before anything is consumed.
			return (false);
		}

		antlrNode.EndOffset = Token.EndOffset;
		return (true);
	}

	/// <summary>
	/// Parses DEFAULT name AS expression, with the multi-part name in Identifier and the OR-level
	/// expression in Expression. AS is required between them.
	/// </summary>
	private bool ParseCreateDefault(out IdentifierExpressionPair antlrNode)
	{
		antlrNode = new IdentifierExpressionPair(LookAheadToken.TextRange);
		Advance();

		FullyQualifiedNameNode defaultNameNode;

		if (!ParseMultiPartIdentifier(out defaultNameNode))
		{
			return (false);
		}

		antlrNode.Identifier = defaultNameNode;

		if (!TryConsumeToken(TokenId.As))
		{
			return (false);
		}

		SqlExpression valueNode;

		if (!ParseOrExpression(out valueNode))
		{
			return (false);
		}

		antlrNode.Expression = valueNode;
		antlrNode.EndOffset = Token.EndOffset;
		return (true);
	}

	/// <summary>
	/// Parses ENDPOINT name followed by optional AUTHORIZATION, STATE, AS TCP and FOR clauses. Each
	/// clause is tested once in that fixed order, so the clauses must appear in that order. A
	/// clause out of order is left unconsumed for the caller.
	/// </summary>
	private bool ParseCreateEndpoint(out TableSourceClause antlrNode)
	{
		Parser.Base.Token next = LookAheadToken;
		antlrNode = new TableSourceClause(next.TextRange);
		Advance();

		SimpleName endpointNameNode;

		if (!ParseIdentifier(out endpointNameNode))
		{
			return (false);
		}

		antlrNode.First = endpointNameNode;

		if (GetLookAheadTokenKind() == TokenId.Authorization)
		{
			Advance();

			SimpleName ownerNode;

			if (!ParseIdentifier(out ownerNode))
			{
				return (false);
			}

			antlrNode.Second = ownerNode;
		}

		if (GetLookAheadTokenKind() == TokenId.State)
		{
			Advance();

			if (!TryConsumeToken(TokenId.Equality))
			{
				return (false);
			}

			// The state value must be a token flagged in EndpointStateTokens; any other token
			// fails the statement.
			if (EndpointStateTokens[(int)LookAheadToken.Id] != 0)
			{
				Advance();
			}
			else
			{
				return (false);
			}
		}

		if (GetLookAheadTokenKind() == TokenId.As)
		{
			Advance();

			// Only TCP is accepted after AS. The protocol settings are then parsed by
			// ParseEndpointProtocol and stored in JoinType.
			if (!TryConsumeToken(TokenId.Tcp))
			{
				return (false);
			}

			QueryExpression3 protocolNode;

			if (!ParseEndpointProtocol(out protocolNode))
			{
				return (false);
			}

			antlrNode.JoinType = protocolNode;
		}

		if (GetLookAheadTokenKind() == TokenId.For)
		{
			Advance();

			// FOR picks the payload: SERVICE_BROKER options go into Condition, DATABASE_MIRRORING
			// options into Options, and TSQL is just the keyword. Any other token fails.
			switch (GetLookAheadTokenKind())
			{
			case TokenId.Service_Broker:
				Advance();

				if (!ParseServiceBrokerOptions(out ListNode3 serviceBrokerNode))
				{
					return (false);
				}

				antlrNode.Condition = serviceBrokerNode;
				break;

			case TokenId.Database_Mirroring:
				Advance();

				if (!ParseDatabaseMirroringOptions(out ItemListNode14 mirroringNode))
				{
					return (false);
				}

				antlrNode.Options = mirroringNode;
				break;

			case TokenId.Tsql:
				Advance();
				break;

			default:
				return (false);
			}
		}

		TableSourceClause node = antlrNode;
		next = Token;
		// The end is set from the last consumed token, so it follows whichever optional clause
		// came last.
		node.EndOffset = next.EndOffset;
		return (true);
	}
}
