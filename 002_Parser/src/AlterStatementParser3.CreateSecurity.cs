/*
 * Recursive-descent routines that each build one syntax-tree node from the token stream. Each node
 * starts at the current lookahead token's range, and clauses are read by peeking with
 * GetLookAheadTokenKind and consuming with Advance or TryConsumeToken. On success each routine
 * sets EndOffset from the last consumed token. Each returns false at the first unexpected token,
 * leaving the out node partly filled and the stream where it stopped. Comma lists share one
 * pattern: one required item, then more while a comma follows; several routines also test
 * membership in tables indexed by token id, where a nonzero entry admits the token.
 */
using Parser.TSQL.Base;
using System;

internal sealed partial class AlterStatementParser3 : TSqlSemanticLookahead {
	/// <summary>
	/// Takes the audit name as the first token, with no leading keyword skipped, then requires TO
	/// and a target. The WITH options and the WHERE predicate may follow, but only in that order,
	/// so a WHERE placed before WITH leaves the WITH unread.
	/// </summary>
	private bool ParseCreateServerAudit(out CreateServerAuditStatement node) {
		node           = new CreateServerAuditStatement(this.LookAheadToken.TextRange);
		SimpleName name;

		if (!this.ParseIdentifier2(out name)) return false;
		node.Name = name;

		// TO is mandatory; without it the statement fails before any target is inspected.
		if (!this.TryConsumeToken(TokenId.To)) return false;

		switch (this.GetLookAheadTokenKind()) {
			// A FILE target needs a parenthesized list with at least one file option, so "FILE ()"
			// fails; "FILE (a, b)" adds two entries to Filters.
			case TokenId.File: {
				this.Advance();
				node.SetAuditType(CreateServerAuditType.ToFile);

				if (!this.TryConsumeToken(TokenId.OpenParen)) return false;

				AlterServerAuditFileOption item;
				if (!this.ParseAlterServerAuditFileOption(out item)) return false;
				node.Filters.Add(item);

				while (this.GetLookAheadTokenKind() == TokenId.Comma) {
					this.Advance();
					AlterServerAuditFileOption item2;

					if (!this.ParseAlterServerAuditFileOption(out item2)) return false;
					node.Filters.Add(item2);
				}

				if (!this.TryConsumeToken(TokenId.CloseParen)) return false;
				break;
			}

			// The remaining targets take no arguments; consuming the keyword and recording the
			// audit type is the whole clause.
			case TokenId.Application_Log: {
				this.Advance();
				node.SetAuditType(CreateServerAuditType.ToApplicationLog);
				break;
			}

			case TokenId.Security_Log: {
				this.Advance();
				node.SetAuditType(CreateServerAuditType.ToSecurityLog);
				break;
			}

			case TokenId.Url: {
				this.Advance();
				node.SetAuditType(CreateServerAuditType.ToUrl);
				break;
			}

			case TokenId.External_Monitor: {
				this.Advance();
				node.SetAuditType(CreateServerAuditType.ExternalMonitor);
				break;
			}

			// Any other token after TO fails the statement, so a target is never left unset on
			// success.
			default: {
				return false;
			}
		}

		// Once WITH is seen, the parentheses and at least one option are required; WITH alone or
		// "WITH ()" returns false.
		if (this.GetLookAheadTokenKind() == TokenId.With) {
			this.Advance();
			if (!this.TryConsumeToken(TokenId.OpenParen)) return false;
			AuditOptionClause item;

			if (!this.ParseAuditOption(out item)) return false;
			node.Options.Add(item);

			while (this.GetLookAheadTokenKind() == TokenId.Comma) {
				this.Advance();
				AuditOptionClause item2;

				if (!this.ParseAuditOption(out item2)) return false;
				node.Options.Add(item2);
			}

			if (!this.TryConsumeToken(TokenId.CloseParen)) return false;
		}

		// The predicate is parsed as a boolean expression and kept in Target.
		if (this.GetLookAheadTokenKind() == TokenId.Where) {
			this.Advance();
			SqlExpression predicate;

			if (!this.ParseBooleanExpression(out predicate)) return false;
			node.Target = predicate;
		}

		// Taking the end from the last consumed token makes the node span whichever optional
		// clause came last, or the target when none did.
		node.EndOffset = this.Token.EndOffset;
		return true;
	}




