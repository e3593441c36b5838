/*
 * Recognises single T-SQL clauses and turns each into a syntax node: audit action groups and audit
 * options, backup devices and BACKUP LOG options, dialog and conversation-priority options,
 * trigger timing, boolean literals, built-in user functions, BEGIN…END-style blocks and BULK
 * INSERT. Every method follows the same pattern. It creates the node at the lookahead token's
 * range, switches on the lookahead kind, consumes the matching tokens with Advance or
 * TryConsumeToken, records an enum or child node, and finally sets EndOffset from the last
 * consumed token. A false return means the input did not match. No method rewinds the position, so
 * tokens consumed before a false return stay consumed. All methods share the token cursor
 * inherited from TSqlSemanticLookahead and call each other or base helpers for sub-parts.
 */
using System;
using System.Collections.Generic;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser2 : TSqlSemanticLookahead
{
	/// <summary>
	/// Maps exactly one audit action keyword to its AuditActionSpecificationItemType. Plain DML
	/// keywords such as SELECT, INSERT, UPDATE, DELETE, EXECUTE, RECEIVE and REFERENCES share the
	/// switch with the *_GROUP tokens, so a caller can pass either kind of item here.
	/// </summary>
	private bool ParseAuditActionItem(out AuditActionNode node)
	{
		// The node starts at the lookahead token, before anything is consumed, so its start offset
		// is the action keyword itself.
		node = new AuditActionNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case TokenId.Application_Role_Change_Password_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.Application_Role_ChangePasswordGroup); break;
		case TokenId.Audit_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.AuditChangeGroup); break;
		case TokenId.Backup_Restore_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.Backup_RestoreGroup); break;
		case TokenId.Batch_Completed_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.Batch_CompletedGroup); break;
		case TokenId.Batch_Started_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.BatchStartedGroup); break;
		case TokenId.Broker_Login_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.BrokerLoginGroup); break;
		case TokenId.Database_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.DatabaseChangeGroup); break;
		case TokenId.Database_Logout_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.DatabaseLogoutGroup); break;
		case TokenId.Database_Mirroring_Login_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.DatabaseMirroringLoginGroup); break;
		case TokenId.Database_Object_Access_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.DatabaseObjectAccessGroup); break;
		case TokenId.Database_Object_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.DatabaseObjectChangeGroup); break;
		case TokenId.Database_Object_Ownership_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.DatabaseObjectOwnershipChangeGroup); break;
		case TokenId.Database_Object_Permission_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.DatabaseObjectPermissionChangeGroup); break;
		case TokenId.Database_Operation_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.DatabaseOperationGroup); break;
		case TokenId.Database_Ownership_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.DatabaseOwnershipChangeGroup); break;
		case TokenId.Database_Permission_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.DatabasePermissionChangeGroup); break;
		case TokenId.Database_Principal_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.DatabasePrincipalChangeGroup); break;
		case TokenId.Database_Principal_Impersonation_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.DatabasePrincipalImpersonationGroup); break;
		case TokenId.Database_Role_Member_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.DatabaseRoleMemberChangeGroup); break;
		case TokenId.Dbcc_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.DbccGroup); break;
		case TokenId.Delete: Advance(); node.SetActionType(AuditActionSpecificationItemType.Delete); break;
		case TokenId.Execute: Advance(); node.SetActionType(AuditActionSpecificationItemType.Execute); break;
		case TokenId.Failed_Database_Authentication_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.FailedDatabaseAuthenticationGroup); break;
		case TokenId.Failed_Login_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.FailedLoginGroup); break;
		case TokenId.Fulltext_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.FulltextGroup); break;
		case TokenId.Insert: Advance(); node.SetActionType(AuditActionSpecificationItemType.Insert); break;
		case TokenId.Ledger_Operation_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.LedgerOperationGroup); break;
		case TokenId.Login_Change_Password_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.LoginChangePasswordGroup); break;
		case TokenId.Logout_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.LogoutGroup); break;
		case TokenId.Receive: Advance(); node.SetActionType(AuditActionSpecificationItemType.Receive); break;
		case TokenId.References: Advance(); node.SetActionType(AuditActionSpecificationItemType.References); break;
		case TokenId.Schema_Object_Access_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.SchemaObjectAccessGroup); break;
		case TokenId.Schema_Object_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.SchemaObjectChangeGroup); break;
		case TokenId.Schema_Object_Ownership_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.SchemaObjectOwnershipChangeGroup); break;
		case TokenId.Schema_Object_Permission_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.SchemaObjectPermissionChangeGroup); break;
		case TokenId.Select: Advance(); node.SetActionType(AuditActionSpecificationItemType.Select); break;
		case TokenId.Sensitive_Batch_Completed_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.SensitiveBatchCompletedGroup); break;
		case TokenId.Sensitive_Batch_Started_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.SensitiveBatchStartedGroup); break;
		case TokenId.Sensitive_Server_Object_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.SensitiveServerObjectChangeGroup); break;
		case TokenId.Server_Object_Ownership_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.ServerObjectOwnershipChangeGroup); break;
		case TokenId.Server_Object_Permission_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.ServerObjectPermissionChangeGroup); break;
		case TokenId.Server_Operation_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.ServerOperationGroup); break;
		case TokenId.Server_Permission_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.ServerPermissionChangeGroup); break;
		case TokenId.Server_Principal_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.ServerPrincipalChangeGroup); break;
		case TokenId.Server_Principal_Impersonation_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.ServerPrincipalImpersonationGroup); break;
		case TokenId.Server_Role_Member_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.ServerRoleMemberChangeGroup); break;
		case TokenId.Server_State_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.ServerStateChangeGroup); break;
		case TokenId.Successful_Database_Authentication_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.SuccessfulDatabaseAuthenticationGroup); break;
		case TokenId.Successful_Login_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.SuccessfulLoginGroup); break;
		case TokenId.Trace_Change_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.TraceChangeGroup); break;
		case TokenId.Transaction_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.TransactionGroup); break;
		case TokenId.Update: Advance(); node.SetActionType(AuditActionSpecificationItemType.Update); break;
		case TokenId.User_Change_Password_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.UserChangePasswordGroup); break;
		case TokenId.User_Defined_Audit_Group: Advance(); node.SetActionType(AuditActionSpecificationItemType.UserDefinedAuditGroup); break;
		// Any other token is rejected without consuming it, so a caller can try another rule at
		// the same position.
		default:
			return false;
		}

		// Token is now the keyword just consumed, so the node spans exactly that one token.
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses one audit option in the form KEYWORD = value. The value's kind depends on the
	/// keyword: a number for QUEUE_DELAY, one of three keywords for ON_FAILURE, and ON/OFF for
	/// STATE. For example, QUEUE_DELAY = 1000 consumes three tokens and stores the literal in
	/// Target.
	/// </summary>
	private bool ParseAuditOption(out AuditOptionClause node)
	{
		node = new AuditOptionClause(LookAheadToken.TextRange);
		TokenId _la = GetLookAheadTokenKind();
		switch (_la)
		{
		// The option type is recorded before the '=' is checked, so on a false return the node
		// already carries QueueDelay while Target stays unset.
		case TokenId.Queue_Delay: {
			Advance();
			node.SetAuditOptionType(AuditOptionType.QueueDelay);
			if (!TryConsumeToken(TokenId.Equality))
				return false;
			// The numeric value is read through ParseNameLiteral, which yields a NumericLiteral
			// here.
			NumericLiteral expression;
			if (!ParseNameLiteral(out expression))
				return false;
			node.Target = expression;
		} break;
		case TokenId.On_Failure: {
			Advance();
			node.SetAuditOptionType(AuditOptionType.OnFailure);
			if (!TryConsumeToken(TokenId.Equality))
				return false;
			// ON_FAILURE takes no expression; only CONTINUE, SHUTDOWN or FAIL_OPERATION are
			// accepted, and the choice is kept as an enum instead of a child node.
			switch (GetLookAheadTokenKind())
			{
			case TokenId.Continue: Advance(); node.SetOnFailureType(AuditOptionOnFailureType.Continue); break;
			case TokenId.Shutdown: Advance(); node.SetOnFailureType(AuditOptionOnFailureType.Shutdown); break;
			case TokenId.Fail_Operation: Advance(); node.SetOnFailureType(AuditOptionOnFailureType.FailOperation); break;
			default:
				return false;
			}
		} break;
		// STATE delegates to ParseOnOffOption and stores the result in Value, not Target.
		case TokenId.State: {
			Advance();
			node.SetAuditOptionType(AuditOptionType.State);
			if (!TryConsumeToken(TokenId.Equality))
				return false;
			OnOffOptionNode expression;
			if (!ParseOnOffOption(out expression))
				return false;
			node.Value = expression;
		} break;
		default:
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	private bool ParseBackupDevice(out BackupDeviceNode node)
	{
		node = new BackupDeviceNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case TokenId.Disk: Advance(); node.SetDeviceType(BackupDeviceType.Disk); break;
		case TokenId.Tape: Advance(); node.SetDeviceType(BackupDeviceType.Tape); break;
		case TokenId.Url: Advance(); node.SetDeviceType(BackupDeviceType.Url); break;
		default:
			// Lookahead for a local variable, temp variable or identifier is checked before
			// calling ParseIdentifierOrVariable, so a non-name token fails without being consumed.
			if (GetLookAheadTokenKind() == TokenId.LocalVar || GetLookAheadTokenKind() == TokenId.TempVar || AheadIsIdentifier())
			{
				SimpleName name;
				if (!ParseIdentifierOrVariable(out name))
					return false;
				node.Name = name;
				node.SetDeviceType(BackupDeviceType.Name);
			}
			else
				return false;
			break;
		}
		// The '=' part is optional for both forms. Without it the node ends at the device keyword
		// or name.
		if (GetLookAheadTokenKind() == TokenId.Equality)
		{
			Advance();
			SqlExpression expression;
			if (!ParseOrExpression(out expression))
				return false;
			node.Path = expression;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Wraps the general backup option list from ParseBackupOptions in a BackupLogNode, which
	/// always has type General. Options specific to BACKUP LOG go through
	/// ParseBackupLogSpecificOption instead.
	/// </summary>
	private bool ParseBackupLogOption(out BackupLogNode node)
	{
		node = new BackupLogNode(LookAheadToken.TextRange);
		BackupOptionsNode rest;
		if (!ParseBackupOptions(out rest))
			return false;
		node.Option = rest;
		node.SetOptionType(BackupLogOptionType.General);
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses one BACKUP LOG-only option. All of them are bare keywords except STANDBY, which
	/// requires = and an identifier.
	/// </summary>
	private bool ParseBackupLogSpecificOption(out BackupLogOptionNode node)
	{
		node = new BackupLogOptionNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case TokenId.Norecovery: Advance(); node.SetOption(BackupLogSpecificOptionType.NoRecovery); break;
		// STANDBY's value must pass ParseIdentifier; a string or variable after '=' makes the
		// option fail.
		case TokenId.Standby: {
			Advance();
			node.SetOption(BackupLogSpecificOptionType.Standby);
			if (!TryConsumeToken(TokenId.Equality))
				return false;
			SimpleName idexpr;
			if (!ParseIdentifier(out idexpr))
				return false;
			node.Value = idexpr;
		} break;
		case TokenId.No_Truncate: Advance(); node.SetOption(BackupLogSpecificOptionType.NoTruncate); break;
		case TokenId.No_Log: Advance(); node.SetOption(BackupLogSpecificOptionType.NoLog); break;
		case TokenId.Truncate_Only: Advance(); node.SetOption(BackupLogSpecificOptionType.TruncateOnly); break;
		default:
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Consumes whatever token is next, with no check, and wraps it as a pass-through statement one
	/// token long. It always returns true, so the caller must ensure a token exists.
	/// </summary>
	private bool ParseAnyToken(out PassThroughStatement node)
	{
		node = new PassThroughStatement(LookAheadToken.TextRange);
		Advance();
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses one BEGIN DIALOG option of the form KEYWORD = value. The three expression-valued
	/// options and the ENCRYPTION ON/OFF option each write their value into a different property of
	/// the node. The enum set by SetOptionType is what tells a consumer which property holds the
	/// value.
	/// </summary>
	private bool ParseBeginDialogOption(out BeginDialogConversation node)
	{
		node = new BeginDialogConversation(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case TokenId.Related_Conversation: {
			Advance();
			node.SetOptionType(BeginDialogConversationOptionType.RelatedConversation);
			// Every branch records the option type first and then requires '='. A missing '='
			// returns false with the type already set.
			if (!TryConsumeToken(TokenId.Equality))
				return false;
			SqlExpression variable;
			if (!ParseOrExpression(out variable))
				return false;
			node.ContractName = variable;
		} break;
		case TokenId.Related_Conversation_Group: {
			Advance();
			node.SetOptionType(BeginDialogConversationOptionType.RelatedConversationGroup);
			if (!TryConsumeToken(TokenId.Equality))
				return false;
			SqlExpression variable;
			if (!ParseOrExpression(out variable))
				return false;
			node.TargetService = variable;
		} break;
		case TokenId.Lifetime: {
			Advance();
			node.SetOptionType(BeginDialogConversationOptionType.Lifetime);
			if (!TryConsumeToken(TokenId.Equality))
				return false;
			SqlExpression variable;
			if (!ParseOrExpression(out variable))
				return false;
			node.InitiatorService = variable;
		} break;
		case TokenId.Encryption: {
			Advance();
			node.SetOptionType(BeginDialogConversationOptionType.Encryption);
			if (!TryConsumeToken(TokenId.Equality))
				return false;
			OnOffOptionNode expression;
			if (!ParseOnOffOption(out expression))
				return false;
			node.Lifetime = expression;
		} break;
		default:
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Consumes the current token unchecked, then requires the next token to be one admitted by
	/// AllowedValueTokens. After that, a variable or identifier may follow and is stored as
	/// Expression.
	/// </summary>
	private bool ParseOptionalVariableValue(out SingleExpressionStatement3 node)
	{
		node = new SingleExpressionStatement3(LookAheadToken.TextRange);
		Advance();
		// The span is indexed by the numeric token id, and a nonzero entry admits that token kind.
		// The table must have an entry for every TokenId value, or the indexing throws.
		ReadOnlySpan<byte> allowed = AllowedValueTokens;
		if (allowed[(int)LookAheadToken.Id] != 0)
			Advance();
		else
			return false;
		// The trailing name is optional. If the lookahead is not a name the method still succeeds,
		// and the node ends at the admitted token.
		TokenId kind = GetLookAheadTokenKind();
		if (kind == TokenId.LocalVar || kind == TokenId.TempVar || AheadIsIdentifier())
		{
			SimpleName name;
			if (!ParseIdentifierOrVariable(out name))
				return false;
			node.Expression = name;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses a block: an opening token consumed unchecked, a statement list, then a required END.
	/// The caller is expected to have verified the opening keyword.
	/// </summary>
	private bool ParseBlockStatement(out StatementBlock3 node)
	{
		node = new StatementBlock3(LookAheadToken.TextRange);
		Advance();
		List<Statement> stmt;
		if (!ParseStatementList(out stmt))
			return false;
		node.Statements.AddRange(stmt);
		// Reaching the end of input before END counts as failure, so an unterminated block is
		// never accepted.
		if (IsAtEnd)
			return false;
		if (!TryConsumeToken(TokenId.End))
			return false;
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses trigger timing as a pair of tokens. AFTER accepts INSERT or UPDATE and BEFORE accepts
	/// DELETE or UPDATE; any other pairing fails after the first keyword has already been consumed.
	/// </summary>
	private bool ParseBlockDmlOperation(out DmlOperationNode node)
	{
		node = new DmlOperationNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case TokenId.After: {
			Advance();
			switch (GetLookAheadTokenKind())
			{
			case TokenId.Insert: Advance(); node.SetOperationType(BlockDmlOperationType.AfterInsert); break;
			case TokenId.Update: Advance(); node.SetOperationType(BlockDmlOperationType.AfterUpdate); break;
			default:
				return false;
			}
		} break;
		case TokenId.Before: {
			Advance();
			switch (GetLookAheadTokenKind())
			{
			case TokenId.Delete: Advance(); node.SetOperationType(BlockDmlOperationType.BeforeDelete); break;
			case TokenId.Update: Advance(); node.SetOperationType(BlockDmlOperationType.BeforeUpdate); break;
			default:
				return false;
			}
		} break;
		default:
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Accepts only TRUE or FALSE and produces a GenericNode carrying the keyword's source text.
	/// The node first built from the lookahead is replaced by one built from the consumed token, so
	/// the text and range come from the token that was actually read.
	/// </summary>
	private bool ParseBooleanLiteral(out GenericNode node)
	{
		string text = LookAheadTokenText;
		node = new GenericNode(text, LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case TokenId.False: Advance(); { string rule = TokenText; node = new GenericNode(rule, Token.TextRange); } break;
		case TokenId.True: Advance(); { string rule = TokenText; node = new GenericNode(rule, Token.TextRange); } break;
		default:
			return false;
		}

		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Like ParseAnyToken, this consumes one token unconditionally and always succeeds, but wraps
	/// it as a PlainStatement2.
	/// </summary>
	private bool ParseConsumedToken(out PlainStatement2 node)
	{
		node = new PlainStatement2(LookAheadToken.TextRange);
		Advance();
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses one conversation priority option. CONTRACT_NAME and LOCAL_SERVICE_NAME take an
	/// identifier or ANY, REMOTE_SERVICE_NAME takes a string literal or ANY, and PRIORITY_LEVEL
	/// takes an integer or DEFAULT. Choosing ANY or DEFAULT consumes the keyword but stores
	/// nothing, so a null property on the node stands for that choice.
	/// </summary>
	private bool ParseConversationServiceOption(out ConditionalNode2 node)
	{
		node = new ConditionalNode2(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case TokenId.Contract_Name: {
			Advance();
			if (!TryConsumeToken(TokenId.Equality))
				return false;
			// The identifier is tried before ANY. This relies on AheadIsIdentifier returning false
			// for the ANY token; otherwise ANY would be read as a name.
			if (AheadIsIdentifier())
			{
				SimpleName value;
				if (!ParseIdentifier(out value))
					return false;
				node.Source = value;
			}
			else if (GetLookAheadTokenKind() == TokenId.Any)
			{
				// The lookahead is already known to be ANY here, so this call only consumes it.
				if (!TryConsumeToken(TokenId.Any))
					return false;
			}
			else
				return false;
		} break;
		case TokenId.Local_Service_Name: {
			Advance();
			if (!TryConsumeToken(TokenId.Equality))
				return false;
			if (AheadIsIdentifier())
			{
				SimpleName value;
				if (!ParseIdentifier(out value))
					return false;
				node.Target = value;
			}
			else if (GetLookAheadTokenKind() == TokenId.Any)
			{
				if (!TryConsumeToken(TokenId.Any))
					return false;
			}
			else
				return false;
		} break;
		case TokenId.Remote_Service_Name: {
			Advance();
			if (!TryConsumeToken(TokenId.Equality))
				return false;
			// The remote service must be a quoted string. A bare identifier is rejected here,
			// unlike the other two service options.
			switch (GetLookAheadTokenKind())
			{
			case TokenId.StringLiteral: {
				QuotedStringLiteral literal;
				if (!ParseStringLiteralOperand(out literal))
					return false;
				node.Alias = literal;
			} break;
			case TokenId.Any:
				Advance();
				break;
			default:
				return false;
			}
		} break;
		// PRIORITY_LEVEL accepts only an integer literal token or DEFAULT. A variable or
		// expression is rejected.
		case TokenId.Priority_Level: {
			Advance();
			if (!TryConsumeToken(TokenId.Equality))
				return false;
			switch (GetLookAheadTokenKind())
			{
			case TokenId.IntegerLiteral: {
				NumericLiteral literal;
				if (!ParseNameLiteral(out literal))
					return false;
				node.Range = literal;
			} break;
			case TokenId.Default:
				Advance();
				break;
			default:
				return false;
			}
		} break;
		default:
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses the niladic user and time functions (CURRENT_TIMESTAMP, CURRENT_USER, USER,
	/// SYSTEM_USER, SESSION_USER) or a local variable. Each branch consumes one token and then
	/// fills Inner9 from SimpleName.ReadIdentifier, called with this parser.
	/// </summary>
	private bool ParseSystemValueFunction(out WrappedExpressionNode node)
	{
		node = new WrappedExpressionNode(LookAheadToken.TextRange);
		switch (GetLookAheadTokenKind())
		{
		case TokenId.Current_Timestamp: Advance(); node.Inner9 = SimpleName.ReadIdentifier(this); break;
		case TokenId.Current_User: Advance(); node.Inner9 = SimpleName.ReadIdentifier(this); break;
		case TokenId.User: Advance(); node.Inner9 = SimpleName.ReadIdentifier(this); break;
		case TokenId.System_User: Advance(); node.Inner9 = SimpleName.ReadIdentifier(this); break;
		case TokenId.Session_User: Advance(); node.Inner9 = SimpleName.ReadIdentifier(this); break;
		// The variable branch consumes through TryConsumeToken. The kind was already matched, so
		// that call always succeeds here.
		case TokenId.LocalVar:
			if (!TryConsumeToken(TokenId.LocalVar))
				return false;
			node.Inner9 = SimpleName.ReadIdentifier(this);
			break;
		default:
			return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

	/// <summary>
	/// Parses BULK INSERT target FROM 'source' followed by an optional WITH (item, item, …). For
	/// example, BULK INSERT dbo.t FROM 'f.csv' WITH (a, b) sets Head to the multi-part name, sets
	/// Tail to the string literal and adds two entries to Items.
	/// </summary>
	private bool ParseServiceBindingStatement(out BulkInsertStatement2 node)
	{
		node = new BulkInsertStatement2(LookAheadToken.TextRange);
		// The leading keyword is consumed unchecked. The caller must have matched it before
		// calling.
		Advance();
		if (!TryConsumeToken(TokenId.Insert))
			return false;
		FullyQualifiedNameNode name;
		if (!ParseMultiPartIdentifier(out name))
			return false;
		node.Head = name;
		if (!TryConsumeToken(TokenId.From))
			return false;
		QuotedStringLiteral source;
		if (!ParseStringLiteralOperand(out source))
			return false;
		node.Tail = source;
		// WITH is optional, but once present the parentheses and at least one item are required.
		// An empty list or a missing ')' fails.
		if (GetLookAheadTokenKind() == TokenId.With)
		{
			Advance();
			if (!TryConsumeToken(TokenId.OpenParen))
				return false;
			BulkInsertStatement item;
			if (!ParseBulkInsertOption(out item))
				return false;
			node.Items.Add(item);
			// Items are separated by commas. A trailing comma fails because ParseBulkInsertOption is
			// called again after each comma.
			while (GetLookAheadTokenKind() == TokenId.Comma)
			{
				Advance();
				BulkInsertStatement next;
				if (!ParseBulkInsertOption(out next))
					return false;
				node.Items.Add(next);
			}
			if (!TryConsumeToken(TokenId.CloseParen))
				return false;
		}
		node.EndOffset = Token.EndOffset;
		return true;
	}

}
