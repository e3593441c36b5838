/*
 * ALTER TABLE of the warehouse dialect, written from AlterTableStatement3 and its readers (the
 * warehouse printer's PrintAlterTable, AstConverter.ToOmniAlterTable, Api.Cleanup). The dispatch
 * has consumed TABLE. Forms read here:
 *   ALTER TABLE name ADD item, ...        -> Add, one ConstraintNode2 per item (ParseTableItem:
 *                                            a column, a computed column or a table constraint)
 *   ALTER TABLE name DROP drop_item, ...  -> Drop, one AlterTableDropStatement per item:
 *                                            COLUMN [IF EXISTS] name, ... | [CONSTRAINT] [IF EXISTS] name
 *   ALTER TABLE name ALTER COLUMN ...     -> AlterColumn, the column in Storage
 * Any other form (SWITCH, SET (...), REBUILD, ENABLE/DISABLE TRIGGER, ...) is read as statement
 * text by the shared fallback, as before.
 * A table constraint is [CONSTRAINT name] PRIMARY KEY | UNIQUE [CLUSTERED | NONCLUSTERED]
 * (column [ASC | DESC], ...) | FOREIGN KEY (column, ...) REFERENCES table [(column, ...)] |
 * CHECK (condition), then [NOT] ENFORCED; a computed column is name AS expression [PERSISTED].
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal partial class AlterStatementParser2
{
    private new bool ParseAlterTable(out AlterTableStatement3 node)
    {
        int start = Offset;
        node = new AlterTableStatement3(LookAheadToken.TextRange);
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode name)) return false;
        node.TableName = name;

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Add:
                Advance();
                node.SetAlterType(AlterTableType.Add);
                do
                {
                    if (!ParseTableItem(out ConstraintNode2 item)) return false;
                    node.ConstraintItems.Add(item);
                }
                while (TryConsumeToken(TokenId.Comma));
                break;
            case TokenId.Drop:
                Advance();
                node.SetAlterType(AlterTableType.Drop);
                do
                {
                    if (!ParseAlterTableDropItem(out AlterTableDropStatement item)) return false;
                    node.PartitionItems.Add(item);
                }
                while (TryConsumeToken(TokenId.Comma));
                break;
            case TokenId.Alter when AheadSecondIsAnyOf([TokenId.Column]):
                Advance();
                Advance();
                node.SetAlterType(AlterTableType.AlterColumn);
                if (!ParseAlterColumnDefinition(out AlterColumnPrecisionNode column)) return false;
                node.Storage = column;
                break;
            default:
                GoToOffset(start);
                return base.ParseAlterTable(out node);
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// One DROP item: COLUMN [IF EXISTS] name, ... (the names in DropItems) or [CONSTRAINT]
    /// [IF EXISTS] name (the name in Action).
    /// </summary>
    private bool ParseAlterTableDropItem(out AlterTableDropStatement item)
    {
        item = new AlterTableDropStatement(LookAheadToken.TextRange);
        if (TryConsumeToken(TokenId.Column))
        {
            item.SetDropItemType(AlterTableDropItemType.DropColumn);
            item.SetIfExists(TryConsumeIfExists());
            do
            {
                if (!ParseIdentifier(out SimpleName column)) return false;
                item.DropItems.Add(new FullyQualifiedNameNode(column.TextRange) { ObjectIdentifier = column });
            }
            while (AheadIsTokenSequence(TokenId.Comma) && !AheadSecondIsAnyOf([TokenId.Column, TokenId.Constraint]) && TryConsumeToken(TokenId.Comma));
        }
        else
        {
            TryConsumeToken(TokenId.Constraint);
            item.SetDropItemType(AlterTableDropItemType.DropConstraint);
            item.SetIfExists(TryConsumeIfExists());
            if (!ParseIdentifier(out SimpleName constraint)) return false;
            item.Action = constraint;
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    private bool TryConsumeIfExists()
    {
        if (!AheadIsTokenSequence(TokenId.If, TokenId.Exists)) return false;
        Advance();
        Advance();
        return true;
    }

    /// <summary>
    /// A table constraint of ALTER TABLE ... ADD: the name in ColumnRef; PRIMARY KEY / UNIQUE key
    /// columns in IndexOptions (descending flagged); FOREIGN KEY columns in ColumnList with the
    /// referenced table and columns; CHECK's condition in CheckExpression; CLUSTERED and [NOT]
    /// ENFORCED as flags. These are the members the printer and AstConverter read.
    /// </summary>
    private bool ParseTableConstraint(out AlterTableConstraint constraint)
    {
        constraint = new AlterTableConstraint(LookAheadToken.TextRange);
        if (TryConsumeToken(TokenId.Constraint))
        {
            if (!ParseIdentifier(out SimpleName constraintName)) return false;
            constraint.ColumnRef = constraintName;
        }

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Primary:
            case TokenId.Unique:
                if (TryConsumeToken(TokenId.Primary))
                {
                    if (!TryConsumeToken(TokenId.Key)) return false;
                    constraint.SetConstraintType(AlterTableConstraintType.PrimaryKey);
                }
                else
                {
                    Advance();
                    constraint.SetConstraintType(AlterTableConstraintType.Unique);
                }

                if (TryConsumeToken(TokenId.Clustered))
                    constraint.SetIsClustered(true);
                else
                    TryConsumeToken(TokenId.Nonclustered);

                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                do
                {
                    if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode keyColumn)) return false;
                    bool descending = GetLookAheadTokenKind() == TokenId.Desc;
                    if (GetLookAheadTokenKind() is TokenId.Asc or TokenId.Desc)
                        Advance();
                    constraint.IndexOptions.Add(ConstraintEntry.Create(keyColumn, descending));
                }
                while (TryConsumeToken(TokenId.Comma));
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                break;
            case TokenId.Foreign:
                Advance();
                if (!TryConsumeToken(TokenId.Key)) return false;
                constraint.SetConstraintType(AlterTableConstraintType.ForeignKey);
                if (!ParseParenthesizedNames(constraint.ColumnList)) return false;
                if (!TryConsumeToken(TokenId.References)) return false;
                if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode referenced)) return false;
                constraint.ReferencedTable = referenced;
                if (GetLookAheadTokenKind() == TokenId.OpenParen && !ParseParenthesizedNames(constraint.ReferencedColumns)) return false;
                break;
            case TokenId.Check:
                Advance();
                constraint.SetConstraintType(AlterTableConstraintType.Check);
                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                if (!ParseOrExpression(out SqlExpression condition)) return false;
                constraint.CheckExpression = condition;
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                break;
            default:
                return false;
        }

        if (AheadIsTokenSequence(TokenId.Not, TokenId.Enforced))
        {
            Advance();
            Advance();
        }
        else if (TryConsumeToken(TokenId.Enforced))
        {
            constraint.SetIsEnforced(true);
        }

        constraint.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A computed column, name AS expression [PERSISTED]: the name in Source and the expression in
    /// Target, where AstConverter reads them; PERSISTED is read and not kept.
    /// </summary>
    private bool ParseComputedColumn(out MultiClauseNode column)
    {
        column = new MultiClauseNode(LookAheadToken.TextRange);
        if (!ParseIdentifier(out SimpleName name)) return false;
        column.Source = name;
        if (!TryConsumeToken(TokenId.As)) return false;
        if (!ParseOrExpression(out SqlExpression expression)) return false;
        column.Target = expression;
        TryConsumeToken(TokenId.Persisted);
        column.EndOffset = Token.EndOffset;
        return true;
    }
}
