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
 * Other forms (ADD column, ALTER COLUMN, CHECK/NOCHECK CONSTRAINT, ENABLE/DISABLE TRIGGER, SWITCH,
 * SET, REBUILD, ...) are read as statement text by the base.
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

        if (GetLookAheadTokenKind() == TokenId.Add && TableConstraintStartTokens[LookAheadTokenAfterAdd()] != 0)
        {
            Advance();
            node.SetAlterType(AlterTableType.Add);
            do
            {
                if (TableConstraintStartTokens[(int) LookAheadToken.Id] == 0) return Reread(start, out node);
                if (!ParseTableConstraint(out OptionedNode constraint)) return Reread(start, out node);
                var item = new ConstraintNode2(constraint.TextRange) { Definition = ToAlterTableConstraint(constraint, noCheck) };
                item.SetTableItemType(TableItemType.Constraint);
                node.ConstraintItems.Add(item);
            } while (TryConsumeToken(TokenId.Comma));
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
        else
            return Reread(start, out node);

        node.EndOffset = Token.EndOffset;
        return true;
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
    /// referenced table, columns and actions, CHECK's condition in CheckExpression, the index options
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
                constraint.CheckExpression = source.FirstOption.Operand;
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
