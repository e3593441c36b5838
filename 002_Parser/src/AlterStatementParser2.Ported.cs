/*
 * Parsers of the warehouse parser that its files call and no warehouse file held, ported from the
 * sibling T-SQL parser classes named above each one (same grammar; names of this class used).
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal partial class AlterStatementParser2
{
    // ported from TSqlClauseParser (TSQLParser.Database.cs)
    private bool ParseColumnNameList(out ColumnList3 ast)
    {
        // The first token is consumed without being checked, so the caller must have matched it
        // already. An opening paren has to follow it.
        ast = new ColumnList3(LookAheadToken.TextRange);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        // The list needs at least one entry, and commas are only allowed between entries. So both
        // "()" and a trailing comma fail.
        if (!ParseExpressionList(out ColumnReference column)) return false;
        ast.Names.Add(column);
        while (GetLookAheadTokenKind() == TokenId.Comma)
        {
            Advance();
            if (!ParseExpressionList(out ColumnReference nextColumn)) return false;
            ast.Names.Add(nextColumn);
        }
        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        ast.EndOffset = Token.EndOffset;
        return true;
    }

    // ported from AlterStatementParser3 (AlterStatementParser3.CreateSecurity.cs)
	/// <summary>
	/// Skips the leading token and reads the user name. The source clause is entered only when the
	/// lookahead is in CreateUserSourceStartSet or is an identifier, so a bare name or a name followed
	/// directly by WITH is accepted.
	/// </summary>
	private bool ParseCreateUser(out CreateUserTypeStatement node) {
		node = new CreateUserTypeStatement(this.LookAheadToken.TextRange);
		this.Advance();

		SimpleName name;
		if (!this.ParseIdentifier(out name)) return false;
		node.Name = name;

		if (CreateUserSourceStartSet[(int)this.LookAheadToken.Id] != 0 || this.AheadIsIdentifier()) {
			TokenId kind = this.GetLookAheadTokenKind();
			bool isForOrFrom = kind == TokenId.For || kind == TokenId.From;

			if (isForOrFrom) {
				// A FOR or FROM token must also appear in ForOrFromSet, otherwise the statement
				// fails.
				if (ForOrFromSet[(int)this.LookAheadToken.Id] == 0) return false;
				this.Advance();

				// CERTIFICATE, ASYMMETRIC KEY and LOGIN each record a kind and then need a name,
				// stored in DefaultValue. A token that passes UserSourceKindSet but matches none
				// of the three fails in the default branch.
				if (UserSourceKindSet[(int)this.LookAheadToken.Id] != 0) {
					switch (this.GetLookAheadTokenKind()) {
						case TokenId.Certificate: {
							this.Advance();
							node.SetUserTypeKind(CreateUserType.FromCertificate);
							break;
						}

						case TokenId.Asymmetric: {
							this.Advance();
							if (!this.TryConsumeToken(TokenId.Key)) return false;
							node.SetUserTypeKind(CreateUserType.FromAsymmetricKey);
							break;
						}

						case TokenId.Login: {
							this.Advance();
							node.SetUserTypeKind(CreateUserType.FromLogin);
							break;
						}

						default: {
							return false;
						}
					}

					SimpleName source;
					if (!this.ParseIdentifier(out source)) return false;
					node.DefaultValue = source;
				}
				else if (this.GetLookAheadTokenKind() == TokenId.External) {
					this.Advance();
					if (!this.TryConsumeToken(TokenId.Provider)) return false;
					node.SetUserTypeKind(CreateUserType.FromExternalProvider);
				}
				else {
					return false;
				}
			}
			else if (this.GetLookAheadTokenKind() == TokenId.Without) {
				this.Advance();
				if (!this.TryConsumeToken(TokenId.Login)) return false;
				node.SetUserTypeKind(CreateUserType.WithoutLogin);
			}
			else if (this.AheadIsIdentifier()) {
				SimpleName principal;
				if (!this.ParseIdentifier(out principal)) return false;
				node.CheckValue = principal;
				node.SetUserTypeKind(CreateUserType.WindowsPrincipal);

				// The kind is read again because parsing the principal has moved the lookahead.
				kind = this.GetLookAheadTokenKind();
				isForOrFrom = kind == TokenId.For || kind == TokenId.From;

				if (isForOrFrom) {
					if (ForOrFromSet[(int)this.LookAheadToken.Id] == 0) return false;
					this.Advance();

					if (!this.TryConsumeToken(TokenId.Login)) return false;

					SimpleName login;
					if (!this.ParseIdentifier(out login)) return false;
					node.Extra = login;
				}
			}
			else {
				return false;
			}
		}

		// The WITH option list needs at least one option; each one is appended to Members.
		if (this.GetLookAheadTokenKind() == TokenId.With) {
			this.Advance();
			CreateUserNode option;

			if (!this.ParseUserOption(out option)) return false;
			node.Members.Add(option);

			while (this.GetLookAheadTokenKind() == TokenId.Comma) {
				this.Advance();
				CreateUserNode option2;

				if (!this.ParseUserOption(out option2)) return false;
				node.Members.Add(option2);
			}
		}

		node.EndOffset = this.Token.EndOffset;
		return true;
	}

    // ported from AlterStatementParser3 (AlterStatementParser3.CreateSecurity.cs)
	/// <summary>
	/// No leading token is skipped: INSENSITIVE and SCROLL may come first, then CURSOR is required,
	/// then the cursor options, FOR and the query.
	/// </summary>
	private bool ParseDeclareCursor(out StatementBlock6 node) {
		node = new StatementBlock6(this.LookAheadToken.TextRange);
		ListNode withClause = null;

		if (this.GetLookAheadTokenKind() == TokenId.Insensitive) {
			this.Advance();
			node.SetLocal(true);
		}

		if (this.GetLookAheadTokenKind() == TokenId.Scroll) {
			this.Advance();
			node.SetGlobal(false);
		}

		if (!this.TryConsumeToken(TokenId.Cursor)) return false;
		// The cursor type starts as Default, and each later type option overwrites it, so with
		// "STATIC DYNAMIC" the stored type is Dynamic.
		node.SetCursorType(CursorType.Default);
		node.SetUpdateMode(CursorUpdateMode.Unknown);

		// The loop stops at the first token not in CursorOptionSet. A token in the table that
		// matches no case below fails the whole statement.
		while (CursorOptionSet[(int)this.LookAheadToken.Id] != 0) {
			switch (this.GetLookAheadTokenKind()) {
				case TokenId.Local: {
					this.Advance();
					node.SetInsensitive(true);
					break;
				}

				// GLOBAL is consumed and changes no flag on the node.
				case TokenId.Global: {
					this.Advance();
					break;
				}

				case TokenId.Static: {
					this.Advance();
					node.SetCursorType(CursorType.Static);
					break;
				}

				case TokenId.Scroll: {
					this.Advance();
					node.SetGlobal(false);
					break;
				}

				case TokenId.Dynamic: {
					this.Advance();
					node.SetCursorType(CursorType.Dynamic);
					break;
				}

				case TokenId.Forward_Only: {
					this.Advance();
					node.SetGlobal(true);
					break;
				}

				case TokenId.Keyset: {
					this.Advance();
					node.SetCursorType(CursorType.Keyset);
					break;
				}

				case TokenId.Fast_Forward: {
					this.Advance();
					node.SetCursorType(CursorType.FastForward);
					break;
				}

				case TokenId.Read_Only: {
					this.Advance();
					node.SetUpdateMode(CursorUpdateMode.ReadOnly);
					break;
				}

				case TokenId.Scroll_Locks: {
					this.Advance();
					node.SetUpdateMode(CursorUpdateMode.ScrollLocks);
					break;
				}

				case TokenId.Optimistic: {
					this.Advance();
					node.SetUpdateMode(CursorUpdateMode.Optimistic);
					break;
				}

				case TokenId.Type_Warning: {
					this.Advance();
					node.SetForwardOnly(true);
					break;
				}

				default: {
					return false;
				}
			}
		}

		// FOR is required between the options and the query.
		if (!this.TryConsumeToken(TokenId.For)) return false;

		// The optional WITH list is parsed before the query, but it can only be attached once the
		// query node exists; withClause stays null when there is no WITH.
		if (this.GetLookAheadTokenKind() == TokenId.With && !this.ParseXmlNamespaces(out withClause)) return false;

		SelectStatement query;
		if (!this.ParseQueryStatement(out query)) return false;
		node.Name = query;
		// Assigned after node.Name is set, so the query node receives the earlier WITH list or
		// null.
		node.Name.WithClause = withClause;

		// A trailing FOR must be READ ONLY or UPDATE; any other token after it fails.
		if (this.GetLookAheadTokenKind() == TokenId.For) {
			this.Advance();

			switch (this.GetLookAheadTokenKind()) {
				case TokenId.Read: {
					this.Advance();
					if (!this.TryConsumeToken(TokenId.Only)) return false;
					node.SetReadOnly(true);
					break;
				}

				case TokenId.Update: {
					this.Advance();
					node.SetScrollable(true);

					// UPDATE OF needs at least one reference, and each comma-separated reference
					// is added to Items.
					if (this.GetLookAheadTokenKind() == TokenId.Of) {
						this.Advance();
						SimpleName column;

						if (!this.ParseIdentifier(out column)) return false;
						node.Items.Add(column);

						while (this.GetLookAheadTokenKind() == TokenId.Comma) {
							this.Advance();
							SimpleName column2;

							if (!this.ParseIdentifier(out column2)) return false;
							node.Items.Add(column2);
						}
					}

					break;
				}

				default: {
					return false;
				}
			}
		}

		node.EndOffset = this.Token.EndOffset;
		return true;
	}

    // ported from AlterStatementParser3 (AlterStatementParser3.CreateSecurity.cs)
	/// <summary>
	/// Skips the leading token, then reads two multipart names joined by FOR. For example, "x a.b
	/// FOR c.d.e" stores a.b as SynonymName and c.d.e as TargetName.
	/// </summary>
	private bool ParseNameAssignment(out CreateSynonymStatement node) {
		node = new CreateSynonymStatement(this.LookAheadToken.TextRange);
		this.Advance();

		FullyQualifiedNameNode synonymName;
		if (!this.ParseMultiPartIdentifier(out synonymName)) return false;
		node.SynonymName = synonymName;

		if (!this.TryConsumeToken(TokenId.For)) return false;

		FullyQualifiedNameNode targetName;
		if (!this.ParseMultiPartIdentifier(out targetName)) return false;
		node.TargetName = targetName;

		node.EndOffset = this.Token.EndOffset;
		return true;
	}

    // ported from AlterStatementParser3 (AlterStatementParser3.CreateSecurity.cs)
	/// <summary>
	/// Every option is a keyword, then "=", then a value. The option type is set before "=" is
	/// checked, so a node from a failed parse still carries its type.
	/// </summary>
	private bool ParseUserOption(out CreateUserNode node) {
		node = new CreateUserNode(this.LookAheadToken.TextRange);

		switch (this.GetLookAheadTokenKind()) {
			case TokenId.Default_Schema: {
				this.Advance();
				node.SetCreateUserOptionType(CreateUserOptionType.DefaultSchema);
				if (!this.TryConsumeToken(TokenId.Equality)) return false;
				SimpleName schema;

				if (!this.ParseIdentifier(out schema)) return false;
				node.Principal = schema;
				break;
			}

			case TokenId.Default_Language: {
				this.Advance();
				node.SetCreateUserOptionType(CreateUserOptionType.DefaultLanguage);
				if (!this.TryConsumeToken(TokenId.Equality)) return false;

				// LCID and NONE consume only their own token and store no value node; any other
				// identifier becomes the language name in Password, tagged as LanguageType.Name.
				switch (this.GetLookAheadTokenKind()) {
					case TokenId.Lcid: {
						this.Advance();
						node.SetLanguageType(LanguageType.Lcid);
						break;
					}

					case TokenId.None: {
						this.Advance();
						node.SetLanguageType(LanguageType.None);
						break;
					}

					default: {
						// A non-identifier here fails before ParseIdentifier2 is called, so the
						// stream is not moved.
						if (!this.AheadIsIdentifier()) return false;
						SimpleName language;

						if (!this.ParseIdentifier(out language)) return false;
						node.Password = language;
						node.SetLanguageType(LanguageType.Name);
						break;
					}
				}

				break;
			}

			// SID takes a text literal, stored in DefaultLanguage.
			case TokenId.Sid: {
				this.Advance();
				node.SetCreateUserOptionType(CreateUserOptionType.Sid);
				if (!this.TryConsumeToken(TokenId.Equality)) return false;
				NamedNode3 sid;

				if (!this.ParseLiteral(out sid)) return false;
				node.DefaultLanguage = sid;
				break;
			}

			// The on/off value is parsed by ParseOnOffOption and kept in Options.
			case TokenId.Allow_Encrypted_Value_Modifications: {
				this.Advance();
				node.SetCreateUserOptionType(CreateUserOptionType.AllowEncryptedValueModifications);
				if (!this.TryConsumeToken(TokenId.Equality)) return false;
				OnOffOptionNode onOff;

				if (!this.ParseOnOffOption(out onOff)) return false;
				node.Options = onOff;
				break;
			}

			// PASSWORD takes a quoted string literal, stored in Role.
			case TokenId.Password: {
				this.Advance();
				node.SetCreateUserOptionType(CreateUserOptionType.Password);
				if (!this.TryConsumeToken(TokenId.Equality)) return false;
				QuotedStringLiteral password;

				if (!this.ParseStringLiteralOperand(out password)) return false;
				node.Role = password;
				break;
			}

			// An unrecognized option keyword fails without consuming anything.
			default: {
				return false;
			}
		}

		node.EndOffset = this.Token.EndOffset;
		return true;
	}

    // ported from AlterStatementParser3 (ParseExec.Sql.cs); the set and literal reader are this class's
    /// <summary>
    /// EXEC | EXECUTE AS CALLER | SELF | OWNER | 'principal' (a module's or trigger's option). Only
    /// the literal case fills Principal, with type LiteralName.
    /// </summary>
    private bool ParseExecuteAsClause(out ExecuteAsClause result)
    {
        result = new ExecuteAsClause(LookAheadToken.TextRange);
        if (ExecuteKeywordTokens[(int)LookAheadToken.Id] == 0)
            return false;
        Advance();
        if (!TryConsumeToken(TokenId.As)) return false;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Caller: Advance(); result.SetExecuteAsType(ExecuteAsType.Caller); break;
            case TokenId.Self: Advance(); result.SetExecuteAsType(ExecuteAsType.Self); break;
            case TokenId.Owner: Advance(); result.SetExecuteAsType(ExecuteAsType.Owner); break;
            case TokenId.StringLiteral:
                if (!ParseStringLiteralOperand(out var principal)) return false;
                result.Principal = principal;
                result.SetExecuteAsType(ExecuteAsType.LiteralName);
                break;
            default: return false;
        }
        result.EndOffset = Token.EndOffset;
        return true;
    }
}
