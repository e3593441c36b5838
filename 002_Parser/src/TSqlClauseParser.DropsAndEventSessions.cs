/*
 * Turns the token stream into syntax nodes for single clauses: object names, optional IF EXISTS
 * prefixes, comma-separated name lists, trigger targets, encryption mechanisms, event session
 * add/drop clauses and session options. Every method follows one pattern. It builds its node from
 * the lookahead token's range, so the node starts where the clause starts. It then consumes tokens
 * with Advance and TryConsumeToken and hands names and expressions to shared helpers such as
 * ParseObjectNameToken and ParseColumnReference. Last, it sets EndOffset from the last consumed
 * token. A false result means no match: the out node is always assigned but may be half filled,
 * and these methods never rewind the tokens they consumed.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
	#region Private methods
	/// <summary>
	/// The caller leaves the lookahead on the clause's first keyword; that keyword is skipped
	/// without a check, and Pool must follow before the name.
	/// </summary>
	private bool ParseDropResourcePool(out WrapperStatement7 node)
	{
		node = new WrapperStatement7(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken(TokenId.Pool))
			return false;
		SimpleName name;
		if (!ParseObjectNameToken(out name))
			return false;
		node.Body = name;
		// Token is the last consumed token at this point, so EndOffset lands on the end of the
		// name, not on whatever follows it.
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads a skipped keyword, an optional IF EXISTS and one object name; SetIsOrdered(true)
	/// records that IF EXISTS was present, and without it the node keeps its default.
	/// </summary>
	private bool ParseDropRole(out SkipStatementNode node)
	{
		node = new SkipStatementNode(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			// IF without EXISTS fails the clause, since IF has already been consumed and nothing
			// here steps back.
			if (!TryConsumeToken(TokenId.Exists))
				return false;
			node.SetIsOrdered(true);
		}
		SimpleName name;
		if (!ParseObjectNameToken(out name))
			return false;
		node.Expression = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Same shape as ParseDropResourcePool but with no required keyword between the skipped token and
	/// the name.
	/// </summary>
	private bool ParseDropRoute(out BodyStatement node)
	{
		node = new BodyStatement(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseObjectNameToken(out name))
			return false;
		node.Body = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Skipped keyword, optional IF EXISTS recorded by SetEnabled, then one or more comma-separated
	/// column references; for "x IF EXISTS a, b.c" Items ends with two entries.
	/// </summary>
	private bool ParseDropRule(out ListStatementNode node)
	{
		node = new ListStatementNode(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
				return false;
			node.SetEnabled(true);
		}
		FullyQualifiedNameNode temp;
		if (!ParseColumnReference(out temp))
			return false;
		node.Items.Add(temp);
		// The loop stops at the first token that is not a comma, so a trailing comma makes the
		// next ParseColumnReference fail the whole clause.
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			FullyQualifiedNameNode next;
			if (!ParseColumnReference(out next))
				return false;
			node.Items.Add(next);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	private bool ParseDropSchema(out SingleExpressionStatement2 node)
	{
		node = new SingleExpressionStatement2(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseObjectNameToken(out name))
			return false;
		node.Expression = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// After the skipped keyword, Policy is required; then come an optional IF EXISTS, recorded by
	/// SetFlag, and exactly one column reference stored as Target.
	/// </summary>
	private bool ParseDropSecurityPolicy(out FlagStatement2 node)
	{
		node = new FlagStatement2(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken(TokenId.Policy))
			return false;
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
				return false;
			node.SetFlag(true);
		}
		FullyQualifiedNameNode target;
		if (!ParseColumnReference(out target))
			return false;
		node.Target = target;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Same grammar as ParseDropRule; IF EXISTS is recorded through SetAll and the names go
	/// into Items of a TableListStatement.
	/// </summary>
	private bool ParseDropSequence(out TableListStatement node)
	{
		node = new TableListStatement(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
				return false;
			node.SetAll(true);
		}
		FullyQualifiedNameNode temp;
		if (!ParseColumnReference(out temp))
			return false;
		node.Items.Add(temp);
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			FullyQualifiedNameNode next;
			if (!ParseColumnReference(out next))
				return false;
			node.Items.Add(next);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Unlike its neighbours, this method skips no leading token, so the name must be the current
	/// lookahead.
	/// </summary>
	private bool ParseDropServerAudit(out WrappedStatement9 node)
	{
		node = new WrappedStatement9(LookAheadToken.TextRange);
		SimpleName name;
		if (!ParseObjectNameToken(out name))
			return false;
		node.Inner = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Skips one token and stores the following object name in Expression.
	/// </summary>
	private bool ParseDropServerAuditSpecification(out ExpressionStatementNode node)
	{
		node = new ExpressionStatementNode(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseObjectNameToken(out name))
			return false;
		node.Expression = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Skips one token and stores the following object name in Name.
	/// </summary>
	private bool ParseDropServerRole(out SingleNameStatement2 node)
	{
		node = new SingleNameStatement2(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseObjectNameToken(out name))
			return false;
		node.Name = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Skips one token and stores the following object name in Inner.
	/// </summary>
	private bool ParseDropService(out WrapperStatement8 node)
	{
		node = new WrapperStatement8(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseObjectNameToken(out name))
			return false;
		node.Inner = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Chooses between ASYMMETRIC KEY name and CERTIFICATE name from the lookahead alone, with no
	/// leading token skipped; any other token fails. The asymmetric name goes into Password and the
	/// certificate name into Key, so readers must pick the field that matches the crypto type.
	/// </summary>
	private bool ParseCryptoProviderClause(out KeyProviderNode node)
	{
		node = new KeyProviderNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Asymmetric:
				Advance();
				if (!TryConsumeToken(TokenId.Key))
					return false;
				node.SetCryptoType(CryptoType.AsymmetricKey);
				SimpleName asymmetricName;
				if (!ParseObjectNameToken(out asymmetricName))
					return false;
				node.Password = asymmetricName;
				break;
			case TokenId.Certificate:
				Advance();
				node.SetCryptoType(CryptoType.Certificate);
				SimpleName certificateName;
				if (!ParseObjectNameToken(out certificateName))
					return false;
				node.Key = certificateName;
				break;
			default:
				return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Skipped keyword followed by a non-empty comma list of column references, with no IF EXISTS
	/// form.
	/// </summary>
	private bool ParseDropStatistics(out ItemListStatement node)
	{
		node = new ItemListStatement(LookAheadToken.TextRange);
		Advance();
		FullyQualifiedNameNode temp;
		if (!ParseColumnReference(out temp))
			return false;
		node.Items.Add(temp);
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			FullyQualifiedNameNode next;
			if (!ParseColumnReference(out next))
				return false;
			node.Items.Add(next);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Optional IF EXISTS, recorded by SetIsEnabled, then exactly one column reference stored as
	/// Target.
	/// </summary>
	private bool ParseDropSynonym(out OptionStatement4 node)
	{
		node = new OptionStatement4(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
				return false;
			node.SetIsEnabled(true);
		}
		FullyQualifiedNameNode target;
		if (!ParseColumnReference(out target))
			return false;
		node.Target = target;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Optional IF EXISTS sets SetIfExists, and each comma-separated name is added to DropTargets
	/// in source order.
	/// </summary>
	private bool ParseDropTable(out DropStatement node)
	{
		node = new DropStatement(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
				return false;
			node.SetIfExists(true);
		}
		FullyQualifiedNameNode temp;
		if (!ParseColumnReference(out temp))
			return false;
		node.DropTargets.Add(temp);
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			FullyQualifiedNameNode next;
			if (!ParseColumnReference(out next))
				return false;
			node.DropTargets.Add(next);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Optional IF EXISTS, recorded by SetAllScope, then a non-empty comma list of trigger names,
	/// then an optional ON ALL SERVER or ON DATABASE scope.
	/// </summary>
	private bool ParseDropTriggerStatement(out DropTriggerStatement node)
	{
		node = new DropTriggerStatement(LookAheadToken.TextRange);
		Advance();

		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
				return false;
			node.SetAllScope(true);
		}
		FullyQualifiedNameNode temp;
		if (!ParseColumnReference(out temp))
			return false;
		node.Names.Add(temp);
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			// temp is reused: each reference is added to Names before the next parse assigns a new
			// one.
			if (!ParseColumnReference(out temp))
				return false;
			node.Names.Add(temp);
		}
		// Scope is reset to None before the optional ON, so input such as "t1, t2" with no ON
		// yields two names and scope None.
		node.SetScope(DropTriggerScope.None);
		if (GetLookAheadTokenKind() == TokenId.On)
		{
			Advance();
			switch (GetLookAheadTokenKind())
			{
				case TokenId.All:
					Advance();
					if (!TryConsumeToken(TokenId.Server))
						return false;
					node.SetScope(DropTriggerScope.OnAllServer);
					break;
				case TokenId.Database:
					Advance();
					node.SetScope(DropTriggerScope.OnDatabase);
					break;
				// ON followed by anything other than ALL or DATABASE fails, because ON has already
				// been consumed.
				default:
					return false;
						
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Optional IF EXISTS, recorded by SetEnabled, then a single column reference stored in Body.
	/// </summary>
	private bool ParseDropType(out OptionalStatement2 node)
	{
		node = new OptionalStatement2(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
				return false;
			node.SetEnabled(true);
		}
		FullyQualifiedNameNode body;
		if (!ParseColumnReference(out body))
			return false;
		node.Body = body;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Same grammar as ParseDropRole, but IF EXISTS is recorded with SetFlag and the
	/// object name goes into Body.
	/// </summary>
	private bool ParseDropUser(out FlaggedStatement3 node)
	{
		node = new FlaggedStatement3(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
				return false;
			node.SetFlag(true);
		}
		SimpleName name;
		if (!ParseObjectNameToken(out name))
			return false;
		node.Body = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Optional IF EXISTS, recorded by SetIsEnabled, then a non-empty comma list collected into
	/// Options.
	/// </summary>
	private bool ParseDropView(out OptionStatement node)
	{
		node = new OptionStatement(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If)
		{
			Advance();
			if (!TryConsumeToken(TokenId.Exists))
				return false;
			node.SetIsEnabled(true);
		}
		FullyQualifiedNameNode temp;
		if (!ParseColumnReference(out temp))
			return false;
		node.Options.Add(temp);
		while (GetLookAheadTokenKind() == TokenId.Comma)
		{
			Advance();
			FullyQualifiedNameNode next;
			if (!ParseColumnReference(out next))
				return false;
			node.Options.Add(next);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	private bool ParseDropWorkloadClassifier(out StatementWrapper2 node)
	{
		node = new StatementWrapper2(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseObjectNameToken(out name))
			return false;
		node.InnerStatement = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	private bool ParseDropWorkloadGroup(out WrappedStatement5 node)
	{
		node = new WrappedStatement5(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseObjectNameToken(out name))
			return false;
		node.Body = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads one object name and, if a dot follows, a second name. It then replaces Operand with a
	/// single SimpleName built from both. For example, a first name starting at offset 20 and a
	/// second ending at 31 give a merged name covering 20 to 31. Only one dot is handled; any
	/// further dot is left for the caller.
	/// </summary>
	private bool ParseQualifiedName(out OperandWrapperNode node)
	{
		node = new OperandWrapperNode(LookAheadToken.TextRange);
		SimpleName nextIdentifier = null;
		// Saved before parsing because the lookahead moves on; it becomes the start offset of the
		// merged name.
		int stateBack = LookAheadToken.StartOffset;
		SimpleName serverName;
		if (!ParseObjectNameToken(out serverName))
			return false;
		node.Operand = serverName;
		if (GetLookAheadTokenKind() == TokenId.Dot)
		{
			Advance();
			if (!ParseObjectNameToken(out nextIdentifier))
				return false;
			node.Operand = new SimpleName($"{node.Operand}.{nextIdentifier}", new TextRange(stateBack, nextIdentifier.EndOffset));
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// After the skipped keyword, TRIGGER is required. Then comes either ALL, recorded by
	/// SetEnabled, or a non-empty comma list of trigger names in Statements. ON and a target must
	/// follow.
	/// </summary>
	private bool ParseCreateTriggerOn(out TriggerStatement4 node)
	{
		node = new TriggerStatement4(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken(TokenId.Trigger))
			return false;
		if (GetLookAheadTokenKind() == TokenId.All)
		{
			Advance();
			node.SetEnabled(true);
		}
		else if (IdentifierStartSet[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
		{
			// A token counts as a name start if IdentifierStartSet has a nonzero entry for its id
			// or AheadIsIdentifier accepts it; with neither, and no ALL, the clause fails.
			FullyQualifiedNameNode temp;
			if (!ParseColumnReference(out temp))
				return false;
			node.Statements.Add(temp);
			while (GetLookAheadTokenKind() == TokenId.Comma)
			{
				Advance();
				FullyQualifiedNameNode next;
				if (!ParseColumnReference(out next))
					return false;
				node.Statements.Add(next);
			}
		}
		else
			return false;
		if (!TryConsumeToken(TokenId.On))
			return false;
		// The identifier test runs before the keyword switch, so ALL and DATABASE reach the switch
		// only when they fail that test; an object target goes into Head with
		// TriggerOnType.Object.
		if (IdentifierStartSet[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier())
		{
			FullyQualifiedNameNode target;
			if (!ParseColumnReference(out target))
				return false;
			node.Head = target;
			node.SetTriggerOn(TriggerOnType.Object);
		}
		else
		{
			switch (GetLookAheadTokenKind())
			{
				case TokenId.All:
					Advance();
					if (!TryConsumeToken(TokenId.Server))
						return false;
					node.SetTriggerOn(TriggerOnType.AllServer);
					break;
				case TokenId.Database:
					Advance();
					node.SetTriggerOn(TriggerOnType.Database);
					break;
				default:
					return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Selects one of four mechanisms from the lookahead, with no token skipped first. CERTIFICATE,
	/// SYMMETRIC KEY and ASYMMETRIC KEY take an object name, each stored in its own field (Value,
	/// Password, KeyName). PASSWORD = takes a quoted string stored in Option. Any other token
	/// fails.
	/// </summary>
	private bool ParseEncryptingMechanism(out EncryptionMechanismNode node)
	{
		node = new EncryptionMechanismNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Certificate:
				Advance();
				node.SetMechanismType(EncryptingMechanismType.Certificate);
				SimpleName certificateName;
				if (!ParseObjectNameToken(out certificateName))
					return false;
				node.Value = certificateName;
				break;
			case TokenId.Password:
				Advance();
				node.SetMechanismType(EncryptingMechanismType.Password);
				// The mechanism type is set before the equals sign and the literal are checked, so
				// a failed parse still leaves the type on the node.
				if (!TryConsumeToken(TokenId.Equality))
					return false;
				QuotedStringLiteral cryptPassword;
				if (!ParseStringOperand(out cryptPassword))
					return false;
				node.Option = cryptPassword;
				break;
			case TokenId.Symmetric:
				Advance();
				if (!TryConsumeToken(TokenId.Key))
					return false;
				node.SetMechanismType(EncryptingMechanismType.SymmetricKey);
				SimpleName symmetricName;
				if (!ParseObjectNameToken(out symmetricName))
					return false;
				node.Password = symmetricName;
				break;
			case TokenId.Asymmetric:
				Advance();
				if (!TryConsumeToken(TokenId.Key))
					return false;
				node.SetMechanismType(EncryptingMechanismType.AsymmetricKey);
				SimpleName asymmetricName;
				if (!ParseObjectNameToken(out asymmetricName))
					return false;
				node.KeyName = asymmetricName;
				break;
			default:
				return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Skips a leading token, then expects ASYMMETRIC KEY or CERTIFICATE, an equals sign and an
	/// object name; for "x CERTIFICATE = c1" the option type is Certificate and Value holds c1.
	/// </summary>
	private bool ParseEncryptorOption(out EncryptorOptionNode node)
	{
		SimpleName optionValue;
		node = new EncryptorOptionNode(LookAheadToken.TextRange);
		Advance();
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Asymmetric:
				Advance();
				if (!TryConsumeToken(TokenId.Key))
					return false;
				node.SetOptionType(EncryptorOptionType.AsummetricKey);
				break;
			case TokenId.Certificate:
				Advance();
				node.SetOptionType(EncryptorOptionType.Certificate);
				break;
			default:
				return false;

		}
		// Both option kinds end with the same "= name" tail, so it is parsed once after the
		// switch.
		if (!TryConsumeToken(TokenId.Equality))
			return false;
		if (!ParseObjectNameToken(out optionValue))
			return false;
		node.Value = optionValue;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Dispatches on ADD or DROP. ADD goes through ParseEventActionClause into Schedule, and DROP
	/// through ParseEventDropClause into Body. The add/drop type is set only after the sub-clause
	/// succeeds.
	/// </summary>
	private bool ParseAlterEventAddDrop(out AlterEventNode node)
	{
		node = new AlterEventNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Add:
				Advance();
				UpdateStatementNode addB;
				if (!ParseEventActionClause(out addB))
					return false;
				node.Schedule = addB;
				node.SetEventAddDropType(AlterEventAddDropType.Add);
				break;
			case TokenId.Drop:
				Advance();
				EventScheduleNode dropB;
				if (!ParseEventDropClause(out dropB))
					return false;
				node.Body = dropB;
				node.SetEventAddDropType(AlterEventAddDropType.Drop);
				break;
			default:
				return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Same ADD/DROP dispatch, with ParseEventAddClause for ADD (no ACTION list or WHERE) and the
	/// DROP result stored as DropClause.
	/// </summary>
	private bool ParseAlterEventAddDropV2(out AlterEventAddDropV2Node node)
	{
		node = new AlterEventAddDropV2Node(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Add:
				Advance();
				EventAddClauseNode addB;
				if (!ParseEventAddClause(out addB))
					return false;
				node.AddClause = addB;
				node.SetEventAddDropType(AlterEventAddDropType.Add);
				break;
			case TokenId.Drop:
				Advance();
				WrapperNode8 dropB;
				if (!ParseEventDropClauseB(out dropB))
					return false;
				node.DropClause = dropB;
				node.SetEventAddDropType(AlterEventAddDropType.Drop);
				break;
			default:
				return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads a skipped token, an event name into Source and an optional parenthesised block. Inside
	/// the block the code needs one of two forms. SET takes comma-separated key/value options into
	/// Columns. ACTION ( takes comma-separated references into Assignments and then consumes its
	/// own closing parenthesis, before the optional WHERE and the outer one.
	/// </summary>
	private bool ParseEventActionClause(out UpdateStatementNode node)
	{
		node = new UpdateStatementNode(LookAheadToken.TextRange);
		Advance();
		FullyQualifiedNameNode name;
		if (!ParseColumnReference(out name))
			return false;
		node.Source = name;
		if (GetLookAheadTokenKind() == TokenId.OpenParen)
		{
			Advance();
			switch (GetLookAheadTokenKind())
			{
				case TokenId.Set:
					Advance();
					PairNode8 sq;
					if (!ParseKeyValueOption(out sq))
						return false;
					node.Columns.Add(sq);
					while (GetLookAheadTokenKind() == TokenId.Comma)
					{
						Advance();
						PairNode8 sqW;
						if (!ParseKeyValueOption(out sqW))
							return false;
						node.Columns.Add(sqW);
					}
					break;
				case TokenId.Action:
					Advance();
					if (!TryConsumeToken(TokenId.OpenParen))
						return false;
					FullyQualifiedNameNode temp;
					if (!ParseColumnReference(out temp))
						return false;
					node.Assignments.Add(temp);
					while (GetLookAheadTokenKind() == TokenId.Comma)
					{
						Advance();
						FullyQualifiedNameNode tempW;
						if (!ParseColumnReference(out tempW))
							return false;
						node.Assignments.Add(tempW);
					}
					if (!TryConsumeToken(TokenId.CloseParen))
						return false;
					break;
				default:
					return false;
			}
			// The predicate is optional; without WHERE the closing token must follow at once.
			if (GetLookAheadTokenKind() == TokenId.Where)
			{
				Advance();
				SqlExpression filterB;
				if (!ParseOrExpression(out filterB))
					return false;
				node.Predicate = filterB;
			}
			if (!TryConsumeToken(TokenId.CloseParen))
				return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Skipped token, event name into Header, then an optional parenthesised block whose SET list
	/// is itself optional, so empty parentheses are accepted.
	/// </summary>
	private bool ParseEventAddClause(out EventAddClauseNode node)
	{
		node = new EventAddClauseNode(LookAheadToken.TextRange);
		Advance();
		FullyQualifiedNameNode name;
		if (!ParseColumnReference(out name))
			return false;
		node.Header = name;
		if (GetLookAheadTokenKind() == TokenId.OpenParen)
		{
			Advance();
			if (GetLookAheadTokenKind() == TokenId.Set)
			{
				Advance();
				PairNode8 sq;
				if (!ParseKeyValueOption(out sq))
					return false;
				node.Items.Add(sq);
				while (GetLookAheadTokenKind() == TokenId.Comma)
				{
					Advance();
					PairNode8 sqW;
					if (!ParseKeyValueOption(out sqW))
						return false;
					node.Items.Add(sqW);
				}
			}
			if (!TryConsumeToken(TokenId.CloseParen))
				return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Skips one token and stores one column reference as FullName; nothing after the name is
	/// consumed.
	/// </summary>
	private bool ParseEventDropClause(out EventScheduleNode node)
	{
		node = new EventScheduleNode(LookAheadToken.TextRange);
		Advance();
		FullyQualifiedNameNode name;
		if (!ParseColumnReference(out name))
			return false;
		node.FullName = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Skips one token and stores one column reference as Inner.
	/// </summary>
	private bool ParseEventDropClauseB(out WrapperNode8 node)
	{
		node = new WrapperNode8(LookAheadToken.TextRange);
		Advance();
		FullyQualifiedNameNode name;
		if (!ParseColumnReference(out name))
			return false;
		node.Inner = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Parses one session option chosen by its keyword, each written as keyword = value. MAX_MEMORY
	/// goes to End and MAX_EVENT_SIZE to Start. MAX_DISPATCH_LATENCY goes to Step, and both
	/// TRACK_CAUSALITY and STARTUP_STATE go to Limit. The retention and partition modes only check
	/// for one of three allowed keywords.
	/// </summary>
	private bool ParseSessionOption(out BoundsNode node)
	{
		node = new BoundsNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
			case TokenId.Max_Memory:
				{
					Advance();
					if (!TryConsumeToken(TokenId.Equality))
						return false;
					RealLiteral2 ssItem;
					if (!ParseIdentifierToken(out ssItem))
						return false;
					node.End = ssItem;
					// The size unit is optional: if SizeUnitSet has a nonzero entry for the next
					// token it is consumed, otherwise the bare number ends the option.
					if (SizeUnitSet[(int)LookAheadToken.Id] != 0)
						Advance();
					break;
				}
			case TokenId.Event_Retention_Mode:
				{
					Advance();
					if (!TryConsumeToken(TokenId.Equality))
						return false;
					switch (GetLookAheadTokenKind())
					{
						case TokenId.Allow_Single_Event_Loss:
							Advance();
							break;
						case TokenId.Allow_Multiple_Event_Loss:
							Advance();
							break;
						case TokenId.No_Event_Loss:
							Advance();
							break;
						default:
							return false;
					}
					break;
				}
			case TokenId.Max_Dispatch_Latency:
				{
					Advance();
					if (!TryConsumeToken(TokenId.Equality))
						return false;
					// Any token that can start an expression begins a numeric latency, which must
					// be followed by SECONDS; "= 5 SECONDS" stores the expression 5 in Step.
					// Otherwise only INFINITE is accepted, and it leaves Step unset.
					if (ExpressionStartSet[(int)LookAheadToken.Id] != 0 ||
						AheadIsIdentifier() ||
						AheadIsTableFunctionCall() ||
						AheadIsExpressionStart() ||
						AheadIsStatementKeyword() ||
						AheadIsRankingFunctionCall())
					{
						SqlExpression dispatchL;
						if (!ParseOrExpression(out dispatchL))
							return false;
						node.Step = dispatchL;
						if (!TryConsumeToken(TokenId.Seconds))
							return false;
					}
					else if (GetLookAheadTokenKind() == TokenId.Infinite)
					{
						if (!TryConsumeToken(TokenId.Infinite))
							return false;
					}
					else
						return false;
					break;
				}
			case TokenId.Max_Event_Size:
				{
					Advance();
					if (!TryConsumeToken(TokenId.Equality))
						return false;
					RealLiteral2 meItem;
					if (!ParseIdentifierToken(out meItem))
						return false;
					node.Start = meItem;
					if (SizeUnitSet[(int)LookAheadToken.Id] != 0)
						Advance();
					break;
				}
			case TokenId.Memory_Partition_Mode:
				{
					Advance();
					if (!TryConsumeToken(TokenId.Equality))
						return false;
					switch (GetLookAheadTokenKind())
					{
						case TokenId.None:
							Advance();
							break;
						case TokenId.Per_Node:
							Advance();
							break;
						case TokenId.Per_Cpu:
							Advance();
							break;
						default:
							return false;
					}
					break;
				}
			case TokenId.Track_Causality:
				{
					Advance();
					if (!TryConsumeToken(TokenId.Equality))
						return false;
					// TRACK_CAUSALITY shares Limit with STARTUP_STATE, and this method sets
					// nothing else on the node that tells the two apart.
					OnOffOptionNode arOff;
					if (!ParseOnOffOption(out arOff))
						return false;
					node.Limit = arOff;
					break;
				}
			case TokenId.Startup_State:
			{
				Advance();
				if (!TryConsumeToken(TokenId.Equality))
					return false;
				OnOffOptionNode arOn;
				if (!ParseOnOffOption(out arOn))
					return false;
				node.Limit = arOn;
				break;
			}
			default:
				return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads a column reference into Options, then an argument list that may be empty. Arguments
	/// are read only if the next token can start one, per ArgumentStartSet or the AheadIs checks.
	/// No parentheses surround the list.
	/// </summary>
	private bool ParseEventActionList(out ExecuteAsStatement node)
	{
		node = new ExecuteAsStatement(LookAheadToken.TextRange);
		FullyQualifiedNameNode name;
		if (!ParseColumnReference(out name))
			return false;
		node.Options = name;
		if (ArgumentStartSet[(int)LookAheadToken.Id] != 0 ||
			AheadIsIdentifier() ||
			AheadIsTableFunctionCall() ||
			AheadIsExpressionStart() ||
			AheadIsLocalVariableAssign() ||
			AheadIsStatementKeyword() ||
			AheadIsRankingFunctionCall())
		{
			FlaggedPairNode4 argument;
			if (!ParseEventSourceItem(out argument))
				return false;
			node.Arguments.Add(argument);
			while (GetLookAheadTokenKind() == TokenId.Comma)
			{
				Advance();
				FlaggedPairNode4 nextArgument;
				if (!ParseEventSourceItem(out nextArgument))
					return false;
				node.Arguments.Add(nextArgument);
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	private bool ParseEventSourceItem(out FlaggedPairNode4 node)
	{
		node = new FlaggedPairNode4(LookAheadToken.TextRange);
		// The switch has no default, so any other token is left untouched for the steps below.
		switch (GetLookAheadTokenKind())
		{
			case TokenId.All:
				Advance();
				break;
			case TokenId.Distinct:
				Advance();
				node.SetSecondFlag(true);
				break;
		}
		if (AheadIsLocalVariableAssign())
		{
			SimpleName variableName;
			if (!ParseStringIdentifier(out variableName))
				return false;
			node.Right = variableName;
			if (!TryConsumeToken(TokenId.Equality))
				return false;
		}
		SqlExpression value;
		if (!ParseExpressionOrDefault(out value))
			return false;
		node.Left = value;
		TokenId kind = GetLookAheadTokenKind();
		// OUT or OUTPUT must also have a nonzero OutputKeywordSet entry to be consumed; a matching
		// kind missing from the set fails the argument instead of ending it.
		if (kind == TokenId.Out || kind == TokenId.Output)
		{
			if (OutputKeywordSet[(int)LookAheadToken.Id] != 0)
				Advance();
			else
				return false;
			node.SetFirstFlag(true);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Same OUT/OUTPUT tail as ParseEventSourceItem, but the value comes from ParseScalarExpression
	/// and there is no ALL/DISTINCT or variable prefix.
	/// </summary>
	private bool ParseEventTargetItem(out FlaggedPairNode4 node)
	{
		node = new FlaggedPairNode4(LookAheadToken.TextRange);
		SqlExpression value;
		if (!ParseScalarExpression(out value))
			return false;
		node.Left = value;
		TokenId kind = GetLookAheadTokenKind();
		if (kind == TokenId.Out || kind == TokenId.Output)
		{
			if (OutputKeywordSet[(int)LookAheadToken.Id] != 0)
				Advance();
			else
				return false;
			node.SetFirstFlag(true);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	#endregion
}
