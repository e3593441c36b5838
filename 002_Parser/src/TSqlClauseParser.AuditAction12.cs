/*
 * Turns short runs of SQL Server tokens into syntax tree nodes for audit actions and options,
 * backup devices and log options, dialog conversation and broker priority options, DML trigger
 * timing, booleans, session values, statement blocks closed by END, and bulk insert statements.
 * Every method follows one contract: it builds its node from the lookahead token's range, consumes
 * tokens with Advance or TryConsumeToken, fills the node, sets EndOffset from the last consumed
 * token and returns true. A false result means the input did not match; the out node is still
 * assigned, and tokens consumed before the mismatch are not given back. The methods share only the
 * parser's token cursor, so each must be called with the cursor on the first token of its clause.
 */
using System;
using System.Collections.Generic;

using Parser.TSQL.Base;
using Statement = Parser.TSQL.Base.Ast.Statement;

/// <content>
/// Token-first AST construction — audit, backup, dialog, broker and bulk insert clauses.
/// </content>
internal sealed partial class TSqlClauseParser : TSqlSemanticLookahead
{
    /// <summary>
    /// Reads one audit action or action group as a single token and records its kind; a false
    /// result consumes nothing, so the cursor stays on the unrecognised token.
    /// </summary>
    private bool ParseAuditActionItem(out AuditActionNode node)
    {
        // The node starts at the lookahead token, before it is consumed, so its range begins at
        // the action keyword itself.
        node = new AuditActionNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Application_Role_Change_Password_Group:
            {
                // Every case consumes exactly one token; after Advance, Token is that action
                // token, which is what the EndOffset line at the end of the method reads.
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.Application_Role_ChangePasswordGroup);
                
                break;
            }