	/// <summary>
	/// Skips the current token whatever it is, then requires an identifier wrapped in parentheses,
	/// stored as Operand.
	/// </summary>
	private bool ParseParenthesizedName(out SingleChildNode3 node) {
		node = new SingleChildNode3(this.LookAheadToken.TextRange);
		this.Advance();

		if (!this.TryConsumeToken(TokenId.OpenParen)) return false;

		SimpleName name;
		if (!this.ParseIdentifier2(out name)) return false;
		node.Operand = name;

		if (!this.TryConsumeToken(TokenId.CloseParen)) return false;

		node.EndOffset = this.Token.EndOffset;
		return true;
	}




	/// <summary>
	/// Skips the leading token and reads a required name; an optional AUTHORIZATION owner fills
	/// RightExpression, which stays unset otherwise.
	/// </summary>
	private bool ParseCreateServerRole(out PairedExpressionNode node) {
		node = new PairedExpressionNode(this.LookAheadToken.TextRange);
		this.Advance();

		SimpleName name;
		if (!this.ParseIdentifier2(out name)) return false;
		node.LeftExpression = name;

		if (this.GetLookAheadTokenKind() == TokenId.Authorization) {
			this.Advance();
			SimpleName owner;

			if (!this.ParseIdentifier2(out owner)) return false;
			node.RightExpression = owner;
		}

		node.EndOffset = this.Token.EndOffset;
		return true;
	}




	/// <summary>
	/// After the leading token the name may be an identifier or a temp-variable token; anything
	/// else fails at once.
	/// </summary>
	private bool ParseCreateStatistics(out TableDefinitionStatement2 node) {
		node = new TableDefinitionStatement2(this.LookAheadToken.TextRange);
		this.Advance();

		if (this.AheadIsIdentifier()) {
			SimpleName name;
			if (!this.ParseIdentifier2(out name)) return false;
			node.TableName = name;
		}
		else if (this.GetLookAheadTokenKind() == TokenId.TempVar) {
			SimpleName tempName;
			if (!this.ParseTempVariable(out tempName)) return false;
			node.TableName = tempName;
		}
		else {
			return false;
		}

		// ON and a multipart table name are mandatory, and the name is stored in TableOptions.
		if (!this.TryConsumeToken(TokenId.On)) return false;

		FullyQualifiedNameNode tableName;
		if (!this.ParseMultipartName(out tableName)) return false;
		node.TableOptions = tableName;

		// The column list needs at least one identifier; "(a, b, c)" adds three entries to
		// Columns.
		if (!this.TryConsumeToken(TokenId.OpenParen)) return false;

		SimpleName column;
		if (!this.ParseIdentifier2(out column)) return false;
		node.Columns.Add(column);

		while (this.GetLookAheadTokenKind() == TokenId.Comma) {
			this.Advance();
			SimpleName column2;

			if (!this.ParseIdentifier2(out column2)) return false;
			node.Columns.Add(column2);
		}

		if (!this.TryConsumeToken(TokenId.CloseParen)) return false;

		// The WHERE keyword is left unconsumed here and the whole clause is read by
		// ParseWhereClause.
		if (this.GetLookAheadTokenKind() == TokenId.Where) {
			WhereClause2 where;
			if (!this.ParseWhereClause(out where)) return false;
			node.TableComment = where;
		}

		if (this.GetLookAheadTokenKind() == TokenId.With) {
			this.Advance();
			StatisticsNode option;

			if (!this.ParseStatisticsOption(out option)) return false;
			node.Indexes.Add(option);

			// Further options are read while the lookahead appears in StatisticsOptionTokens. A
			// comma is skipped only when it is the lookahead, so options may follow one another
			// with or without commas, and the table alone decides when the list ends.
			while (StatisticsOptionTokens[(int)this.LookAheadToken.Id] != 0) {
				if (this.GetLookAheadTokenKind() == TokenId.Comma) {
					this.Advance();
				}

				StatisticsNode option2;
				if (!this.ParseStatisticsOption(out option2)) return false;
				node.Indexes.Add(option2);
			}
		}

		node.EndOffset = this.Token.EndOffset;
		return true;
	}




