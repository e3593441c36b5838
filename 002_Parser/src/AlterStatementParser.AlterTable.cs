/*
 * ALTER TABLE of the SQL Server parser (the dispatch has consumed TABLE), into the AlterTableStatement3
 * slots AstConverter.ToOmniAlterTable and the printer read:
 *   ALTER TABLE name [WITH CHECK | WITH NOCHECK] ADD table_constraint, ...  -> Add, one ConstraintNode2
 *       of item type Constraint per constraint; the constraint is read by this class's own table
 *       constraint parser (ParseTableConstraint(out OptionedNode)) and carried over into the
 *       AlterTableConstraint the readers expect (name in ColumnRef, keys in IndexOptions, CLUSTERED,
 *       the foreign key's columns, table, referenced columns and actions, CHECK's condition, the
 *       index options, WITH NOCHECK);
 *   ALTER TABLE name DROP [CONSTRAINT] [IF EXISTS] name | COLUMN [IF EXISTS] name, ...  -> Drop, one
 *       AlterTableDropStatement per item.
 *   ALTER TABLE name ADD column type [NULL | NOT NULL | [CONSTRAINT c] DEFAULT v | IDENTITY | COLLATE c | SPARSE | ROWGUIDCOL] ... -> Add,
 *       ColumnDefinition items (ReadAddedColumn); ALTER COLUMN name type [NULL | NOT NULL] -> Storage.
 *   { CHECK | NOCHECK } CONSTRAINT, { ENABLE | DISABLE } TRIGGER { ALL | names } (ColumnItems),
 *       SET ( LOCK_ESCALATION = ... ).
 *   Computed columns (name AS expression [PERSISTED]) -> Computed items (CheckClause: Source, Target).
 * Other forms (columns with inline constraints, SWITCH, other SET options, REBUILD, ...) are read as
 * statement text by the base.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser
{
    private new bool ParseAlterTable(out AlterTableStatement3 node)
    {
        var start = Offset;
        node = new AlterTableStatement3(LookAheadToken.TextRange);
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode name)) return false;
        node.TableName = name;

        var noCheck = false;
        if (AheadIsTokenSequence(TokenId.With, TokenId.Nocheck) || AheadIsTokenSequence(TokenId.With, TokenId.Check))
        {
            Advance();
            noCheck = GetLookAheadTokenKind() == TokenId.Nocheck;
            Advance();
        }

        if (GetLookAheadTokenKind() == TokenId.Add && (TableConstraintStartTokens[LookAheadTokenAfterAdd()] != 0
                                                         || AheadSecondIsIdentifier()))
        {
            Advance();
            node.SetAlterType(AlterTableType.Add);
            do
            {
                if (TableConstraintStartTokens[(int) LookAheadToken.Id] == 0 && GetLookAheadTokenId(1) == (int) TokenId.As)
                {
                    // a computed column: name AS expression, the name in Source, the expression in Target
                    var computed = new MultiClauseNode(LookAheadToken.TextRange);
                    if (!ParseIdentifier2(out SimpleName computedName)) return Reread(start, out node);
                    Advance();
                    if (!ParseOrExpression(out SqlExpression expression)) return Reread(start, out node);
                    (computed.Source, computed.Target) = (computedName, expression);
                    computed.EndOffset = Token.EndOffset;
                    if (TryConsumeToken(TokenId.Persisted)) computed.EndOffset = Token.EndOffset;
                    var computedItem = new ConstraintNode2(computed.TextRange) { CheckClause = computed };
                    computedItem.SetTableItemType(TableItemType.Computed);
                    node.ConstraintItems.Add(computedItem);
                    continue;
                }
                if (TableConstraintStartTokens[(int) LookAheadToken.Id] == 0)
                {
                    if (!ReadAddedColumn(out ClauseListNode2 column)) return Reread(start, out node);
                    var columnItem = new ConstraintNode2(column.TextRange) { Options = column };
                    columnItem.SetTableItemType(TableItemType.ColumnDefinition);
                    node.ConstraintItems.Add(columnItem);
                    continue;
                }
                if (!ParseTableConstraint(out OptionedNode constraint)) return Reread(start, out node);
                var item = new ConstraintNode2(constraint.TextRange) { Definition = ToAlterTableConstraint(constraint, noCheck) };
                item.SetTableItemType(TableItemType.Constraint);
                node.ConstraintItems.Add(item);
            } while (TryConsumeToken(TokenId.Comma));
        }
        else if (AheadIsTokenSequence(TokenId.Alter, TokenId.Column))
        {
            Advance(2);
            node.SetAlterType(AlterTableType.AlterColumn);
            if (!ReadAlteredColumn(out AlterColumnPrecisionNode altered)) return Reread(start, out node);
            node.Storage = altered;
        }
        else if (GetLookAheadTokenKind() == TokenId.Drop)
        {
            Advance();
            node.SetAlterType(AlterTableType.Drop);
            do
            {
                if (!ParseAlterTableDropItem(out AlterTableDropStatement item)) return false;
                node.PartitionItems.Add(item);
            } while (TryConsumeToken(TokenId.Comma));
        }
        else if (GetLookAheadTokenKind() is TokenId.Check or TokenId.Nocheck && GetLookAheadTokenId(1) == (int) TokenId.Constraint)
        {
            // { CHECK | NOCHECK } CONSTRAINT { ALL | name, ... }: the names in ColumnItems (none for ALL)
            node.SetCheckSuppressed(GetLookAheadTokenKind() == TokenId.Nocheck);
            Advance(2);
            node.SetAlterType(AlterTableType.Constraint);
            if (!ReadNameListOrAll(node)) return Reread(start, out node);
        }
        else if (GetLookAheadTokenKind() is TokenId.Enable or TokenId.Disable && GetLookAheadTokenId(1) == (int) TokenId.Trigger)
        {
            // { ENABLE | DISABLE } TRIGGER { ALL | name, ... }: the trigger names in ColumnItems (none for ALL)
            node.SetAlterType(GetLookAheadTokenKind() == TokenId.Enable ? AlterTableType.EnableTrigger : AlterTableType.DisableTrigger);
            Advance(2);
            if (!ReadNameListOrAll(node)) return Reread(start, out node);
        }
        else if (AheadIsTokenSequence(TokenId.Set, TokenId.OpenParen) && GetLookAheadTokenId(2) == (int) TokenId.Lock_Escalation)
        {
            // SET ( LOCK_ESCALATION = { AUTO | TABLE | DISABLE } )
            Advance(3);
            if (!TryConsumeToken(TokenId.Equality)) return Reread(start, out node);
            var escalation = GetLookAheadTokenKind() switch
            {
                TokenId.Auto => LockEscalationType.Auto,
                TokenId.Table => LockEscalationType.Table,
                TokenId.Disable => LockEscalationType.Disable,
                _ => LockEscalationType.Invalid
            };
            if (escalation == LockEscalationType.Invalid) return Reread(start, out node);
            Advance();
            if (!TryConsumeToken(TokenId.CloseParen)) return Reread(start, out node);
            node.SetAlterType(AlterTableType.SetLockEscalation);
            node.SetLockEscalation(escalation);
        }
        else
            return Reread(start, out node);

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>ALL, or a comma-separated list of names into ColumnItems.</summary>
    private bool ReadNameListOrAll(AlterTableStatement3 node)
    {
        if (TryConsumeToken(TokenId.All)) return true;
        do
        {
            if (!ParseIdentifier2(out SimpleName name)) return false;
            node.ColumnItems.Add(name);
        } while (TryConsumeToken(TokenId.Comma));
        return true;
    }

    /// <summary>Whether the token after ADD can name a column (ADD column definition).</summary>
    private bool AheadSecondIsIdentifier()
    {
        var mark = Offset;
        Advance();
        var isName = AheadIsIdentifier();
        GoToOffset(mark);
        return isName;
    }

    /// <summary>
    /// An added column (ported from the Synapse parser): name type [COLLATE c] { NULL | NOT NULL |
    /// [CONSTRAINT c] DEFAULT value | IDENTITY [(seed, increment)] | SPARSE | ROWGUIDCOL } ..., into a
    /// ClauseListNode2 as AstConverter reads it (NameNode, SchemaNode = the type, HeaderItems = one
    /// item per option). Other column options (PRIMARY KEY, CHECK, REFERENCES, ...) make the
    /// statement fall back to text.
    /// </summary>
    private bool ReadAddedColumn(out ClauseListNode2 column)
    {
        column = new ClauseListNode2(LookAheadToken.TextRange);
        if (!ParseIdentifier2(out SimpleName name)) return false;
        column.NameNode = name;
        if (!ParseDataType(out DataTypeSpecifier type)) return false;
        column.SchemaNode = type;
        while (HasLookAheadToken)
        {
            var item = new AlterColumnNode(LookAheadToken.TextRange);
            if (TryConsumeToken(TokenId.Null))
                item.SetAlterItemType(AlterTableColumnDefinitionItemType.Null);
            else if (AheadIsTokenSequence(TokenId.Not, TokenId.Null))
            {
                Advance(2);
                item.SetAlterItemType(AlterTableColumnDefinitionItemType.NotNull);
            }
            else if (GetLookAheadTokenKind() == TokenId.Default
                     || AheadIsTokenSequence(TokenId.Constraint) && GetLookAheadTokenId(2) == (int) TokenId.Default)
            {
                // [CONSTRAINT name] DEFAULT value: the value in Column (AstConverter's fallback
                // when OptionsNode is empty), the constraint's name in Default
                if (TryConsumeToken(TokenId.Constraint))
                {
                    if (!ParseIdentifier2(out SimpleName constraintName)) return false;
                    item.Default = constraintName;
                }
                Advance();
                if (!ParseComparisonExpression(out SqlExpression value)) return false;
                item.Column = value;
                item.SetAlterItemType(AlterTableColumnDefinitionItemType.Default);
            }
            else if (TryConsumeToken(TokenId.Identity))
            {
                // IDENTITY [(seed, increment)], the bounds in DefaultValue (1, 1 when absent)
                var identity = FramePair.CreateDefault();
                if (TryConsumeToken(TokenId.OpenParen))
                {
                    identity = new FramePair(Token.TextRange);
                    if (!ParseOrExpression(out SqlExpression seed) || !TryConsumeToken(TokenId.Comma)) return false;
                    if (!ParseOrExpression(out SqlExpression increment) || !TryConsumeToken(TokenId.CloseParen)) return false;
                    (identity.LowerBound, identity.UpperBound) = (seed, increment);
                    identity.EndOffset = Token.EndOffset;
                }
                item.DefaultValue = identity;
                item.SetAlterItemType(AlterTableColumnDefinitionItemType.Identity);
            }
            else if (TryConsumeToken(TokenId.Collate))
            {
                if (!ParseIdentifier2(out SimpleName collation)) return false;
                item.Expression = collation;
                item.SetAlterItemType(AlterTableColumnDefinitionItemType.Collate);
            }
            else if (TryConsumeToken(TokenId.Sparse))
                item.SetAlterItemType(AlterTableColumnDefinitionItemType.Sparse);
            else if (TryConsumeToken(TokenId.Rowguidcol))
                item.SetAlterItemType(AlterTableColumnDefinitionItemType.RowGuidCol);
            else
                break;
            item.EndOffset = Token.EndOffset;
            column.HeaderItems.Add(item);
        }
        column.EndOffset = Token.EndOffset;
        return GetLookAheadTokenKind() is TokenId.Comma or TokenId.Semicolon or TokenId.Go || !HasLookAheadToken
               || StatementStartTokens[(int) LookAheadToken.Id] != 0;
    }

    /// <summary>
    /// ALTER COLUMN name type [(size)] [NULL | NOT NULL] (ALTER COLUMN already read), into the
    /// AlterColumnPrecisionNode AstConverter and the printer read: the column in OldTypeNode, the
    /// type's name in NewTypeNode, its size in PrecisionNode / ScaleNode (or MAX), the nullability
    /// in Defaults.
    /// </summary>
    private bool ReadAlteredColumn(out AlterColumnPrecisionNode column)
    {
        column = new AlterColumnPrecisionNode(LookAheadToken.TextRange);
        if (!ParseIdentifier2(out SimpleName name)) return false;
        column.OldTypeNode = name;
        var typeStart = LookAheadToken;
        if (!ParseDataType(out DataTypeSpecifier type)) return false;
        column.NewTypeNode = new SimpleName(Lex.GetText(typeStart.TextRange), typeStart.TextRange);
        column.PrecisionNode = type.FirstChild;
        column.ScaleNode = type.SecondChild;
        column.SetChangeType(type.FirstChild == null ? (type.GetDataType() is DataType.VarcharMax or DataType.NVarcharMax or DataType.VarBinaryMax
                ? AlterColumnPrecisionType.Max : AlterColumnPrecisionType.None)
            : type.SecondChild == null ? AlterColumnPrecisionType.Precision : AlterColumnPrecisionType.PrecisionScale);
        if (GetLookAheadTokenKind() is TokenId.Null or TokenId.Not)
        {
            var nullability = new ColumnConstraint3(LookAheadToken.TextRange);
            nullability.SetConstraintType(ColumnConstraintType.Nullability);
            nullability.SetClustered(TryConsumeToken(TokenId.Not));
            if (!TryConsumeToken(TokenId.Null)) return false;
            nullability.EndOffset = Token.EndOffset;
            column.Defaults.Add(nullability);
        }
        column.EndOffset = Token.EndOffset;
        return GetLookAheadTokenKind() is TokenId.Semicolon or TokenId.Go || !HasLookAheadToken
               || StatementStartTokens[(int) LookAheadToken.Id] != 0;
    }

    /// <summary>The token after ADD, as an index into the token sets.</summary>
    private int LookAheadTokenAfterAdd() => GetLookAheadTokenId(1);

    /// <summary>Goes back to the table name and reads the statement as text (the base's ALTER TABLE).</summary>
    private bool Reread(int start, out AlterTableStatement3 node)
    {
        GoToOffset(start);
        return base.ParseAlterTable(out node);
    }

    /// <summary>
    /// A table constraint as ALTER TABLE carries it: the name in ColumnRef, PRIMARY KEY / UNIQUE keys
    /// in IndexOptions and CLUSTERED as a flag, a foreign key's columns in ColumnList with its
    /// referenced table, columns and actions, CHECK's condition in DefaultExpression, the index options
    /// in ConstraintOptions, WITH NOCHECK as a flag.
    /// </summary>
    private static AlterTableConstraint ToAlterTableConstraint(OptionedNode source, bool noCheck)
    {
        var constraint = new AlterTableConstraint(source.TextRange)
        {
            ColumnRef = source.Expression?.ObjectIdentifier,
        };
        constraint.SetIsWithNoCheck(noCheck);
        constraint.SetIsClustered(source.GetFlag());
        switch (source.GetConstraintType())
        {
            case TableConstraintType.PrimaryKey:
                constraint.SetConstraintType(AlterTableConstraintType.PrimaryKey);
                break;
            case TableConstraintType.UniqueKey:
                constraint.SetConstraintType(AlterTableConstraintType.Unique);
                break;
            case TableConstraintType.ForeignKey:
                constraint.SetConstraintType(AlterTableConstraintType.ForeignKey);
                var foreignKey = source.SecondOption;
                constraint.ReferencedTable = foreignKey.ReferencedTable;
                constraint.ColumnList.AddRange(foreignKey.Columns.ToArray());
                constraint.ReferencedColumns.AddRange(foreignKey.ReferencedColumns.ToArray());
                constraint.SetDeleteAction(foreignKey.GetDeleteAction());
                constraint.SetUpdateAction(foreignKey.GetUpdateAction());
                constraint.SetIsNotForReplication(foreignKey.IsNotForReplication());
                break;
            case TableConstraintType.Check:
                constraint.SetConstraintType(AlterTableConstraintType.Check);
                constraint.DefaultExpression = source.FirstOption.Operand;
                break;
        }
        constraint.IndexOptions.AddRange(source.Columns.ToArray());
        constraint.ConstraintOptions.AddRange(source.ClauseItems.ToArray());
        return constraint;
    }

    /// <summary>
    /// One DROP item: COLUMN [IF EXISTS] name, ... (the names in DropItems) or [CONSTRAINT]
    /// [IF EXISTS] name (the name in Action).
    /// </summary>
    private bool ParseAlterTableDropItem(out AlterTableDropStatement item)
    {
        item = new AlterTableDropStatement(LookAheadToken.TextRange);
        var column = TryConsumeToken(TokenId.Column);
        if (!column) TryConsumeToken(TokenId.Constraint);
        item.SetDropItemType(column ? AlterTableDropItemType.DropColumn : AlterTableDropItemType.DropConstraint);
        if (AheadIsTokenSequence(TokenId.If, TokenId.Exists))
        {
            Advance(2);
            item.SetIfExists(true);
        }
        do
        {
            if (!ParseIdentifier2(out SimpleName dropped)) return false;
            if (column)
                item.DropItems.Add(FullyQualifiedNameNode.CreateFromObject(dropped.Name));
            else
                item.Action = dropped;
        } while (column && AheadIsTokenSequence(TokenId.Comma) && !AheadSecondIsAnyOf([TokenId.Column, TokenId.Constraint])
                 && TryConsumeToken(TokenId.Comma));
        item.EndOffset = Token.EndOffset;
        return true;
    }
}