            case TokenId.Audit_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.AuditChangeGroup);
                
                break;
            }

            case TokenId.Backup_Restore_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.Backup_RestoreGroup);
                
                break;
            }
            
            case TokenId.Batch_Completed_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.Batch_CompletedGroup);
                
                break;
            }

            case TokenId.Batch_Started_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.BatchStartedGroup);
                
                break;
            }

            case TokenId.Broker_Login_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.BrokerLoginGroup);
                
                break;
            }
            
            case TokenId.Database_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.DatabaseChangeGroup);
                
                break;
            }
            
            case TokenId.Database_Logout_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.DatabaseLogoutGroup);
                
                break;
            }
            
            case TokenId.Database_Mirroring_Login_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.DatabaseMirroringLoginGroup);
                
                break;
            }
            
            case TokenId.Database_Object_Access_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.DatabaseObjectAccessGroup);
                
                break;
            }
            
            case TokenId.Database_Object_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.DatabaseObjectChangeGroup);
                
                break;
            }

            case TokenId.Database_Object_Ownership_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.DatabaseObjectOwnershipChangeGroup);
                
                break;
            }

            case TokenId.Database_Object_Permission_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.DatabaseObjectPermissionChangeGroup);
                
                break;
            }

            case TokenId.Database_Operation_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.DatabaseOperationGroup);
                
                break;
            }
            
            case TokenId.Database_Ownership_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.DatabaseOwnershipChangeGroup);
                
                break;
            }

            case TokenId.Database_Permission_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.DatabasePermissionChangeGroup);
                
                break;
            }

            case TokenId.Database_Principal_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.DatabasePrincipalChangeGroup);
                
                break;
            }

            case TokenId.Database_Principal_Impersonation_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.DatabasePrincipalImpersonationGroup);
                
                break;
            }

            case TokenId.Database_Role_Member_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.DatabaseRoleMemberChangeGroup);
                
                break;
            }

            case TokenId.Dbcc_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.DbccGroup);
                
                break;
            }

            // DELETE, EXECUTE, INSERT, RECEIVE, REFERENCES, SELECT and UPDATE are matched with the
            // same TokenId kinds as the statement keywords, so they map to action types here
            // alongside the group names.
            case TokenId.Delete:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.Delete);
                
                break;
            }

            case TokenId.Execute:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.Execute);
                
                break;
            }

            case TokenId.Failed_Database_Authentication_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.FailedDatabaseAuthenticationGroup);
                
                break;
            }

            case TokenId.Failed_Login_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.FailedLoginGroup);
                
                break;
            }
            case TokenId.Fulltext_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.FulltextGroup);
                
                break;
            }

            case TokenId.Insert:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.Insert);
                
                break;
            }
            
            case TokenId.Ledger_Operation_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.LedgerOperationGroup);
                
                break;
            }
            
            case TokenId.Login_Change_Password_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.LoginChangePasswordGroup);
                
                break;
            }
            
            case TokenId.Logout_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.LogoutGroup);
                
                break;
            }

            case TokenId.Receive:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.Receive);
                
                break;
            }
            
            case TokenId.References:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.References);
                
                break;
            }
            
            case TokenId.Schema_Object_Access_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.SchemaObjectAccessGroup);
                
                break;
            }

            case TokenId.Schema_Object_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.SchemaObjectChangeGroup);
                
                break;
            }

            case TokenId.Schema_Object_Ownership_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.SchemaObjectOwnershipChangeGroup);
                
                break;
            }

            case TokenId.Schema_Object_Permission_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.SchemaObjectPermissionChangeGroup);
                
                break;
            }

            case TokenId.Select:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.Select);
                
                break;
            }
            
            case TokenId.Sensitive_Batch_Completed_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.SensitiveBatchCompletedGroup);
                
                break;
            }

            case TokenId.Sensitive_Batch_Started_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.SensitiveBatchStartedGroup);
                
                break;
            }

            case TokenId.Sensitive_Server_Object_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.SensitiveServerObjectChangeGroup);
                
                break;
            }

            case TokenId.Server_Object_Ownership_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.ServerObjectOwnershipChangeGroup);
                
                break;
            }

            case TokenId.Server_Object_Permission_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.ServerObjectPermissionChangeGroup);
                
                break;
            }

            case TokenId.Server_Operation_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.ServerOperationGroup);
                
                break;
            }

            case TokenId.Server_Permission_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.ServerPermissionChangeGroup);
                
                break;
            }

            case TokenId.Server_Principal_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.ServerPrincipalChangeGroup);
                
                break;
            }

            case TokenId.Server_Principal_Impersonation_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.ServerPrincipalImpersonationGroup);
                
                break;
            }

            case TokenId.Server_Role_Member_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.ServerRoleMemberChangeGroup);
                
                break;
            }

            case TokenId.Server_State_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.ServerStateChangeGroup);
                
                break;
            }

            case TokenId.Successful_Database_Authentication_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.SuccessfulDatabaseAuthenticationGroup);
                
                break;
            }

            case TokenId.Successful_Login_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.SuccessfulLoginGroup);
                
                break;
            }

            case TokenId.Trace_Change_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.TraceChangeGroup);
                
                break;
            }

            case TokenId.Transaction_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.TransactionGroup);
                
                break;
            }

            case TokenId.Update:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.Update);
                
                break;
            }

            case TokenId.User_Change_Password_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.UserChangePasswordGroup);
                
                break;
            }

            case TokenId.User_Defined_Audit_Group:
            {
                Advance();

                node.SetActionType(AuditActionSpecificationItemType.UserDefinedAuditGroup);
                
                break;
            }

            // Returns false before any Advance, so the cursor is unchanged and the node has a
            // start range but no action type.
            default:
            {
                return false;
            }
        }

        // For a one-token action the node spans exactly that keyword; an action token covering
        // offsets 100 to 118 yields a node from 100 to 118.
        node.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one audit option of the form NAME = value: QUEUE_DELAY takes a number, ON_FAILURE one
    /// of three keywords and STATE an ON/OFF value. The option type is set as soon as the name is
    /// consumed, so if a later step fails, the returned node already names the option that was
    /// being read.
    /// </summary>
    private bool ParseAuditOption(out AuditOptionClause node)
    {
        node = new AuditOptionClause(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Queue_Delay:
            {
                Advance();

                node.SetAuditOptionType(AuditOptionType.QueueDelay);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // For QUEUE_DELAY = 1000 the literal 1000 is stored in Target.
                if (!ParseIdentifierToken(out NumericLiteral queueDelayLiteral)) // Accepts NumericLiteral
                {
                    return false;
                }

                node.Target = queueDelayLiteral;

                break;
            }

            case TokenId.On_Failure:
            {
                Advance();

                node.SetAuditOptionType(AuditOptionType.OnFailure);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // The failure action must follow the equals sign directly; the chosen keyword is
                // recorded only through SetOnFailureType, and neither Target nor Value is set for
                // this option.
                switch (GetLookAheadTokenKind()) // Continue | Shutdown | Fail_Operation
                {
                    case TokenId.Continue:
                    {
                        Advance();

                        node.SetOnFailureType(AuditOptionOnFailureType.Continue);
                        
                        break;
                    }

                    case TokenId.Shutdown:
                    {
                        Advance();
                        
                        node.SetOnFailureType(AuditOptionOnFailureType.Shutdown);
                        
                        break;
                    }

                    case TokenId.Fail_Operation:
                    {
                        Advance();
                        
                        node.SetOnFailureType(AuditOptionOnFailureType.FailOperation);
                        
                        break;
                    }

                    // Any other keyword after ON_FAILURE = returns false with the option name and
                    // the equals sign already consumed.
                    default:
                    {
                        return false;
                    }
                }

                break;
            }

            case TokenId.State:
            {
                Advance();

                node.SetAuditOptionType(AuditOptionType.State);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // The ON/OFF node is kept whole in Value, while QUEUE_DELAY stores its literal in
                // Target, so readers must check the option type to know which property holds the
                // value.
                if (!ParseOnOffOption(out OnOffOptionNode stateLit)) // ON | OFF
                {
                    return false;
                }

                node.Value = stateLit;

                break;
            }

            default:
            {
                return false;
            }
        }

        // Reached only when one of the three options parsed completely, so the span runs from the
        // option name to the last token of its value.
        node.EndOffset = Token.EndOffset;

        return true;
    }

    private bool ParseBackupDevice(out BackupDeviceNode node)
    {
        node = new BackupDeviceNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Disk:
            {
                Advance();
                
                node.SetDeviceType(BackupDeviceType.Disk);
                
                break;
            }

            case TokenId.Tape:
            {
                Advance();
                
                node.SetDeviceType(BackupDeviceType.Tape);
                
                break;
            }

            case TokenId.Url:
            {
                Advance();
                
                node.SetDeviceType(BackupDeviceType.Url);
                
                break;
            }

            default:
            {
                // A variable token is recognised by kind first; AheadIsIdentifier is consulted
                // only when the token is not a local or temp variable, and either form leads into
                // ParseVariableOrIdentifier.
                TokenId kind = GetLookAheadTokenKind();
                bool isVarIdentifier = kind == TokenId.LocalVar || kind == TokenId.TempVar;

                if (isVarIdentifier || AheadIsIdentifier())
                {
                    if (!ParseVariableOrIdentifier(out SimpleName name))
                    {
                        return false;
                    }

                    node.Name = name;

                    // The device type is set only after the name has parsed, so a failed name
                    // leaves the node without a type.
                    node.SetDeviceType(BackupDeviceType.Name);
                }
                else
                {
                    // Neither a device keyword nor a name: nothing has been consumed, so the
                    // caller finds the cursor where it was.
                    return false;
                }

                break;
            }
        }
        
        // The = part is optional for every device kind, named devices included, and is parsed as a
        // full OR-level expression rather than a single token.
        if (GetLookAheadTokenKind() == TokenId.Equality)
        {
            Advance();

            if (!ParseOrExpression(out SqlExpression physicalName))
            {
                return false;
            }

            node.Path = physicalName;
        }

        // The span ends at the last token of the path when one was given, otherwise at the device
        // keyword or name.
        node.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Delegates the whole option to ParseBackupOptions and only tags the wrapper as General; the
    /// wrapper starts where the inner option starts and ends at its last token.
    /// </summary>
    private bool ParseBackupGeneralOption(out BackupLogNode node)
    {
        node = new BackupLogNode(LookAheadToken.TextRange);

        if (!ParseBackupOptions(out BackupOptionsNode option))
        {
            return false;
        }

        node.Option = option;
        
        node.SetOptionType(BackupLogOptionType.General);

        node.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one option that applies only to log backups. NORECOVERY, NO_TRUNCATE, NO_LOG and
    /// TRUNCATE_ONLY are single keywords; STANDBY also needs = and a name, which is stored in
    /// Value.
    /// </summary>
    private bool ParseBackupLogSpecificOption(out BackupLogOptionNode node)
    {
        node = new BackupLogOptionNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Norecovery:
            {
                Advance();

                node.SetOption(BackupLogSpecificOptionType.NoRecovery);

                break;
            }

            case TokenId.Standby:
            {
                Advance();
                
                node.SetOption(BackupLogSpecificOptionType.Standby);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // For STANDBY = undo_file the name undo_file is stored in Value; the option type
                // is already set, so a failure here still leaves Standby on the node.
                if (!ParseObjectNameToken(out SimpleName undoFileName))
                {
                    return false;
                }

                node.Value = undoFileName;
                
                break;
            }

            case TokenId.No_Truncate:
            {
                Advance();
                
                node.SetOption(BackupLogSpecificOptionType.NoTruncate);

                break;
            }

            case TokenId.No_Log:
            {
                Advance();
                
                node.SetOption(BackupLogSpecificOptionType.NoLog);

                break;
            }

            case TokenId.Truncate_Only:
            {
                Advance();
                
                node.SetOption(BackupLogSpecificOptionType.TruncateOnly);

                break;
            }

            // Unknown options return false without consuming anything.
            default:
            {
                return false;
            }
        }

        node.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes exactly one token, whatever it is, and wraps it in a PassThroughStatement; it never
    /// fails, so the caller must already have checked that the lookahead token is the expected
    /// keyword. The node spans exactly that token.
    /// </summary>
    private bool ParseBareKeywordOption(out PassThroughStatement node)
    {
        node = new PassThroughStatement(LookAheadToken.TextRange);
        
        Advance();
        
        node.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one option of a dialog conversation's option list. Each value is stored as follows:
    /// RELATED_CONVERSATION in ContractName, RELATED_CONVERSATION_GROUP in TargetService, LIFETIME
    /// in InitiatorService and ENCRYPTION in Lifetime, so readers must switch on the option type to
    /// find the value.
    /// </summary>
    private bool ParseBeginDialogOption(out BeginDialogConversation node)
    {
        node = new BeginDialogConversation(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Related_Conversation:
            {
                Advance();
                
                node.SetOptionType(BeginDialogConversationOptionType.RelatedConversation);
                
                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // Conversation handles and group ids are parsed as full expressions, so a variable
                // and a literal are accepted alike.
                if (!ParseOrExpression(out SqlExpression relatedConversation))
                {
                    return false;
                }

                node.ContractName = relatedConversation;

                break;
            }

            case TokenId.Related_Conversation_Group:
            {
                Advance();
                
                node.SetOptionType(BeginDialogConversationOptionType.RelatedConversationGroup);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (!ParseOrExpression(out SqlExpression relatedConversationGroupIdentifier))
                {
                    return false;
                }

                node.TargetService = relatedConversationGroupIdentifier;

                break;
            }

            case TokenId.Lifetime:
            {
                Advance();
                
                node.SetOptionType(BeginDialogConversationOptionType.Lifetime);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // For LIFETIME = 3600 the expression 3600 is stored in InitiatorService.
                if (!ParseOrExpression(out SqlExpression lifetime))
                {
                    return false;
                }

                node.InitiatorService = lifetime;

                break;
            }

            case TokenId.Encryption:
            {
                Advance();
                
                node.SetOptionType(BeginDialogConversationOptionType.Encryption);

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // ENCRYPTION takes only ON or OFF, parsed as an OnOffOptionNode rather than as a
                // general expression.
                if (!ParseOnOffOption(out OnOffOptionNode encryption))
                {
                    return false;
                }

                node.Lifetime = encryption;

                break;
            }

            // Any other option name returns false before consuming it.
            default:
            {
                return false;
            }
        }
        
        node.EndOffset = Token.EndOffset;
        
        return true;
    }

    /// <summary>
    /// Consumes the current token unconditionally, then requires the next token to be one that
    /// OptionalVariableLeadTokens marks with a nonzero byte, and finally takes an optional variable
    /// or identifier as Expression. When no name follows, the method still succeeds with Expression
    /// not assigned, and the node spans just the two leading tokens.
    /// </summary>
    private bool ParseOptionalVariable(out SingleExpressionStatement3 node)
    {
        node = new SingleExpressionStatement3(LookAheadToken.TextRange);
        
        Advance();

        // The table is indexed by the numeric token id, so it must hold an entry for every token
        // id that can reach this point, or the lookup throws instead of returning false.
        ReadOnlySpan<byte> leadTokens = OptionalVariableLeadTokens;

        if (leadTokens[(int)LookAheadToken.Id] != 0)
        {
            Advance();
        }
        else
        {
            // A zero entry fails the call after the first token has already been consumed.
            return false;
        }

        TokenId kind = GetLookAheadTokenKind();
        bool isVarIdentifier = kind == TokenId.LocalVar || kind == TokenId.TempVar;

        // As in ParseBackupDevice, variables are recognised by kind and other names through
        // AheadIsIdentifier; any other token ends the clause here without an error.
        if (isVarIdentifier || AheadIsIdentifier())
        {
            if (!ParseVariableOrIdentifier(out SimpleName brokerInstanceVariableOrStringLiteral))
            {
                return false;
            }

            node.Expression = brokerInstanceVariableOrStringLiteral;
        }

        node.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Consumes the block's opening token without checking it, parses the enclosed statements, then
    /// requires the closing END token; the caller must have confirmed the opening keyword before
    /// calling.
    /// </summary>
    private bool ParseStatementBlock(out StatementBlock3 node)
    {
        node = new StatementBlock3(LookAheadToken.TextRange);

        Advance();

        if (!ParseStatementList(out List<Statement> statements))
        {
            return false;
        }

        node.Statements.AddRange(statements);

        // End of input is tested before TryConsumeToken, so a script that stops inside the block
        // fails here without asking for END at the end of input.
        if (IsAtEnd)
        {
            return false; // Missing End_Token
        }

        // Any other token where END should be, such as one that ParseStatementList stopped on,
        // also fails the block.
        if (!TryConsumeToken(TokenId.End))
        {
            return false;
        }

        // The span runs from the opening token to END.
        node.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads the timing and operation of a DML trigger event as two tokens. Only AFTER INSERT,
    /// AFTER UPDATE, BEFORE DELETE and BEFORE UPDATE are accepted; AFTER DELETE or BEFORE INSERT,
    /// for example, fail after the timing keyword has been consumed.
    /// </summary>
    private bool ParseDmlTriggerEvent(out DmlOperationNode node)
    {
        node = new DmlOperationNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.After:
            {
                Advance(); // After

                switch (GetLookAheadTokenKind())
                {
                    case TokenId.Insert:
                    {
                        Advance();

                        node.SetOperationType(BlockDmlOperationType.AfterInsert);
                        
                        break;
                    }

                    case TokenId.Update:
                    {
                        Advance();

                        node.SetOperationType(BlockDmlOperationType.AfterUpdate);
                        
                        break;
                    }

                    default:
                    {
                        return false;
                    }
                }

                break;
            }

            case TokenId.Before:
            {
                Advance(); // Before

                switch (GetLookAheadTokenKind()) // Delete | Update
                {
                    case TokenId.Delete:
                    {
                        Advance();

                        node.SetOperationType(BlockDmlOperationType.BeforeDelete);
                        
                        break;
                    }

                    case TokenId.Update:
                    {
                        Advance();

                        node.SetOperationType(BlockDmlOperationType.BeforeUpdate);
                        
                        break;
                    }

                    // BEFORE followed by INSERT or any other token ends here, with BEFORE already
                    // consumed.
                    default:
                        return false;
                }

                break;
            }

            default:
            {
                return false;
            }
        }

        // The span covers both tokens, from the start of the timing keyword to the end of the
        // operation keyword.
        node.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads TRUE or FALSE into a GenericNode holding the token text as written. The node is first
    /// built from the lookahead token so the out parameter is assigned on every path; on success it
    /// is rebuilt from the consumed token, which is the same token now read through Token and
    /// TokenText.
    /// </summary>
    private bool ParseBooleanLiteral(out GenericNode node)
    {
        string text = LookAheadTokenText;
        Parser.Base.Token spanStartToken = LookAheadToken;

        node = new GenericNode(text, spanStartToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.False:
            {
                Advance();

                string consumedText = TokenText;
                Parser.Base.Token consumedSpanStartToken = Token;

                node = new GenericNode(consumedText, consumedSpanStartToken.TextRange);
                
                break;
            }

            case TokenId.True:
            {
                Advance();

                string consumedText = TokenText;
                Parser.Base.Token consumedSpanStartToken = Token;

                node = new GenericNode(consumedText, consumedSpanStartToken.TextRange);
                
                break;
            }

            default:
            {
                // Any other token returns false with nothing consumed, and the node still carries
                // that token's text and range.
                return false;
            }
        }
        
        // As in every other method, EndOffset comes from Token, so the node ends at the end of the
        // TRUE or FALSE token.
        node.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// The same single-token pass-through as ParseBareKeywordOption, producing a PlainStatement2:
    /// it consumes whatever token is current and never fails.
    /// </summary>
    private bool ParseBareKeywordClause(out PlainStatement2 node)
    {
        node = new PlainStatement2(LookAheadToken.TextRange);

        Advance();

        node.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads one broker priority option of the form NAME = value. CONTRACT_NAME and
    /// LOCAL_SERVICE_NAME take a name or ANY, REMOTE_SERVICE_NAME a string literal or ANY, and
    /// PRIORITY_LEVEL an integer literal or DEFAULT. The node records no option kind, so the
    /// property that gets filled (Source, Target, Alias or Range) is the only trace of which option
    /// was read.
    /// </summary>
    private bool ParseServiceBrokerOption(out ConditionalNode2 node)
    {
        node = new ConditionalNode2(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Contract_Name:
            {
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // The identifier test comes before the ANY test, so any token that
                // AheadIsIdentifier accepts is read as the contract name.
                if (AheadIsIdentifier())
                {
                    if (!ParseObjectNameToken(out SimpleName contractIdentifier))
                    {
                        return false;
                    }

                    node.Source = contractIdentifier;
                } 
                else if (GetLookAheadTokenKind() == TokenId.Any)
                {
                    // ANY is consumed but nothing is stored, so for CONTRACT_NAME = ANY, Source is
                    // not assigned and only the node's span records the option.
                    if (!TryConsumeToken(TokenId.Any))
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
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                if (AheadIsIdentifier())
                {
                    if (!ParseObjectNameToken(out SimpleName localServiceIdentifier))
                    {
                        return false;
                    }

                    node.Target = localServiceIdentifier;
                }
                else if (GetLookAheadTokenKind() == TokenId.Any)
                {
                    if (!TryConsumeToken(TokenId.Any))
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
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                // The remote service is matched by token kind, not through AheadIsIdentifier, so
                // only a string literal or ANY is accepted; for REMOTE_SERVICE_NAME = 'svc' the
                // string goes to Alias.
                switch (GetLookAheadTokenKind())
                {
                    case TokenId.StringLiteral:
                    {
                        if (!ParseStringOperand(out QuotedStringLiteral remoteServiceStringLiteral))
                        {
                            return false;
                        }

                        node.Alias = remoteServiceStringLiteral;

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
                Advance();

                if (!TryConsumeToken(TokenId.Equality))
                {
                    return false;
                }

                switch (GetLookAheadTokenKind())
                {
                    // Only a token of kind IntegerLiteral is matched, so for PRIORITY_LEVEL = 5
                    // the literal 5 is stored in Range.
                    case TokenId.IntegerLiteral:
                    {
                        if (!ParseIdentifierToken(out NumericLiteral priorityLevelSignedInteger))
                        {
                            return false;
                        }

                        node.Range = priorityLevelSignedInteger;

                        break;
                    }

                    // DEFAULT, like ANY above, is consumed without setting any property.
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

        node.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads a session value: CURRENT_TIMESTAMP, CURRENT_USER, USER, SYSTEM_USER, SESSION_USER or a
    /// local variable. Every case consumes the token and then hands the parser to
    /// SimpleName.ReadIdentifier to build Inner9, so the cases differ only in which token kind they
    /// allow.
    /// </summary>
    private bool ParseSessionValue(out WrappedExpressionNode node)
    {
        node = new WrappedExpressionNode(LookAheadToken.TextRange);

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Current_Timestamp:
            {
                Advance();

                node.Inner9 = SimpleName.ReadIdentifier(this);
                
                break;
            }

            case TokenId.Current_User:
            {
                Advance();

                node.Inner9 = SimpleName.ReadIdentifier(this);

                break;
            }

            case TokenId.User:
            {
                Advance();

                node.Inner9 = SimpleName.ReadIdentifier(this);

                break;
            }

            case TokenId.System_User:
            {
                Advance();

                node.Inner9 = SimpleName.ReadIdentifier(this);

                break;
            }

            case TokenId.Session_User:
            {
                Advance();

                node.Inner9 = SimpleName.ReadIdentifier(this);

                break;
            }

            // The variable is consumed through TryConsumeToken, and its false result is passed on;
            // a temp variable is not matched here and falls to the default case.
            case TokenId.LocalVar:
            {
                if (!TryConsumeToken(TokenId.LocalVar))
                {
                    return false;
                }

                node.Inner9 = SimpleName.ReadIdentifier(this);

                break;
            }

            // Any other token, such as a literal or a column name, returns false without being
            // consumed.
            default:
            {
                return false;
            }
        }

        node.EndOffset = Token.EndOffset;

        return true;
    }

    /// <summary>
    /// Reads a bulk insert statement: the leading token is consumed without a check, then INSERT,
    /// the target name, FROM and a string operand for the data file are required, followed by an
    /// optional WITH list in parentheses. The target goes to Head and the file to Tail.
    /// </summary>
    private bool ParseBindingStatement(out BulkInsertStatement2 node)
    {
        node = new BulkInsertStatement2(LookAheadToken.TextRange);

        Advance();

        if (!TryConsumeToken(TokenId.Insert))
        {
            return false;
        }

        // A failure here leaves Head not assigned, with the leading token and INSERT already
        // consumed.
        if (!ParseColumnReference(out FullyQualifiedNameNode target))
        {
            return false;
        }

        node.Head = target;

        if (!TryConsumeToken(TokenId.From))
        {
            return false;
        }

        if (!ParseStringOperand(out QuotedStringLiteral source))
        {
            return false;
        }

        node.Tail = source;

        // WITH is optional; without it the statement ends after the file operand and no options
        // are added to Items.
        if (GetLookAheadTokenKind() == TokenId.With)
        {
            Advance();

            if (!TryConsumeToken(TokenId.OpenParen))
            {
                return false;
            }

            // The first option is read outside the loop so that an empty WITH () fails instead of
            // producing an empty list.
            if (!ParseBulkInsertOption(out BulkInsertStatement firstOption))
            {
                return false;
            }

            node.Items.Add(firstOption);

            // Each comma must be followed by another option, so a trailing comma fails; for WITH
            // (a, b, c) the first option is read above and the loop runs twice, leaving three
            // Items in source order.
            while (GetLookAheadTokenKind() == TokenId.Comma)
            {
                Advance();

                if (!ParseBulkInsertOption(out BulkInsertStatement option))
                {
                    return false;
                }

                node.Items.Add(option);
            }

            // A missing closing parenthesis fails the whole statement even though every option was
            // read.
            if (!TryConsumeToken(TokenId.CloseParen))
            {
                return false;
            }
        }

        // The span runs from the leading token to the closing parenthesis, or to the file operand
        // when there is no WITH.
        node.EndOffset = Token.EndOffset;

        return true;
    }
}