	/// <summary>
	/// Skips the leading token, then requires KEY and a name that is either an identifier or a temp
	/// variable. Optional AUTHORIZATION and FROM PROVIDER clauses fill ElseResult and Tail, and
	/// WITH is mandatory.
	/// </summary>
	private bool ParseCreateSymmetricKey(out CaseStatement node) {
		node = new CaseStatement(this.LookAheadToken.TextRange);
		this.Advance();

		if (!this.TryConsumeToken(TokenId.Key)) return false;

		if (this.AheadIsIdentifier()) {
			SimpleName name;
			if (!this.ParseIdentifier2(out name)) return false;
			node.Subject = name;
		}
		else if (this.GetLookAheadTokenKind() == TokenId.TempVar) {
			SimpleName tempName;
			if (!this.ParseTempVariable(out tempName)) return false;
			node.Subject = tempName;
		}
		else {
			return false;
		}

		if (this.GetLookAheadTokenKind() == TokenId.Authorization) {
			this.Advance();
			SimpleName owner;

			if (!this.ParseIdentifier2(out owner)) return false;
			node.ElseResult = owner;
		}

		if (this.GetLookAheadTokenKind() == TokenId.From) {
			this.Advance();
			// FROM must be followed by PROVIDER before the provider name is read.
			if (!this.TryConsumeToken(TokenId.Provider)) return false;
			SimpleName provider;

			if (!this.ParseIdentifier2(out provider)) return false;
			node.Tail = provider;
		}

		if (!this.TryConsumeToken(TokenId.With)) return false;

		// The key options are only read when the token after WITH is in KeyOptionTokens; otherwise
		// the statement ends successfully right after WITH.
		if (KeyOptionTokens[(int)this.LookAheadToken.Id] != 0) {
			SymmetricKeyStatement option;
			if (!this.ParseSymmetricKeyOption(out option)) return false;
			node.WhenClauses.Add(option);

			while (this.GetLookAheadTokenKind() == TokenId.Comma) {
				this.Advance();
				SymmetricKeyStatement option2;

				if (!this.ParseSymmetricKeyOption(out option2)) return false;
				node.WhenClauses.Add(option2);
			}

			// ENCRYPTION BY is only looked for after at least one key option, and it needs at
			// least one mechanism, each added to Branches.
			if (this.GetLookAheadTokenKind() == TokenId.Encryption) {
				this.Advance();
				if (!this.TryConsumeToken(TokenId.By)) return false;
				EncryptionMechanismNode mechanism;

				if (!this.ParseEncryptingMechanism(out mechanism)) return false;
				node.Branches.Add(mechanism);

				while (this.GetLookAheadTokenKind() == TokenId.Comma) {
					this.Advance();
					EncryptionMechanismNode mechanism2;

					if (!this.ParseEncryptingMechanism(out mechanism2)) return false;
					node.Branches.Add(mechanism2);
				}
			}
		}

		node.EndOffset = this.Token.EndOffset;
		return true;
	}




	/// <summary>
	/// Skips the leading token, then reads two multipart names joined by FOR. For example, "x a.b
	/// FOR c.d.e" stores a.b as SynonymName and c.d.e as TargetName.
	/// </summary>
	private bool ParseCreateSynonym(out CreateSynonymStatement node) {
		node = new CreateSynonymStatement(this.LookAheadToken.TextRange);
		this.Advance();

		FullyQualifiedNameNode synonymName;
		if (!this.ParseMultipartName(out synonymName)) return false;
		node.SynonymName = synonymName;

		if (!this.TryConsumeToken(TokenId.For)) return false;

		FullyQualifiedNameNode targetName;
		if (!this.ParseMultipartName(out targetName)) return false;
		node.TargetName = targetName;

		node.EndOffset = this.Token.EndOffset;
		return true;
	}




