/*
 * The DROP statements of the SQL Server dispatch (ParseDropStatement, Sql2012_Statements.Parser_Drop.cs)
 * that its class did not hold, taken from the warehouse parser (AlterStatementParser2,
 * Parser.Statement.DDL.cs), where the same node types stand under other names; each is entered on
 * the object-kind keyword the dispatcher left (RESOURCE and SECURITY take their second word here).
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser
{
	/// <summary>
	/// Skips RESOURCE, then requires POOL followed by one identifier, which becomes Body.
	/// </summary>
	private bool ParseDropResourcePool(out WrapperStatement7 node) {
		// The range is captured before Advance so the node starts at the leading keyword; only
		// EndOffset is replaced once the clause is complete.
		node = new WrapperStatement7(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken(TokenId.Pool)) return false;
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Body = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Reads a keyword, an optional IF EXISTS and one simple name. IF must be followed by EXISTS or
	/// the whole clause fails; SetIsOrdered(true) records the pair and is never called when the
	/// name follows the keyword directly.
	/// </summary>
	private bool ParseDropRole(out SkipStatementNode node) {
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

	/// <summary>
	/// Skips one leading keyword and takes a single simple name as Body; no IF EXISTS form is
	/// accepted here.
	/// </summary>
	private bool ParseDropRoute(out BodyStatement node) {
		node = new BodyStatement(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Body = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Same IF EXISTS handling as ParseDropClause, but collects one or more multi-part names into
	/// Items in source order. For example, a keyword followed by IF EXISTS a.b, c sets the flag and
	/// yields two items.
	/// </summary>
	private bool ParseDropRule(out ListStatementNode node) {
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

	/// <summary>
	/// Skips one leading keyword and stores a single simple name as Expression.
	/// </summary>
	private bool ParseDropSchema(out SingleExpressionStatement2 node) {
		node = new SingleExpressionStatement2(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Expression = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// The order is fixed: the leading keyword, then POLICY, then an optional IF EXISTS
	/// recorded by SetFlag, then one multi-part name as Target. IF placed before POLICY
	/// fails at the TryConsumeToken call.
	/// </summary>
	private bool ParseDropSecurityPolicy(out FlagStatement2 node) {
		node = new FlagStatement2(LookAheadToken.TextRange);
		Advance();
		if (!TryConsumeToken(TokenId.Policy)) return false;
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

	/// <summary>
	/// Same shape as ParseDropItems: optional IF EXISTS recorded through SetAll, then a
	/// comma-separated list of multi-part names in Items.
	/// </summary>
	private bool ParseDropSequence(out TableListStatement node) {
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

	/// <summary>
	/// Unlike its neighbours this method does not skip a leading keyword, so the caller must leave
	/// the cursor on the identifier itself, and the node's range starts there.
	/// </summary>
	private bool ParseDropServerAudit(out WrappedStatement9 node) {
		node = new WrappedStatement9(LookAheadToken.TextRange);
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Inner = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips one leading keyword and stores a single simple name as Expression.
	/// </summary>
	private bool ParseDropServerAuditSpecification(out ExpressionStatementNode node) {
		node = new ExpressionStatementNode(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Expression = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips one leading keyword and stores a single simple name as Name.
	/// </summary>
	private bool ParseDropServerRole(out SingleNameStatement2 node) {
		node = new SingleNameStatement2(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Name = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips one leading keyword and stores a single simple name as Inner.
	/// </summary>
	private bool ParseDropService(out WrapperStatement8 node) {
		node = new WrapperStatement8(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Inner = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips the leading keyword, then requires at least one multi-part name; later names each need
	/// a preceding comma, and there is no IF EXISTS form.
	/// </summary>
	private bool ParseDropStatistics(out ItemListStatement node) {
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

	/// <summary>
	/// Optional IF EXISTS recorded through SetIsEnabled, followed by exactly one multi-part name as
	/// Target; a comma after it is left for the caller.
	/// </summary>
	private bool ParseDropSynonym(out OptionStatement4 node) {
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

	/// <summary>
	/// Optional IF EXISTS recorded through SetIfExists, then one or more comma-separated multi-part
	/// names appended to DropTargets in order.
	/// </summary>
	private bool ParseDropTable(out DropStatement node) {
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

	/// <summary>
	/// Reads the keyword, an optional IF EXISTS recorded by SetAllScope, a comma list of trigger
	/// names, and then an optional ON scope.
	/// </summary>
	private bool ParseDropTrigger(out DropTriggerStatement node) {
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

	/// <summary>
	/// Optional IF EXISTS recorded through SetEnabled, then one multi-part name as Body.
	/// </summary>
	private bool ParseDropType(out OptionalStatement2 node) {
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

	/// <summary>
	/// Optional IF EXISTS recorded through SetFlag, then a single simple name rather than a
	/// multi-part one.
	/// </summary>
	private bool ParseDropUser(out FlaggedStatement3 node) {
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

	/// <summary>
	/// Optional IF EXISTS recorded through SetIsEnabled, then a comma list of multi-part names
	/// stored in Options.
	/// </summary>
	private bool ParseDropView(out OptionStatement node) {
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

	/// <summary>
	/// Skips one leading keyword and stores a single simple name as InnerStatement.
	/// </summary>
	private bool ParseDropWorkloadClassifier(out StatementWrapper2 node) {
		node = new StatementWrapper2(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.InnerStatement = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Skips one leading keyword and stores a single simple name as Body.
	/// </summary>
	private bool ParseDropWorkloadGroup(out WrappedStatement5 node) {
		node = new WrappedStatement5(LookAheadToken.TextRange);
		Advance();
		SimpleName name;
		if (!ParseIdentifier(out name)) return false;
		node.Body = name;
		node.EndOffset = Token.EndOffset;
		return true;
	}
}
