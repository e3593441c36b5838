/*
 * Parses the clause-level pieces of T-SQL DDL statements using one-token lookahead, and each
 * method turns a run of tokens into one syntax node. Every method follows the same contract. It
 * builds its node from the lookahead token's range, consumes tokens through Advance and
 * TryConsumeToken, and fills the node using helpers such as ParseIdentifier and
 * ParseMultiPartIdentifier. It then copies the end offset of the last consumed token. A false
 * result means the tokens did not match, and the out node is then allocated but only partly
 * filled, with any tokens read before the failure still consumed. The event session methods nest:
 * ParseEventAlter and ParseEventAlterAction branch on ADD or DROP into the add, options and drop
 * parsers, while ParseEventSelect repeats ParseSelectItem over a comma list.
 */
using Parser.TSQL.Base;


internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead {

	#region


	/// <summary>
	/// Skips the current keyword without checking its kind, then requires a Name token followed by
	/// one identifier, which becomes Body.
	/// </summary>
	private bool ParseOwnerClause(out WrapperStatement7 node) {
		// The range is captured before Advance so the node starts at the leading keyword; only
		// EndOffset is replaced once the clause is complete.
		node = new WrapperStatement7(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken(TokenId.Name)) return false;
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Body = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}


	#endregion


	#region


	/// <summary>
	/// Reads a keyword, an optional IF EXISTS and one simple name. IF must be followed by EXISTS or
	/// the whole clause fails; SetIsOrdered(true) records the pair and is never called when the
	/// name follows the keyword directly.
	/// </summary>
	private bool ParseDropClause(out SkipStatementNode node) {
		node = new SkipStatementNode(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If) {
			Advance();
			if (!TryConsumeToken(TokenId.Exists)) return false;
			node.SetIsOrdered(true);
		}
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Expression = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}


	#endregion


	#region
	/// <summary>
	/// Skips one leading keyword and takes a single simple name as Body; no IF EXISTS form is
	/// accepted here.
	/// </summary>
	private bool ParseRenameClause(out BodyStatement node) {
		node = new BodyStatement(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Body = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Same IF EXISTS handling as ParseDropClause, but collects one or more multi-part names into
	/// Items in source order. For example, a keyword followed by IF EXISTS a.b, c sets the flag and
	/// yields two items.
	/// </summary>
	private bool ParseDropItems(out ListStatementNode node) {
		node = new ListStatementNode(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If) {
			Advance();
			if (!TryConsumeToken(TokenId.Exists)) return false;
			node.SetEnabled(true);
		}
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name)) return false;
		node.Items.Add(name);
		// Each comma must be followed by another name, so a trailing comma makes the whole list
		// fail.
		while (GetLookAheadTokenKind() == TokenId.Comma) {
			Advance();
			if (!ParseMultiPartIdentifier(out name)) return false;
			node.Items.Add(name);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Skips one leading keyword and stores a single simple name as Expression.
	/// </summary>
	private bool ParseMoveClause(out SingleExpressionStatement2 node) {
		node = new SingleExpressionStatement2(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Expression = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// The order is fixed: the leading keyword, then a Queue token, then an optional IF EXISTS
	/// recorded by SetFlag, then one multi-part name as Target. IF placed before the Queue token
	/// fails at the TryConsumeToken call.
	/// </summary>
	private bool ParseGrantClause(out FlagStatement2 node) {
		node = new FlagStatement2(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken(TokenId.Queue)) return false;
		if (GetLookAheadTokenKind() == TokenId.If) {
			Advance();
			if (!TryConsumeToken(TokenId.Exists)) return false;
			node.SetFlag(true);
		}
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name)) return false;
		node.Target = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Same shape as ParseDropItems: optional IF EXISTS recorded through SetAll, then a
	/// comma-separated list of multi-part names in Items.
	/// </summary>
	private bool ParseRevokeClause(out TableListStatement node) {
		node = new TableListStatement(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If) {
			Advance();
			if (!TryConsumeToken(TokenId.Exists)) return false;
			node.SetAll(true);
		}
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name)) return false;
		node.Items.Add(name);
		while (GetLookAheadTokenKind() == TokenId.Comma) {
			Advance();
			if (!ParseMultiPartIdentifier(out name)) return false;
			node.Items.Add(name);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Unlike its neighbours this method does not skip a leading keyword, so the caller must leave
	/// the cursor on the identifier itself, and the node's range starts there.
	/// </summary>
	private bool ParseSchemaClause(out WrappedStatement9 node) {
		node = new WrappedStatement9(LookAheadToken.TextRange);
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Inner = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Skips one leading keyword and stores a single simple name as Expression.
	/// </summary>
	private bool ParseTransferClause(out ExpressionStatementNode node) {
		node = new ExpressionStatementNode(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Expression = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Skips one leading keyword and stores a single simple name as Name.
	/// </summary>
	private bool ParseReassignClause(out SingleNameStatement2 node) {
		node = new SingleNameStatement2(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Name = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Skips one leading keyword and stores a single simple name as Inner.
	/// </summary>
	private bool ParseChangeClause(out WrapperStatement8 node) {
		node = new WrapperStatement8(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Inner = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Starts on the current token instead of skipping it and accepts only ASYMMETRIC KEY name or
	/// CERTIFICATE name. Any other token returns false before anything is consumed. Each branch
	/// puts its identifier in a different property, so readers of the node must check the crypto
	/// type set here.
	/// </summary>
	private bool ParseCryptoClause(out KeyProviderNode node) {
		var lookAhead = LookAheadToken;
		node = new KeyProviderNode(lookAhead.TextRange);
		SimpleName name;
		switch (GetLookAheadTokenKind()) {
			case TokenId.Asymmetric:
				Advance();
				if (!TryConsumeToken(TokenId.Key)) return false;
				node.SetCryptoType(CryptoType.AsymmetricKey);
				if (!ParseIdentifier(out name)) return false;
				node.Password = name;
				break;
			case TokenId.Certificate:
				Advance();
				node.SetCryptoType(CryptoType.Certificate);
				if (!ParseIdentifier(out name)) return false;
				node.Key = name;
				break;
			default: return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Skips the leading keyword, then requires at least one multi-part name; later names each need
	/// a preceding comma, and there is no IF EXISTS form.
	/// </summary>
	private bool ParseColumnList(out ItemListStatement node) {
		node = new ItemListStatement(LookAheadToken.TextRange);
		Advance();
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name)) return false;
		node.Items.Add(name);
		while (GetLookAheadTokenKind() == TokenId.Comma) {
			Advance();
			if (!ParseMultiPartIdentifier(out name)) return false;
			node.Items.Add(name);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Optional IF EXISTS recorded through SetIsEnabled, followed by exactly one multi-part name as
	/// Target; a comma after it is left for the caller.
	/// </summary>
	private bool ParseSecurityClause(out OptionStatement4 node) {
		node = new OptionStatement4(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If) {
			Advance();
			if (!TryConsumeToken(TokenId.Exists)) return false;
			node.SetIsEnabled(true);
		}
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name)) return false;
		node.Target = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Optional IF EXISTS recorded through SetIfExists, then one or more comma-separated multi-part
	/// names appended to DropTargets in order.
	/// </summary>
	private bool ParseTableList(out DropStatement node) {
		node = new DropStatement(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If) {
			Advance();
			if (!TryConsumeToken(TokenId.Exists)) return false;
			node.SetIfExists(true);
		}
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name)) return false;
		node.DropTargets.Add(name);
		while (GetLookAheadTokenKind() == TokenId.Comma) {
			Advance();
			if (!ParseMultiPartIdentifier(out name)) return false;
			node.DropTargets.Add(name);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Reads the keyword, an optional IF EXISTS recorded by SetAllScope, a comma list of trigger
	/// names, and then an optional ON scope.
	/// </summary>
	private bool ParseTriggerDrop(out DropTriggerStatement node) {
		node = new DropTriggerStatement(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If) {
			Advance();
			if (!TryConsumeToken(TokenId.Exists)) return false;
			node.SetAllScope(true);
		}
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name)) return false;
		node.Names.Add(name);
		while (GetLookAheadTokenKind() == TokenId.Comma) {
			Advance();
			if (!ParseMultiPartIdentifier(out name)) return false;
			node.Names.Add(name);
		}
		// The scope defaults to None, so a drop with no ON clause still carries an explicit scope
		// value.
		node.SetScope(DropTriggerScope.None);
		// After ON only DATABASE or ALL SERVER is accepted. For example, ON ALL SERVER sets
		// OnAllServer, while ON followed by any other token fails the whole clause even though the
		// names were parsed.
		if (GetLookAheadTokenKind() == TokenId.On) {
			Advance();
			switch (GetLookAheadTokenKind()) {
				case TokenId.Database:
					Advance();
					node.SetScope(DropTriggerScope.OnDatabase);
					break;
				case TokenId.All:
					Advance();
					if (!TryConsumeToken(TokenId.Server)) return false;
					node.SetScope(DropTriggerScope.OnAllServer);
					break;
				default: return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Optional IF EXISTS recorded through SetEnabled, then one multi-part name as Body.
	/// </summary>
	private bool ParseExecuteClause(out OptionalStatement2 node) {
		node = new OptionalStatement2(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If) {
			Advance();
			if (!TryConsumeToken(TokenId.Exists)) return false;
			node.SetEnabled(true);
		}
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name)) return false;
		node.Body = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Optional IF EXISTS recorded through SetFlag, then a single simple name rather than a
	/// multi-part one.
	/// </summary>
	private bool ParseLoginClause(out FlaggedStatement3 node) {
		node = new FlaggedStatement3(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If) {
			Advance();
			if (!TryConsumeToken(TokenId.Exists)) return false;
			node.SetFlag(true);
		}
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Body = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Optional IF EXISTS recorded through SetIsEnabled, then a comma list of multi-part names
	/// stored in Options.
	/// </summary>
	private bool ParseProcedureList(out OptionStatement node) {
		node = new OptionStatement(LookAheadToken.TextRange);
		Advance();
		if (GetLookAheadTokenKind() == TokenId.If) {
			Advance();
			if (!TryConsumeToken(TokenId.Exists)) return false;
			node.SetIsEnabled(true);
		}
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name)) return false;
		node.Options.Add(name);
		while (GetLookAheadTokenKind() == TokenId.Comma) {
			Advance();
			if (!ParseMultiPartIdentifier(out name)) return false;
			node.Options.Add(name);
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Skips one leading keyword and stores a single simple name as InnerStatement.
	/// </summary>
	private bool ParseUserClause(out StatementWrapper2 node) {
		node = new StatementWrapper2(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.InnerStatement = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Skips one leading keyword and stores a single simple name as Body.
	/// </summary>
	private bool ParseRoleClause(out WrappedStatement5 node) {
		node = new WrappedStatement5(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Body = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Reads one identifier, or two joined by a dot, without skipping a leading keyword. A two-part
	/// input is merged into one new SimpleName that replaces the first part.
	/// </summary>
	private bool ParseQualifiedName(out OperandWrapperNode node) {
		node = new OperandWrapperNode(LookAheadToken.TextRange);
		SimpleName second = null;
		// Saved before parsing because the merged name's range must begin at the first part's
		// start, while Operand itself is overwritten.
		var start = LookAheadToken.StartOffset;
		SimpleName first;
		if (!ParseIdentifier(out first)) return false;
		node.Operand = first;
		if (GetLookAheadTokenKind() == TokenId.Dot) {
			Advance();
			if (!ParseIdentifier(out second)) return false;
			// The text is the first name, then the string returned by StringResolver, then the
			// second name, and the range runs from the first part's start to the second part's end
			// offset.
			node.Operand = new SimpleName($"{node.Operand}" + StringResolver.GetString(-322504098) + $"{second}", 
			new Parser.Base.TextRange(start, second.EndOffset));
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Skips the leading keyword and requires ON. It then takes either ALL or a list of object
	/// names, then a Triggers token, then the trigger target.
	/// </summary>
	private bool ParseTriggerDefinition(out TriggerStatement4 node) {
		node = new TriggerStatement4(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken(TokenId.On)) return false;
		// ALL is recorded only through SetEnabled, and Statements then stays empty; the two forms
		// exclude each other.
		if (GetLookAheadTokenKind() == TokenId.All) {
			Advance();
			node.SetEnabled(true);
		}
		else if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier()) {
			FullyQualifiedNameNode name;
			if (!ParseMultiPartIdentifier(out name)) return false;
			node.Statements.Add(name);
			while (GetLookAheadTokenKind() == TokenId.Comma) {
				Advance();
				if (!ParseMultiPartIdentifier(out name)) return false;
				node.Statements.Add(name);
			}
		}
		else return false;
		if (!TryConsumeToken(TokenId.Triggers)) return false;
		// A name is tried first, so DATABASE and ALL SERVER are reached only when the lookahead
		// cannot start a multi-part identifier.
		if (ObjectNameStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier()) {
			FullyQualifiedNameNode name;
			if (!ParseMultiPartIdentifier(out name)) return false;
			node.Head = name;
			node.SetTriggerOn(TriggerOnType.Object);
		}
		else {
			// Sets the target to Database, or to AllServer when ALL is followed by SERVER. ALL
			// without SERVER, or any other token, makes the whole clause fail.
			switch (GetLookAheadTokenKind()) {
				case TokenId.Database:
					Advance();
					node.SetTriggerOn(TriggerOnType.Database);
					break;
				case TokenId.All:
					Advance();
					if (!TryConsumeToken(TokenId.Server)) return false;
					node.SetTriggerOn(TriggerOnType.AllServer);
					break;
				default: return false;
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region Statement SYMMETRIC KEY
	/// <summary>
	/// Starts on the mechanism token itself and supports four forms. CERTIFICATE name, SYMMETRIC
	/// KEY name and ASYMMETRIC KEY name each store their identifier in their own property. PASSWORD
	/// must be followed by an assignment token and a quoted string literal.
	/// </summary>
	private bool ParseEncryptionClause(out EncryptionMechanismNode node) {
		node = new EncryptionMechanismNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind()) {
			case TokenId.Certificate:
				Advance();
				node.SetMechanismType(EncryptingMechanismType.Certificate);
				SimpleName name;
				if (!ParseIdentifier(out name)) return false;
				node.Value = name;
				break;
			case TokenId.Password:
				Advance();
				node.SetMechanismType(EncryptingMechanismType.Password);
				// The password form has no identifier; without the assignment token and a string
				// literal the clause fails after the mechanism type is already set.
				if (!TryConsumeToken(TokenId.Equality)) return false;
				QuotedStringLiteral password;
				if (!ParseStringLiteralOperand(out password)) return false;
				node.Option = password;
				break;
			case TokenId.Symmetric:
				Advance();
				if (!TryConsumeToken(TokenId.Key)) return false;
				node.SetMechanismType(EncryptingMechanismType.SymmetricKey);
				if (!ParseIdentifier(out name)) return false;
				node.Password = name;
				break;
			case TokenId.Asymmetric:
				Advance();
				if (!TryConsumeToken(TokenId.Key)) return false;
				node.SetMechanismType(EncryptingMechanismType.AsymmetricKey);
				if (!ParseIdentifier(out name)) return false;
				node.KeyName = name;
				break;
			default: return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Skips the leading keyword, then requires ASYMMETRIC KEY or CERTIFICATE, an assignment token
	/// and a name. For example, a keyword followed by CERTIFICATE = c1 sets the Certificate type
	/// and stores c1 as Value.
	/// </summary>
	private bool ParseEncryptorClause(out EncryptorOptionNode node) {
		var lookAhead = LookAheadToken;
		node = new EncryptorOptionNode(lookAhead.TextRange);
		Advance();
		switch (GetLookAheadTokenKind()) {
			case TokenId.Asymmetric:
				Advance();
				if (!TryConsumeToken(TokenId.Key)) return false;
				node.SetOptionType(EncryptorOptionType.AsummetricKey);
				break;
			case TokenId.Certificate:
				Advance();
				node.SetOptionType(EncryptorOptionType.Certificate);
				break;
			default: return false;
		}
		if (!TryConsumeToken(TokenId.Equality)) return false;
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Value = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region Statement EVENT SESSION


	/// <summary>
	/// Chooses ADD or DROP and hands the rest to ParseEventAdd or ParseEventDrop. Each of those
	/// skips one further token itself before reading a name.
	/// </summary>
	private bool ParseEventAlter(out AlterEventNode node) {
		node = new AlterEventNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind()) {
			case TokenId.Add:
				Advance();
				UpdateStatementNode addClause;
				if (!ParseEventAdd(out addClause)) return false;
				node.Schedule = addClause;
				// The add/drop type is set only after the sub-clause parses, so a failed
				// sub-clause leaves the type unset.
				node.SetEventAddDropType(AlterEventAddDropType.Add);
				break;
			case TokenId.Drop:
				Advance();
				EventScheduleNode dropClause;
				if (!ParseEventDrop(out dropClause)) return false;
				node.Body = dropClause;
				node.SetEventAddDropType(AlterEventAddDropType.Drop);
				break;
			default: return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Same ADD or DROP branching as ParseEventAlter, but it uses ParseEventOptions and
	/// ParseEventDropTarget and stores the results in AddClause and DropClause.
	/// </summary>
	private bool ParseEventAlterAction(out AlterEventAddDropV2Node node) {
		node = new AlterEventAddDropV2Node(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind()) {
			case TokenId.Add:
				Advance();
				EventAddClauseNode addClause;
				if (!ParseEventOptions(out addClause)) return false;
				node.AddClause = addClause;
				node.SetEventAddDropType(AlterEventAddDropType.Add);
				break;
			case TokenId.Drop:
				Advance();
				WrapperNode8 dropClause;
				if (!ParseEventDropTarget(out dropClause)) return false;
				node.DropClause = dropClause;
				node.SetEventAddDropType(AlterEventAddDropType.Drop);
				break;
			default: return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Skips the token after ADD, reads a multi-part name as Source, and then optionally reads a
	/// parenthesised body. Without an open parenthesis the clause ends right after the name.
	/// </summary>
	private bool ParseEventAdd(out UpdateStatementNode node) {
		var lookAhead = LookAheadToken;
		node = new UpdateStatementNode(lookAhead.TextRange);
		Advance();
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name)) return false;
		node.Source = name;
		if (GetLookAheadTokenKind() == TokenId.OpenParen) {
			Advance();
			// Inside the parentheses exactly one of SET or ACTION must come first. SET fills
			// Columns with comma-separated option assignments, and ACTION fills Assignments with
			// names inside a second pair of parentheses.
			switch (GetLookAheadTokenKind()) {
				case TokenId.Set:
					Advance();
					PairNode8 option;
					if (!ParseOptionAssignment(out option)) return false;
					node.Columns.Add(option);
					while (GetLookAheadTokenKind() == TokenId.Comma) {
						Advance();
						if (!ParseOptionAssignment(out option)) return false;
						node.Columns.Add(option);
					}
					break;
				case TokenId.Action:
					Advance();
					if (!TryConsumeToken(TokenId.OpenParen)) return false;
					// For example, ACTION (a.b, c.d) adds two entries to Assignments and consumes
					// both parentheses before the optional WHERE.
					if (!ParseMultiPartIdentifier(out name)) return false;
					node.Assignments.Add(name);
					while (GetLookAheadTokenKind() == TokenId.Comma) {
						Advance();
						if (!ParseMultiPartIdentifier(out name)) return false;
						node.Assignments.Add(name);
					}
					if (!TryConsumeToken(TokenId.CloseParen)) return false;
					break;
				default: return false;
			}
			// The WHERE predicate is parsed with ParseOrExpression and must come before the
			// closing parenthesis that ends the body.
			if (GetLookAheadTokenKind() == TokenId.Where) {
				Advance();
				SqlExpression predicate;
				if (!ParseOrExpression(out predicate)) return false;
				node.Predicate = predicate;
			}
			if (!TryConsumeToken(TokenId.CloseParen)) return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Skips the leading token, reads a multi-part name as Header, then accepts optional
	/// parentheses. SET with its option assignments is optional inside them, so an empty pair of
	/// parentheses also parses.
	/// </summary>
	private bool ParseEventOptions(out EventAddClauseNode node) {
		node = new EventAddClauseNode(LookAheadToken.TextRange);
		Advance();
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name)) return false;
		node.Header = name;
		if (GetLookAheadTokenKind() == TokenId.OpenParen) {
			Advance();
			if (GetLookAheadTokenKind() == TokenId.Set) {
				Advance();
				PairNode8 option;
				if (!ParseOptionAssignment(out option)) return false;
				node.Items.Add(option);
				while (GetLookAheadTokenKind() == TokenId.Comma) {
					Advance();
					if (!ParseOptionAssignment(out option)) return false;
					node.Items.Add(option);
				}
			}
			if (!TryConsumeToken(TokenId.CloseParen)) return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Skips one token and stores one multi-part name as FullName.
	/// </summary>
	private bool ParseEventDrop(out EventScheduleNode node) {
		node = new EventScheduleNode(LookAheadToken.TextRange);
		Advance();
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name)) return false;
		node.FullName = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Skips one token and stores one multi-part name as Inner.
	/// </summary>
	private bool ParseEventDropTarget(out WrapperNode8 node) {
		node = new WrapperNode8(LookAheadToken.TextRange);
		Advance();
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name)) return false;
		node.Inner = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Parses one event session option of the form keyword, assignment token and value, branching
	/// on the option keyword. Any keyword not listed returns false without consuming it.
	/// </summary>
	private bool ParseEventSessionOption(out BoundsNode node) {
		node = new BoundsNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind()) {
			case TokenId.Max_Memory:
				Advance();
				if (!TryConsumeToken(TokenId.Equality)) return false;
				RealLiteral2 memorySize;
				if (!ParseTextToken(out memorySize)) return false;
				node.End = memorySize;
				// A size unit after the number is optional. It is consumed only when
				// SizeUnitTokens has a non-zero entry for the lookahead id, and is not stored.
				if (SizeUnitTokens[(int)LookAheadToken.Id] != 0) Advance();
				break;
			case TokenId.Event_Retention_Mode:
				Advance();
				if (!TryConsumeToken(TokenId.Equality)) return false;
				switch (GetLookAheadTokenKind()) {
					// Only these three retention keywords are accepted after the assignment token.
					case TokenId.Allow_Single_Event_Loss:
						Advance();
						break;
					case TokenId.Allow_Multiple_Event_Loss:
						Advance();
						break;
					case TokenId.No_Event_Loss:
						Advance();
						break;
					default: return false;
				}
				break;
			case TokenId.Max_Dispatch_Latency:
				Advance();
				if (!TryConsumeToken(TokenId.Equality)) return false;
				// When the lookahead can start an expression, the latency is parsed as an OR
				// expression and must be followed by SECONDS. Otherwise only INFINITE is accepted,
				// and it sets no property.
				if (ExpressionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall()) {
					SqlExpression latency;
					if (!ParseOrExpression(out latency)) return false;
					node.Step = latency;
					if (!TryConsumeToken(TokenId.Seconds)) return false;
				}
				else if (GetLookAheadTokenKind() == TokenId.Infinite) {
					if (!TryConsumeToken(TokenId.Infinite)) return false;
				}
				else return false;
				break;
			case TokenId.Max_Event_Size:
				Advance();
				if (!TryConsumeToken(TokenId.Equality)) return false;
				RealLiteral2 eventSize;
				if (!ParseTextToken(out eventSize)) return false;
				// The maximum event size goes into Start, while the maximum memory above goes into
				// End, so each size keeps its own slot.
				node.Start = eventSize;
				if (SizeUnitTokens[(int)LookAheadToken.Id] != 0) Advance();
				break;
			case TokenId.Memory_Partition_Mode:
				Advance();
				if (!TryConsumeToken(TokenId.Equality)) return false;
				// The partition mode must be NONE, PER_NODE or PER_CPU.
				switch (GetLookAheadTokenKind()) {
					case TokenId.None:
						Advance();
						break;
					case TokenId.Per_Node:
						Advance();
						break;
					case TokenId.Per_Cpu:
						Advance();
						break;
					default: return false;
				}
				break;
			case TokenId.Track_Causality:
				Advance();
				if (!TryConsumeToken(TokenId.Equality)) return false;
				OnOffOptionNode onOff;
				if (!ParseOnOffOption(out onOff)) return false;
				// Both TRACK_CAUSALITY and STARTUP_STATE store their ON or OFF value in Limit.
				node.Limit = onOff;
				break;
			case TokenId.Startup_State:
				Advance();
				if (!TryConsumeToken(TokenId.Equality)) return false;
				if (!ParseOnOffOption(out onOff)) return false;
				node.Limit = onOff;
				break;
			default: return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Reads a multi-part name into Options without skipping a leading token, then an optional
	/// comma list of items. The list is parsed only when the lookahead can start an argument, so a
	/// bare name succeeds with no arguments.
	/// </summary>
	private bool ParseEventSelect(out ExecuteAsStatement node) {
		node = new ExecuteAsStatement(LookAheadToken.TextRange);
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name)) return false;
		node.Options = name;
		// The start check combines ArgumentStartTokens with the lookahead predicates, and
		// AheadIsLocalVariableAssign is included so that a first item written as a variable
		// assignment is also recognised.
		if (ArgumentStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsLocalVariableAssign() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall()) {
			FlaggedPairNode4 argument;
			if (!ParseSelectItem(out argument)) return false;
			node.Arguments.Add(argument);
			while (GetLookAheadTokenKind() == TokenId.Comma) {
				Advance();
				if (!ParseSelectItem(out argument)) return false;
				node.Arguments.Add(argument);
			}
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// Reads one item: an optional ALL or DISTINCT, an optional variable and assignment token, a
	/// defaultable expression, and an optional OUT or OUTPUT marker.
	/// </summary>
	private bool ParseSelectItem(out FlaggedPairNode4 node) {
		var lookAhead = LookAheadToken;
		node = new FlaggedPairNode4(lookAhead.TextRange);
		switch (GetLookAheadTokenKind()) {
			// ALL is consumed but leaves both flags unset, so it produces the same node as no
			// quantifier; DISTINCT sets the second flag.
			case TokenId.All:
				Advance();
				break;
			case TokenId.Distinct:
				Advance();
				node.SetSecondFlag(true);
				break;
			default: break;
		}
		SimpleName name;
		// When AheadIsLocalVariableAssign is true, the variable name goes into Right and the
		// assignment token must follow before the expression.
		if (AheadIsLocalVariableAssign()) {
			if (!ParseStringIdentifier(out name)) return false;
			node.Right = name;
			if (!TryConsumeToken(TokenId.Equality)) return false;
		}
		SqlExpression выражение;
		if (!ParseDefaultableExpression(out выражение)) return false;
		node.Left = выражение;
		switch (GetLookAheadTokenKind()) {
			case TokenId.Out:
			case TokenId.Output:
				// The marker counts only when OutputKeywordSet has a non-zero entry for its id;
				// otherwise the item fails. For example, an expression followed by OUTPUT sets the
				// first flag.
				if (OutputKeywordSet[(int)LookAheadToken.Id] != 0) Advance();
				else return false;
				node.SetFirstFlag(true);
				break;
			default: break;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion


	#region
	/// <summary>
	/// A shorter variant of ParseSelectItem that has no quantifier and no variable assignment. It
	/// parses the value with ParseArgumentExpression and keeps the same OUT or OUTPUT handling and
	/// first flag.
	/// </summary>
	private bool ParseSelectItemAlt(out FlaggedPairNode4 node) {
		var lookAhead = LookAheadToken;
		node = new FlaggedPairNode4(lookAhead.TextRange);
		SqlExpression выражение;
		if (!ParseDefaultableExpression(out выражение)) return false;
		node.Left = выражение;
		switch (GetLookAheadTokenKind()) {
			case TokenId.Out:
			case TokenId.Output:
				if (OutputKeywordSet[(int)LookAheadToken.Id] != 0) Advance();
				else return false;
				node.SetFirstFlag(true);
				break;
			default: break;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}
	#endregion
}