	/// <summary>
	/// The tests run in a fixed order: INDEX, constraint tokens, the special suffix, PERIOD, and
	/// finally identifiers. A token that passes an earlier test is never read as a column name.
	/// Each kind lands in a different property and is tagged through SetItemType.
	/// </summary>
	private bool ParseTableElement(out TableColumnDefinition node) {
		node = new TableColumnDefinition(this.LookAheadToken.TextRange);

		if (this.GetLookAheadTokenKind() == TokenId.Index) {
			TableIndexDefinition index;
			if (!this.ParseTableIndex(out index)) return false;
			node.Name = index;
			node.SetItemType(TableItemType.Index);
		}
		else if (TableConstraintTokens[(int)this.LookAheadToken.Id] != 0) {
			ProcedureStatement constraint;
			if (!this.ParseTableConstraint(out constraint)) return false;
			node.Options = constraint;
			node.SetItemType(TableItemType.Constraint);
		}
		else if (this.AheadIsSpecialSuffix()) {
			UnaryWrapperNode columnSet;
			if (!this.ParseColumnSet(out columnSet)) return false;
			node.ColumnName = columnSet;
			node.SetItemType(TableItemType.ColumnSet);
		}
		else if (this.GetLookAheadTokenKind() == TokenId.Period) {
			PairNode10 period;
			if (!this.ParsePeriodForSystemTime(out period)) return false;
			node.ColumnType = period;
			node.SetItemType(TableItemType.PeriodForSystemTime);
		}
		else if (this.AheadIsIdentifier()) {
			ColumnDefinitionNode2 column;
			if (!this.ParseColumnDefinition(out column)) return false;
			node.DefaultValue = column;
			node.SetItemType(TableItemType.ColumnDefinition);
		}
		else {
			return false;
		}

		node.EndOffset = this.Token.EndOffset;
		return true;
	}




	/// <summary>
	/// A narrower form of ParseTableElement that accepts only an index or a constraint and fails on
	/// columns, column sets and periods.
	/// </summary>
	private bool ParseTableIndexOrConstraint(out TableColumnDefinition node) {
		node = new TableColumnDefinition(this.LookAheadToken.TextRange);

		if (this.GetLookAheadTokenKind() == TokenId.Index) {
			TableIndexDefinition index;
			if (!this.ParseTableIndex(out index)) return false;
			node.Name = index;
			node.SetItemType(TableItemType.Index);
		}
		else if (TableConstraintTokens[(int)this.LookAheadToken.Id] != 0) {
			ProcedureStatement constraint;
			if (!this.ParseTableConstraint(out constraint)) return false;
			node.Options = constraint;
			node.SetItemType(TableItemType.Constraint);
		}
		else {
			return false;
		}

		node.EndOffset = this.Token.EndOffset;
		return true;
	}




