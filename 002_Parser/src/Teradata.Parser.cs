/*
 * Recursive-descent routines that turn the token stream into syntax nodes for table constraints
 * and table items, column definitions, index and storage clauses, trigger references, assignments
 * and window specifications. Each routine first builds its node at the lookahead token's text
 * range. It then consumes tokens with Advance or ExpectToken while filling the node's fields and
 * lists, sets EndOffset from Token (the last consumed token), and returns true. On any mismatch it
 * returns false at once, leaving the partly filled node in the out parameter and the cursor where
 * it stopped. The routines share only the parser's token cursor and call one another, for example
 * ParseTableItem into ParseTableConstraint and ParseWindowSpec into ParseSortItem and
 * ParseFrameBound.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
	/// <summary>
	/// Reads an optional CONSTRAINT name, optional temporal modifier tokens, then exactly one body:
	/// PRIMARY KEY or UNIQUE with a column list, CHECK with a parenthesized expression, or a
	/// FOREIGN KEY reference. For example, "CONSTRAINT pk PRIMARY KEY (a, b)" yields ConstraintName
	/// pk, type PrimaryKey and KeyColumns [a, b].
	/// </summary>
	private bool ParseTableConstraint(out TableConstraintNode3? constraint) {
		TokenId kind;
		Token token = LookAheadToken;
		// The node is created before CONSTRAINT is consumed, so its range starts at that keyword
		// when present.
		constraint = new TableConstraintNode3(token.TextRange);
		if (PeekTokenKind() == TokenId.Constraint) {
			Advance();
			// The name is read only when an identifier follows, so "CONSTRAINT UNIQUE (a)" leaves
			// ConstraintName null and still parses.
			if (IsCurrentToken(TokenId.Identifier) || IsCurrentToken(TokenId.QuotedIdentifier)) {
				if (!ParseObjectName(out IdentifierNode? name)) return false;
				constraint.ConstraintName = name;
			}
		}
		// Each lookup table can consume at most one token when its entry for the lookahead is
		// nonzero, and they are tried in this order.
		if (IsTemporalModifier()) {
			if (GetParseTable61()[LookAheadToken.Id] != 0)
				Advance();
			if (GetParseTable95()[LookAheadToken.Id] != 0)
				Advance();
		}
		kind = PeekTokenKind();
		if (kind == TokenId.Primary || kind == TokenId.Unique) {
			switch (PeekTokenKind()) {
				case TokenId.Primary: {
					Advance();
					// PRIMARY must be followed by KEY, while UNIQUE stands alone.
					if (!ExpectToken(TokenId.Key)) return false;
					constraint.SetConstraintType(TableConstraintType.PrimaryKey);
					break;
				}
				case TokenId.Unique: {
					Advance();
					constraint.SetConstraintType(TableConstraintType.Unique);
					break;
				}
				default: return false;
			}
			// The list needs at least one column, so "UNIQUE ()" fails inside ParseObjectName.
			if (!ExpectToken(TokenId.OpenParen)) return false;
			if (!ParseObjectName(out IdentifierNode? column)) return false;
			constraint.KeyColumns.Add(column!);
			while (PeekTokenKind() == TokenId.Comma) {
				Advance();
				if (!ParseObjectName(out IdentifierNode? nextColumn)) return false;
				constraint.KeyColumns.Add(nextColumn!);
			}
			if (!ExpectToken(TokenId.CloseParen)) return false;
		} else {
			kind = PeekTokenKind();
			switch (kind) {
				case TokenId.Check: {
					Advance();
					constraint.SetConstraintType(TableConstraintType.Check);
					if (!ExpectToken(TokenId.OpenParen)) return false;
					if (!ParseOrExpression(out Expression? checkExpression)) return false;
					constraint.CheckExpression = checkExpression;
					if (!ExpectToken(TokenId.CloseParen)) return false;
					break;
				}
				// FOREIGN is not consumed here; ParseForeignKeyReference starts reading at that
				// keyword itself.
				case TokenId.Foreign: {
					if (!ParseForeignKeyReference(out ChildListNode? foreignKey)) return false;
					constraint.ForeignKey = foreignKey;
					constraint.SetConstraintType(TableConstraintType.ForeignKey);
					break;
				}
				// Any other token fails, so a CONSTRAINT name with no body after it makes the
				// whole constraint return false.
				default: return false;
			}
		}
		// Token is the last consumed token, so the range ends at the closing parenthesis or the
		// end of the check expression.
		constraint.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Parses one entry of a table element list and tags it with a TableItemType. An entry can be a
	/// table constraint, a NORMALIZE clause, a ROW(...) column group, a single column definition, a
	/// PERIOD clause, or a bare parenthesized column group. The branches are tested in order and
	/// the first one that matches wins, so a token that fits several tests goes to the earliest
	/// branch.
	/// </summary>
	private bool ParseTableItem(out ColumnReference2? item) {
		item = new ColumnReference2(LookAheadToken.TextRange);
		{
			TokenId kind;
			if (IsTableConstraintStart()) {
				if (!ParseTableConstraint(out TableConstraintNode3? constraint)) return false;
				item.Constraint = constraint;
				item.SetItemType(TableItemType.TableConstraint);
			} else if (IsCurrentToken(TokenId.Normalize)) {
				if (!ParseNormalizeClause(out NormalizeClauseNode? normalize)) return false;
				item.DefaultValue = normalize;
				item.SetItemType(TableItemType.Normalization);
			} else if (IsCurrentTokenPair(TokenId.Row, TokenId.OpenParen)) {
				Advance();
				// HasIdentity marks the ROW form; the bare parenthesized group below reads the
				// same way but leaves this flag unset.
				item.SetHasIdentity(true);
				if (!ExpectToken(TokenId.OpenParen)) return false;
				if (!TryParseTargetClause(out ColumnDefinitionNode3? rowColumn)) return false;
				item.Columns.Add(rowColumn!);
				while (PeekTokenKind() == TokenId.Comma) {
					Advance();
					if (!TryParseTargetClause(out ColumnDefinitionNode3? nextRowColumn)) return false;
					item.Columns.Add(nextRowColumn!);
				}
				if (!ExpectToken(TokenId.CloseParen)) return false;
				// Column options repeat while the lookahead can start one. CONSTRAINT, UNIQUE,
				// PRIMARY, CHECK and REFERENCES count only when IsConstraintDefinitionStart is
				// false, and AS counts only together with IsTemporalAsClause. Each option goes
				// into Constraints, not Columns.
				while (GetParseTable34()[LookAheadToken.Id] != 0
					|| (!IsConstraintDefinitionStart() && (IsCurrentToken(TokenId.Constraint) || IsCurrentToken(TokenId.Unique) || IsCurrentToken(TokenId.Primary) || IsCurrentToken(TokenId.Check) || IsCurrentToken(TokenId.References)))
					|| (IsCurrentToken(TokenId.As) && IsTemporalAsClause())
					|| IsCurrentToken(TokenId.Null)
					|| IsCurrentTokenPair(TokenId.Not, TokenId.Null)
					|| IsCurrentTokenPair(TokenId.Not, TokenId.Casespecific)
					|| IsCharacterLengthStart()
					|| IsFormatClauseStart()) {
					if (!ParseColumnOption(out ColumnDefinition3? rowOption)) return false;
					item.Constraints.Add(rowOption!);
				}
				item.SetItemType(TableItemType.Column);
			} else if (GetParseTable46()[LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.UnicodeIdentifier) || IsPlainColumnName()) {
				if (!TryParseTargetClause(out ColumnDefinitionNode3? column)) return false;
				item.Column = column;
				item.SetItemType(TableItemType.Column);
			} else {
				kind = PeekTokenKind();
				switch (kind) {
					case TokenId.Normalize: {
						if (!ParseNormalizeClause(out NormalizeClauseNode? normalizeClause)) return false;
						item.DefaultValue = normalizeClause;
						item.SetItemType(TableItemType.Normalization);
						break;
					}
					// A PERIOD clause is read by ParseRangeClause, and its result is stored in the
					// Identity field.
					case TokenId.Period: {
						if (!ParseRangeClause(out RangeExpression? period)) return false;
						item.Identity = period;
						item.SetItemType(TableItemType.Period);
						break;
					}
					default: {
						// Constraint starts that the first test did not catch are tried here
						// through table 38 or a temporal modifier.
						if (GetParseTable38()[LookAheadToken.Id] != 0 || IsTemporalModifier()) {
							if (!ParseTableConstraint(out TableConstraintNode3? tableConstraint)) return false;
							item.Constraint = tableConstraint;
							item.SetItemType(TableItemType.TableConstraint);
							break;
						} else if (IsCurrentToken(TokenId.OpenParen)) {
							Advance();
							if (!TryParseTargetClause(out ColumnDefinitionNode3? listColumn)) return false;
							item.Columns.Add(listColumn!);
							while (PeekTokenKind() == TokenId.Comma) {
								Advance();
								if (!TryParseTargetClause(out ColumnDefinitionNode3? nextListColumn)) return false;
								item.Columns.Add(nextListColumn!);
							}
							if (!ExpectToken(TokenId.CloseParen)) return false;
							while (GetParseTable34()[LookAheadToken.Id] != 0
								|| (!IsConstraintDefinitionStart() && (IsCurrentToken(TokenId.Constraint) || IsCurrentToken(TokenId.Unique) || IsCurrentToken(TokenId.Primary) || IsCurrentToken(TokenId.Check) || IsCurrentToken(TokenId.References)))
								|| (IsCurrentToken(TokenId.As) && IsTemporalAsClause())
								|| IsCurrentToken(TokenId.Null)
								|| IsCurrentTokenPair(TokenId.Not, TokenId.Null)
								|| IsCurrentTokenPair(TokenId.Not, TokenId.Casespecific)
								|| IsCharacterLengthStart()
								|| IsFormatClauseStart()) {
								if (!ParseColumnOption(out ColumnDefinition3? listOption)) return false;
								item.Constraints.Add(listOption!);
							}
							item.SetItemType(TableItemType.Column);
							break;
						} else return false;
					}
				}
			}
			// This point is reached only by a branch that succeeded, and every such branch has
			// already set the item type.
			item.EndOffset = Token.EndOffset;
			return true;
		}
	}
	/// <summary>
	/// Reads a possibly qualified name and an optional alias given with or without AS. For example,
	/// "t AS x" and "t x" both set AliasValue to x. In "t SET ...", SET is not treated as an alias
	/// and stays for the caller, and VALUES is handled the same way.
	/// </summary>
	private bool ParseAliasedTable(out AliasDeclaration? alias) {
		alias = new AliasDeclaration(LookAheadToken.TextRange);
		if (!ParseObjectName(out QualifiedNameExpression? name)) return false;
		alias.AliasName = name;
		if (IsCurrentToken(TokenId.As) || (IsCurrentToken(TokenId.Identifier) && !IsCurrentToken(TokenId.Set) && !IsCurrentToken(TokenId.Values))) {
			if (PeekTokenKind() == TokenId.As) {
				Advance();
			}
			// Once AS is consumed, an alias name is required.
			if (!ParseObjectName(out IdentifierNode? value)) return false;
			alias.AliasValue = value;
		}
		alias.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads a name and an optional parenthesized body. The body is either a query, stored in
	/// Footer, or a comma-separated list of expressions, stored in Items. SetFlag records that
	/// parentheses were present, and an empty "()" is accepted. For example, "idx (a, b + 1)" gives
	/// two Items with the flag set, while a plain "idx" leaves the flag unset and Items empty.
	/// </summary>
	private bool ParseIndexDefinition(out ExpressionListNode9? definition) {
		definition = new ExpressionListNode9(LookAheadToken.TextRange);
		if (!ParseObjectName(out QualifiedNameExpression? name)) return false;
		definition.Header = name;
		if (IsCurrentToken(TokenId.OpenParen)) {
			Advance();
			definition.SetFlag(true);
			if (GetParseTable05()[LookAheadToken.Id] != 0 || IsSubqueryStart() || IsCurrentToken(TokenId.Select) || IsCurrentToken(TokenId.Sel) || IsCurrentToken(TokenId.With) || IsCurrentToken(TokenId.Case) || IsCurrentToken(TokenId.UnicodeIdentifier) || IsPlainColumnName() || IsSelectItemStart()) {
				// Query starts are checked before expression starts, so SELECT, SEL and WITH
				// always go to ParseSelectStatement.
				if (IsSubqueryStart() || IsCurrentToken(TokenId.Select) || IsCurrentToken(TokenId.Sel) || IsCurrentToken(TokenId.With)) {
					if (!ParseSelectStatement(out SubqueryExpression? subquery)) return false;
					definition.Footer = subquery;
				} else if (GetParseTable05()[LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.Case) || IsCurrentToken(TokenId.UnicodeIdentifier) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart()) {
					if (!ParseOrExpression(out Expression? expression)) return false;
					definition.Items.Add(expression!);
					while (PeekTokenKind() == TokenId.Comma) {
						Advance();
						if (!ParseOrExpression(out Expression? nextExpression)) return false;
						definition.Items.Add(nextExpression!);
					}
				} else return false;
			}
			if (!ExpectToken(TokenId.CloseParen)) return false;
		}
		definition.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads a table reference and then zero or more joins, looping while the lookahead has a
	/// nonzero entry in table 58.
	/// </summary>
	private bool ParseIndexSpec(out FromItem? item) {
		Token token = LookAheadToken;
		item = new FromItem(token.TextRange);
		if (!ParseTableReference(out TableReferenceNode2? source)) return false;
		item.Source = source;
		while (GetParseTable58()[LookAheadToken.Id] != 0) {
			if (!ParseJoinClause(out TableJoin? join)) return false;
			item.Joins.Add(join!);
		}
		item.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Advance skips the leading keyword without checking it, so callers must already have matched
	/// that keyword.
	/// </summary>
	private bool ParseRenameClause(out UnsupportedExpression2? clause) {
		clause = new UnsupportedExpression2(LookAheadToken.TextRange);
		Advance();
		if (!ParseNameToken(out StringLiteral2? name)) return false;
		clause.InnerExpression = name;
		clause.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Like ParseRenameClause, this skips the current keyword unchecked and then requires a name
	/// token, here stored in Name.
	/// </summary>
	private bool ParseAfterClause(out AfterTargetNode? clause) {
		clause = new AfterTargetNode(LookAheadToken.TextRange);
		Advance();
		if (!ParseNameToken(out StringLiteral2? name)) return false;
		clause.Name = name;
		clause.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads a name followed by a parenthesized, comma-separated list of at least one routine
	/// transform.
	/// </summary>
	private bool ParseInsertColumns(out ListHolderNode? holder) {
		holder = new ListHolderNode(LookAheadToken.TextRange);
		if (!ParseObjectName(out IdentifierNode? name)) return false;
		holder.Header = name;
		if (!ExpectToken(TokenId.OpenParen)) return false;
		if (!ParseRoutineTransform(out RoutineTransformNode? entry)) return false;
		holder.Entries.Add(entry!);
		while (PeekTokenKind() == TokenId.Comma) {
			Advance();
			if (!ParseRoutineTransform(out RoutineTransformNode? nextEntry)) return false;
			holder.Entries.Add(nextEntry!);
		}
		if (!ExpectToken(TokenId.CloseParen)) return false;
		holder.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads OLD, NEW or a name, then optional ROW or TABLE, optional AS, a required name, and an
	/// optional parenthesized list of names. For example, "OLD ROW AS o" sets the reference kind to
	/// Old, RowOrTable to Row, the inline flag to true and SecondItem to o.
	/// </summary>
	private bool ParseTriggerReference(out TriggerReferenceNode? reference) {
		TokenId kind;
		Token token = LookAheadToken;
		reference = new TriggerReferenceNode(token.TextRange);
		kind = PeekTokenKind();
		switch (kind) {
			case TokenId.Old: {
				Advance();
				reference.SetReferenceKind(TriggerRefKind.Old);
				break;
			}
			case TokenId.New: {
				Advance();
				reference.SetReferenceKind(TriggerRefKind.New);
				break;
			}
			default: {
				// This reads the same lookahead token as kind above, since nothing has been
				// consumed in this branch.
				TokenId current = PeekTokenKind();
				bool isName = current == TokenId.Identifier || current == TokenId.QuotedIdentifier;
				if (isName || IsCurrentToken(TokenId.UnicodeIdentifier) || IsPlainColumnName()) {
					if (!ParseObjectName(out IdentifierNode? firstItem)) return false;
					reference.FirstItem = firstItem;
				} else return false;
				break;
			}
		}
		kind = PeekTokenKind();
		if (kind == TokenId.Row || kind == TokenId.Table) {
			switch (PeekTokenKind()) {
				case TokenId.Row: {
					Advance();
					reference.SetRowOrTable(RowOrTable.Row);
					break;
				}
				case TokenId.Table: {
					Advance();
					reference.SetRowOrTable(RowOrTable.Table);
					break;
				}
				default: return false;
			}
		}
		if (PeekTokenKind() == TokenId.As) {
			Advance();
			reference.SetIsInline(true);
		}
		// The second name is required whether or not AS appeared.
		if (!ParseObjectName(out IdentifierNode? secondItem)) return false;
		reference.SecondItem = secondItem;
		// The list is entered only when '(' is followed directly by an identifier; any other '('
		// is left unconsumed for the caller.
		if (IsCurrentTokenPair(TokenId.OpenParen, TokenId.Identifier) || IsCurrentTokenPair(TokenId.OpenParen, TokenId.QuotedIdentifier)) {
			Advance();
			if (!ParseObjectName(out IdentifierNode? referenceItem)) return false;
			reference.ReferenceItems.Add(referenceItem!);
			while (PeekTokenKind() == TokenId.Comma) {
				Advance();
				if (!ParseObjectName(out IdentifierNode? nextReferenceItem)) return false;
				reference.ReferenceItems.Add(nextReferenceItem!);
			}
			if (!ExpectToken(TokenId.CloseParen)) return false;
		}
		reference.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads an optional range of the form [-]low[:[-]high], where each flag records a leading
	/// minus. For example, "-5:10" gives FirstFlag true, low 5, SecondFlag false and high 10. If
	/// the lookahead has no entry in table 85, nothing is consumed and an empty node is returned
	/// with true.
	/// </summary>
	private bool ParseNumericRange(out FlaggedPairNode? range) {
		range = new FlaggedPairNode(LookAheadToken.TextRange);
		if (GetParseTable85()[LookAheadToken.Id] != 0) {
			if (PeekTokenKind() == TokenId.Subtraction) {
				Advance();
				range.SetFirstFlag(true);
			}
			if (!ParseLiteral(out NamedNodeBase? low)) return false;
			range.FirstChild = low;
			if (PeekTokenKind() == TokenId.Colon) {
				Advance();
				if (PeekTokenKind() == TokenId.Subtraction) {
					Advance();
					range.SetSecondFlag(true);
				}
				if (!ParseLiteral(out NamedNodeBase? high)) return false;
				range.SecondChild = high;
			}
		}
		range.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads a name followed by a data type; both are required.
	/// </summary>
	private bool ParseTypedColumn(out PairChildNode? column) {
		column = new PairChildNode(LookAheadToken.TextRange);
		if (!ParseObjectName(out IdentifierNode? name)) return false;
		column.First = name;
		if (!ParseDataType(out DataTypeNode2? dataType)) return false;
		column.Second = dataType;
		column.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads a target followed by either "= expression" or a parenthesized expression list, whose
	/// values go to Value as one parenthesized expression. The list may be empty, and any other
	/// token after the target fails.
	/// </summary>
	private bool ParseAssignment(out AssignmentValueNode? assignment) {
		assignment = new AssignmentValueNode(LookAheadToken.TextRange);
		Expression? listValue = null;
		if (!ParseObjectName(out QualifiedNameExpression? target)) return false;
		assignment.Target = target;
		if (PeekTokenKind() == TokenId.Equality) {
			Advance();
			if (!ParseOrExpression(out Expression? value)) return false;
			assignment.Value = value;
		} else if (IsCurrentToken(TokenId.OpenParen)) {
			var list = new TeradataParenthesizedExpression(LookAheadToken.TextRange);
			Advance();
			if (GetParseTable05()[LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.Case) || IsCurrentToken(TokenId.UnicodeIdentifier) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart()) {
				if (!ParseOrExpression(out listValue)) return false;
				list.Operand = listValue;
				while (PeekTokenKind() == TokenId.Comma) {
					Advance();
					if (!ParseOrExpression(out listValue)) return false;
					list.Items.Add(listValue);
				}
				assignment.Value = list;
			}
			if (!ExpectToken(TokenId.CloseParen)) return false;
			list.EndOffset = Token.EndOffset;
		} else return false;
		assignment.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads a name, an optional CHARACTER SET name (stored in PartitionScheme), an optional format
	/// clause, and an optional "= name" (stored in TextImageFilegroup). After a format clause one
	/// of BSON, UBJSON, AVRO or JSON is required; any other token fails.
	/// </summary>
	private bool ParseStorageClause(out StorageFormatClause? clause) {
		clause = new StorageFormatClause(LookAheadToken.TextRange);
		if (!ParseObjectName(out QualifiedNameExpression? filegroup)) return false;
		clause.Filegroup = filegroup;
		if (PeekTokenKind() == TokenId.Character) {
			Advance();
			if (!ExpectToken(TokenId.Set)) return false;
			if (!ParseObjectName(out IdentifierNode? partitionScheme)) return false;
			clause.PartitionScheme = partitionScheme;
		}
		if (IsFormatClauseStart()) {
			// SkipFormatClause consumes the format prefix, so the switch below sees the format
			// keyword itself.
			SkipFormatClause();
			switch (PeekTokenKind()) {
				case TokenId.Bson: {
					Advance();
					clause.SetStorageFormat(StorageFormat.Bson);
					break;
				}
				case TokenId.Ubjson: {
					Advance();
					clause.SetStorageFormat(StorageFormat.Ubjson);
					break;
				}
				case TokenId.Avro: {
					Advance();
					clause.SetStorageFormat(StorageFormat.Avro);
					break;
				}
				case TokenId.Json: {
					Advance();
					clause.SetStorageFormat(StorageFormat.Json);
					break;
				}
				default: return false;
			}
		}
		if (PeekTokenKind() == TokenId.Equality) {
			Advance();
			if (!ParseObjectName(out QualifiedNameExpression? textImageFilegroup)) return false;
			clause.TextImageFilegroup = textImageFilegroup;
		}
		clause.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads name '.' expression, all three required in this order.
	/// </summary>
	private bool ParseKeyValue(out TableReferenceExpressionNode? keyValue) {
		keyValue = new TableReferenceExpressionNode(LookAheadToken.TextRange);
		if (!ParseObjectName(out QualifiedNameExpression? tableReference)) return false;
		keyValue.TableReference = tableReference;
		if (!ExpectToken(TokenId.Dot)) return false;
		if (!ParseOrExpression(out Expression? expression)) return false;
		keyValue.Expression = expression;
		keyValue.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads a name and a data type, then optionally AS followed by either LOCATOR, which sets the
	/// Distinct flag, or DEFERRED with an optional BY name, which sets the All flag. AS followed by
	/// any other token fails.
	/// </summary>
	private bool ParseColumnAlias(out QuantifiedSourceNode? source) {
		source = new QuantifiedSourceNode(LookAheadToken.TextRange);
		IdentifierNode? deferredName = null;
		if (!ParseObjectName(out IdentifierNode? constraint)) return false;
		source.Constraint = constraint;
		if (!ParseDataType(out DataTypeNode2? alias)) return false;
		source.Alias = alias;
		if (PeekTokenKind() == TokenId.As) {
			Advance();
			if (PeekTokenKind() == TokenId.Locator) {
				Advance();
				source.SetDistinct(true);
			} else if (IsCurrentToken(TokenId.Deferred)) {
				// DEFERRED is consumed here by ParseObjectName rather than by Advance.
				if (!ParseObjectName(out deferredName)) return false;
				source.SetAll(true);
				if (PeekTokenKind() == TokenId.By) {
					Advance();
					if (!ParseObjectName(out QualifiedNameExpression? identifier)) return false;
					source.Identifier = identifier;
				}
			} else return false;
		}
		source.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads one or more names sharing one data type, then either "AS expression" or an optional
	/// DEFAULT expression followed by column options. For example, "a, b INTEGER NOT NULL" gives
	/// Elements [a, b], Head INTEGER and one option in Clauses.
	/// </summary>
	private bool ParseColumnDefinition(out ComplexReferenceNode? definition) {
		definition = new ComplexReferenceNode(LookAheadToken.TextRange);
		if (!ParseObjectName(out IdentifierNode? name)) return false;
		definition.Elements.Add(name!);
		// A comma is consumed only when an identifier follows it, so a comma that ends this
		// definition is left for the caller.
		while (IsCurrentToken(TokenId.Comma) && (IsNextToken(TokenId.Identifier) || IsNextToken(TokenId.QuotedIdentifier))) {
			Advance();
			if (!ParseObjectName(out IdentifierNode? nextName)) return false;
			definition.Elements.Add(nextName!);
		}
		if (!ParseDataType(out DataTypeNode2? dataType)) return false;
		definition.Head = dataType;
		if (GetParseTable34()[LookAheadToken.Id] != 0
			|| IsCurrentToken(TokenId.As)
			|| (!IsConstraintDefinitionStart() && (IsCurrentToken(TokenId.Constraint) || IsCurrentToken(TokenId.Unique) || IsCurrentToken(TokenId.Primary) || IsCurrentToken(TokenId.Check) || IsCurrentToken(TokenId.References)))
			|| IsCurrentToken(TokenId.Null)
			|| IsCurrentTokenPair(TokenId.Not, TokenId.Null)
			|| IsCurrentTokenPair(TokenId.Not, TokenId.Casespecific)
			|| IsCharacterLengthStart()
			|| IsFormatClauseStart()) {
			// AS is handled first, and its expression goes into Argument.
			if (IsCurrentToken(TokenId.As)) {
				Advance();
				if (!ParseOrExpression(out Expression? computed)) return false;
				definition.Argument = computed;
			} else if (GetParseTable34()[LookAheadToken.Id] != 0
				|| (!IsConstraintDefinitionStart() && (IsCurrentToken(TokenId.Constraint) || IsCurrentToken(TokenId.Unique) || IsCurrentToken(TokenId.Primary) || IsCurrentToken(TokenId.Check) || IsCurrentToken(TokenId.References)))
				|| (IsCurrentToken(TokenId.As) && IsTemporalAsClause())
				|| IsCurrentToken(TokenId.Null)
				|| IsCurrentTokenPair(TokenId.Not, TokenId.Null)
				|| IsCurrentTokenPair(TokenId.Not, TokenId.Casespecific)
				|| IsCharacterLengthStart()
				|| IsFormatClauseStart()) {
				// DEFAULT, when present, is read before the option loop, and its value also goes
				// into Argument.
				if (PeekTokenKind() == TokenId.Default) {
					Advance();
					if (!ParseOrExpression(out Expression? defaultValue)) return false;
					definition.Argument = defaultValue;
				}
				while (GetParseTable34()[LookAheadToken.Id] != 0
					|| (!IsConstraintDefinitionStart() && (IsCurrentToken(TokenId.Constraint) || IsCurrentToken(TokenId.Unique) || IsCurrentToken(TokenId.Primary) || IsCurrentToken(TokenId.Check) || IsCurrentToken(TokenId.References)))
					|| (IsCurrentToken(TokenId.As) && IsTemporalAsClause())
					|| IsCurrentToken(TokenId.Null)
					|| IsCurrentTokenPair(TokenId.Not, TokenId.Null)
					|| IsCurrentTokenPair(TokenId.Not, TokenId.Casespecific)
					|| IsCharacterLengthStart()
					|| IsFormatClauseStart()) {
					if (!ParseColumnOption(out ColumnDefinition3? option)) return false;
					definition.Clauses.Add(option!);
				}
			} else return false;
		}
		definition.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Skips the current keyword unchecked, then reads a single expression.
	/// </summary>
	private bool ParseExpressionClause(out WrappedExpression2? clause) {
		clause = new WrappedExpression2(LookAheadToken.TextRange);
		Advance();
		if (!ParseOrExpression(out Expression? expression)) return false;
		clause.Expression = expression;
		clause.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads one frame bound: CURRENT ROW, UNBOUNDED followed by PRECEDING or FOLLOWING, or an
	/// expression followed by PRECEDING or FOLLOWING. For example, "3 PRECEDING" sets Offset to 3
	/// and Direction to Preceding, while "UNBOUNDED FOLLOWING" sets IsUnbounded and Direction to
	/// Following.
	/// </summary>
	private bool ParseFrameBound(out WindowFrameNode? bound) {
		Token token = LookAheadToken;
		bound = new WindowFrameNode(token.TextRange);
		switch (PeekTokenKind()) {
			case TokenId.Current: {
				Advance();
				if (!ExpectToken(TokenId.Row)) return false;
				// CURRENT ROW is recorded through IsExclusive and leaves Direction unset.
				bound.SetIsExclusive(true);
				break;
			}
			case TokenId.Unbounded: {
				Advance();
				bound.SetIsUnbounded(true);
				switch (PeekTokenKind()) {
					case TokenId.Preceding: {
						Advance();
						bound.SetDirection(FrameDirection.Preceding);
						break;
					}
					case TokenId.Following: {
						Advance();
						bound.SetDirection(FrameDirection.Following);
						break;
					}
					default: return false;
				}
				break;
			}
			default: {
				// An offset bound must be followed by PRECEDING or FOLLOWING, so a bare "3" fails.
				if (GetParseTable05()[LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.Case) || IsCurrentToken(TokenId.UnicodeIdentifier) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart()) {
					if (!ParseOrExpression(out Expression? offset)) return false;
					bound.Offset = offset;
					switch (PeekTokenKind()) {
						case TokenId.Preceding: {
							Advance();
							bound.SetDirection(FrameDirection.Preceding);
							break;
						}
						case TokenId.Following: {
							Advance();
							bound.SetDirection(FrameDirection.Following);
							break;
						}
						default: return false;
					}
				} else return false;
				break;
			}
		}
		bound.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Reads a sort expression with optional ASC or DESC and optional NULLS FIRST or NULLS LAST.
	/// When neither ASC nor DESC appears, the direction is left unset.
	/// </summary>
	private bool ParseSortItem(out OrderByItem2? item) {
		TokenId kind;
		Token token = LookAheadToken;
		item = new OrderByItem2(token.TextRange);
		if (!ParseOrExpression(out Expression? sortKey)) return false;
		item.SortKey = sortKey;
		kind = PeekTokenKind();
		if (kind == TokenId.Asc || kind == TokenId.Desc) {
			switch (PeekTokenKind()) {
				case TokenId.Asc: {
					Advance();
					item.SetSortDirection(SortDirection.Asc);
					break;
				}
				case TokenId.Desc: {
					Advance();
					item.SetSortDirection(SortDirection.Desc);
					break;
				}
				default: return false;
			}
		}
		// Once NULLS is consumed, FIRST or LAST is required; any other token fails.
		if (PeekTokenKind() == TokenId.Nulls) {
			Advance();
			kind = PeekTokenKind();
			if (kind == TokenId.First || kind == TokenId.Last) {
				switch (PeekTokenKind()) {
					case TokenId.First: {
						Advance();
						item.SetNullsOrder(NullsOrder.First);
						break;
					}
					case TokenId.Last: {
						Advance();
						item.SetNullsOrder(NullsOrder.Last);
						break;
					}
					default: return false;
				}
			} else return false;
		}
		item.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Skips the opening token unchecked, then reads an optional PARTITION BY list, an optional
	/// ORDER BY list, an optional ROWS or RANGE frame, and a required ')'. Because the parts are
	/// read in this fixed order, "ORDER BY x PARTITION BY y" fails at the closing-parenthesis
	/// check.
	/// </summary>
	private bool ParseWindowSpec(out WindowFrame2? window) {
		TokenId kind;
		Token token = LookAheadToken;
		window = new WindowFrame2(token.TextRange);
		Advance();
		if (PeekTokenKind() == TokenId.Partition) {
			Advance();
			if (!ExpectToken(TokenId.By)) return false;
			if (!ParseOrExpression(out Expression? partition)) return false;
			window.Partitions.Add(partition!);
			while (PeekTokenKind() == TokenId.Comma) {
				Advance();
				if (!ParseOrExpression(out Expression? nextPartition)) return false;
				window.Partitions.Add(nextPartition!);
			}
		}
		if (PeekTokenKind() == TokenId.Order) {
			Advance();
			if (!ExpectToken(TokenId.By)) return false;
			if (!ParseSortItem(out OrderByItem2? ordering)) return false;
			window.Orderings.Add(ordering!);
			while (PeekTokenKind() == TokenId.Comma) {
				Advance();
				if (!ParseSortItem(out OrderByItem2? nextOrdering)) return false;
				window.Orderings.Add(nextOrdering!);
			}
		}
		kind = PeekTokenKind();
		if (kind == TokenId.Rows || kind == TokenId.Range) {
			switch (PeekTokenKind()) {
				case TokenId.Rows: {
					Advance();
					window.SetFrameKind(FrameKind.Rows);
					break;
				}
				case TokenId.Range: {
					Advance();
					window.SetFrameKind(FrameKind.Range);
					break;
				}
				default: return false;
			}
			if (PeekTokenKind() == TokenId.Between) {
				Advance();
				// BETWEEN is recorded through ExcludeCurrent, and both bounds are then required,
				// joined by AND.
				window.SetExcludeCurrent(true);
				if (!ParseFrameBound(out WindowFrameNode? start)) return false;
				window.Start = start;
				if (!ExpectToken(TokenId.And)) return false;
				if (!ParseFrameBound(out WindowFrameNode? end)) return false;
				window.End = end;
			} else {
				// Without BETWEEN, a single bound is read only if the lookahead has a nonzero
				// entry in table 03 or can start an expression; otherwise the frame fails.
				if (GetParseTable03()[LookAheadToken.Id] != 0 || IsCurrentToken(TokenId.Case) || IsCurrentToken(TokenId.UnicodeIdentifier) || IsPlainColumnName() || IsSelectItemStart() || IsSubqueryStart()) {
					if (!ParseFrameBound(out WindowFrameNode? singleStart)) return false;
					window.Start = singleStart;
				} else return false;
			}
		}
		if (!ExpectToken(TokenId.CloseParen)) return false;
		window.EndOffset = Token.EndOffset;
		return true;
	}
	/// <summary>
	/// Returns true only for Identifier, QuotedIdentifier and Multiplication.
	/// </summary>
	private static bool IsIdentifierStart(short tokenId) => (TokenId)tokenId switch {
		TokenId.Identifier
			or TokenId.QuotedIdentifier
			or TokenId.Multiplication
			=> true,
		_ => false
	};
	/// <summary>
	/// Ids from 42 up to KeywordEnd (exclusive) always count, ids of KeywordEnd and above never do,
	/// and ids of 41 or below count only for the same three kinds as IsIdentifierStart. For
	/// example, 42 gives true, while KeywordEnd gives false.
	/// </summary>
	private static bool IsIdentifierLike(short tokenId) => tokenId > 41
		? tokenId < (short)TokenId.KeywordEnd
		: (TokenId)tokenId switch {
			TokenId.Identifier
				or TokenId.QuotedIdentifier
				or TokenId.Multiplication
				=> true,
			_ => false
		};
	/// <summary>
	/// The token is consumed only on a match; on a mismatch the cursor stays put, so the caller's
	/// false return leaves the position at the failing token.
	/// </summary>
	private bool ExpectToken(TokenId tokenId) {
		if (LookAheadToken.Id != (short)tokenId) return false;
		Advance();
		return true;
	}
	/// <summary>
	/// Does not consume anything; it checks the current token with IsIdentifierLike and requires
	/// the next token's id to equal 28.
	/// </summary>
	private bool IsQualifiedNameStart() {
		if (!IsIdentifierLike(LookAheadToken.Id)) return false;
		return GetLookAheadTokenId(1) == 28;
	}
	/// <summary>
	/// Like ExpectToken, but it also returns false when HasLookAheadToken is false.
	/// </summary>
	private bool MatchToken(TokenId tokenId) {
		if (!HasLookAheadToken || LookAheadToken.Id != (short)tokenId) return false;
		Advance();
		return true;
	}
	/// <summary>
	/// Only casts the lookahead id without consuming it, so repeated calls before an Advance all
	/// see the same token.
	/// </summary>
	internal TokenId PeekTokenKind() => (TokenId)LookAheadToken.Id;
}