	/// <summary>
	/// Skips the leading token and reads the user name. The source clause is entered only when the
	/// lookahead is in UserSourceTokens or is an identifier, so a bare name or a name followed
	/// directly by WITH is accepted.
	/// </summary>
	private bool ParseCreateUser(out CreateUserTypeStatement node) {
		node = new CreateUserTypeStatement(this.LookAheadToken.TextRange);
		this.Advance();

		SimpleName name;
		if (!this.ParseIdentifier2(out name)) return false;
		node.Name = name;

		if (UserSourceTokens[(int)this.LookAheadToken.Id] != 0 || this.AheadIsIdentifier()) {
			TokenId kind = this.GetLookAheadTokenKind();
			bool isForOrFrom = kind == TokenId.For || kind == TokenId.From;

			if (isForOrFrom) {
				// A FOR or FROM token must also appear in ForOrFromTokens, otherwise the statement
				// fails.
				if (ForOrFromTokens[(int)this.LookAheadToken.Id] == 0) return false;
				this.Advance();

				// CERTIFICATE, ASYMMETRIC KEY and LOGIN each record a kind and then need a name,
				// stored in DefaultValue. A token that passes LoginSourceTokens but matches none
				// of the three fails in the default branch.
				if (LoginSourceTokens[(int)this.LookAheadToken.Id] != 0) {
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
					if (!this.ParseIdentifier2(out source)) return false;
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
				if (!this.ParseIdentifier2(out principal)) return false;
				node.CheckValue = principal;
				node.SetUserTypeKind(CreateUserType.WindowsPrincipal);

				// The kind is read again because parsing the principal has moved the lookahead.
				kind = this.GetLookAheadTokenKind();
				isForOrFrom = kind == TokenId.For || kind == TokenId.From;

				if (isForOrFrom) {
					if (ForOrFromTokens[(int)this.LookAheadToken.Id] == 0) return false;
					this.Advance();

					if (!this.TryConsumeToken(TokenId.Login)) return false;

					SimpleName login;
					if (!this.ParseIdentifier2(out login)) return false;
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

				if (!this.ParseIdentifier2(out schema)) return false;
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

						if (!this.ParseIdentifier2(out language)) return false;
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

				if (!this.ParseTextLiteral(out sid)) return false;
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

				if (!this.ParseStringLiteral(out password)) return false;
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




	/// <summary>
	/// Skips the leading token, then reads a parenthesized, comma-separated list of at least one
	/// ParseGroupingOperands result into Names.
	/// </summary>
	private bool ParseColumnList(out ColumnList3 node) {
		node = new ColumnList3(this.LookAheadToken.TextRange);
		this.Advance();

		if (!this.TryConsumeToken(TokenId.OpenParen)) return false;

		ColumnReference item;
		if (!this.ParseGroupingOperands(out item)) return false;
		node.Names.Add(item);

		while (this.GetLookAheadTokenKind() == TokenId.Comma) {
			this.Advance();
			ColumnReference item2;

			if (!this.ParseGroupingOperands(out item2)) return false;
			node.Names.Add(item2);
		}

		if (!this.TryConsumeToken(TokenId.CloseParen)) return false;

		node.EndOffset = this.Token.EndOffset;
		return true;
	}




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

		// The loop stops at the first token not in CursorOptionTokens. A token in the table that
		// matches no case below fails the whole statement.
		while (CursorOptionTokens[(int)this.LookAheadToken.Id] != 0) {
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
		if (this.GetLookAheadTokenKind() == TokenId.With && !this.ParseWithXmlNamespacesClause(out withClause)) return false;

		SelectStatement query;
		if (!this.ParseQueryExpressionWithOption(out query)) return false;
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

						if (!this.ParseVariableReference(out column)) return false;
						node.Items.Add(column);

						while (this.GetLookAheadTokenKind() == TokenId.Comma) {
							this.Advance();
							SimpleName column2;

							if (!this.ParseVariableReference(out column2)) return false;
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




	/// <summary>
	/// DIRECTORY_NAME stores a quoted string in OptionValue. For NON_TRANSACTED_ACCESS, OFF,
	/// READ_ONLY or FULL is consumed but no value node is stored, so only the option type is
	/// recorded.
	/// </summary>
	private bool ParseDatabaseFilestreamOption(out FilestreamOptionNode node) {
		node = new FilestreamOptionNode(this.LookAheadToken.TextRange);

		switch (this.GetLookAheadTokenKind()) {
			case TokenId.Directory_Name: {
				this.Advance();
				node.SetOptionType(DatabaseFilestreamOptionType.DirectoryName);
				if (!this.TryConsumeToken(TokenId.Equality)) return false;
				QuotedStringLiteral value;

				if (!this.ParseStringLiteral(out value)) return false;
				node.OptionValue = value;
				break;
			}

			case TokenId.Non_Transacted_Access: {
				this.Advance();
				node.SetOptionType(DatabaseFilestreamOptionType.NonTransactedAccess);
				if (!this.TryConsumeToken(TokenId.Equality)) return false;

				switch (this.GetLookAheadTokenKind()) {
					case TokenId.Off:
					case TokenId.Read_Only:
					case TokenId.Full: {
						this.Advance();
						break;
					}

					default: {
						return false;
					}
				}

				break;
			}

			default: {
				return false;
			}
		}

		node.EndOffset = this.Token.EndOffset;
		return true;
	}




	/// <summary>
	/// CERTIFICATE requires a name, kept as Inner. WINDOWS may be followed by one extra token from
	/// WindowsSuffixTokens, which is consumed without being stored.
	/// </summary>
	private bool ParseEncryptionSource(out WrapperNode9 node) {
		node = new WrapperNode9(this.LookAheadToken.TextRange);

		switch (this.GetLookAheadTokenKind()) {
			case TokenId.Certificate: {
				this.Advance();
				SimpleName certificate;

				if (!this.ParseIdentifier2(out certificate)) return false;
				node.Inner = certificate;
				break;
			}

			case TokenId.Windows: {
				this.Advance();

				if (WindowsSuffixTokens[(int)this.LookAheadToken.Id] != 0) {
					this.Advance();
				}

				break;
			}

			default: {
				return false;
			}
		}

		node.EndOffset = this.Token.EndOffset;
		return true;
	}




	/// <summary>
	/// FILTER_COLUMN stores a column name in StartNode. RETENTION_PERIOD takes an integer with a
	/// unit or INFINITE; for example, "RETENTION_PERIOD = 6 MONTHS" stores 6 in EndNode with unit
	/// Months.
	/// </summary>
	private bool ParseTemporalRetentionOption(out TemporalPeriodNode node) {
		node = new TemporalPeriodNode(this.LookAheadToken.TextRange);

		switch (this.GetLookAheadTokenKind()) {
			case TokenId.Filter_Column: {
				this.Advance();
				if (!this.TryConsumeToken(TokenId.Equality)) return false;
				SimpleName column;

				if (!this.ParseIdentifier2(out column)) return false;
				node.StartNode = column;
				break;
			}

			case TokenId.Retention_Period: {
				this.Advance();
				if (!this.TryConsumeToken(TokenId.Equality)) return false;

				switch (this.GetLookAheadTokenKind()) {
					// An integer must be followed by one of the listed units; a bare number fails.
					case TokenId.IntegerLiteral: {
						NumericLiteral period;
						if (!this.ParseTokenValue(out period)) return false;
						node.EndNode = period;

						switch (this.GetLookAheadTokenKind()) {
							case TokenId.Day: {
								this.Advance();
								node.SetPeriodUnit(PeriodUnit.Day);
								break;
							}

							case TokenId.Days: {
								this.Advance();
								node.SetPeriodUnit(PeriodUnit.Days);
								break;
							}

							case TokenId.Week: {
								this.Advance();
								node.SetPeriodUnit(PeriodUnit.Week);
								break;
							}

							case TokenId.Weeks: {
								this.Advance();
								node.SetPeriodUnit(PeriodUnit.Weeks);
								break;
							}

							case TokenId.Month: {
								this.Advance();
								node.SetPeriodUnit(PeriodUnit.Month);
								break;
							}

							case TokenId.Months: {
								this.Advance();
								node.SetPeriodUnit(PeriodUnit.Months);
								break;
							}

							case TokenId.Year: {
								this.Advance();
								node.SetPeriodUnit(PeriodUnit.Year);
								break;
							}

							case TokenId.Years: {
								this.Advance();
								node.SetPeriodUnit(PeriodUnit.Years);
								break;
							}

							default: {
								return false;
							}
						}

						break;
					}

					// INFINITE is consumed with no EndNode and no unit set.
					case TokenId.Infinite: {
						this.Advance();
						break;
					}

					default: {
						return false;
					}
				}

				break;
			}

			default: {
				return false;
			}
		}

		node.EndOffset = this.Token.EndOffset;
		return true;
	}
}
