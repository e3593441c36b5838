/*
 * ALTER TABLE of the Sybase parser (the dispatch has consumed TABLE), ported from the SQL Server
 * parser (AlterStatementParser.AlterTable.cs) and adapted to this class's name and table-constraint
 * parsers, into the AlterTableStatement3 slots the printer, AstConverter and the
 * Sybase binder read:
 *   ADD table_constraint, ... -> Add, one WrapperNode3 item (the item kind the Sybase binder
 *       reads) per constraint, its Definition an AlterTableConstraint;
 *   DROP CONSTRAINT name -> Drop, one AlterTableDropStatement.
 * Other forms (added or dropped columns, which the printer and the binders do not read yet,
 * MODIFY, REPLACE, LOCK, PARTITION, ...) are read as statement text by the base.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser3
{
    private new bool ParseAlterTable(out AlterTableStatement3 node)
    {
        var start = Offset;
        node = new AlterTableStatement3(LookAheadToken.TextRange);
        if (!ParseMultipartName(out FullyQualifiedNameNode name)) return false;
        node.TableName = name;

        if (TryConsumeToken(TokenId.Add))
        {
            node.SetAlterType(AlterTableType.Add);
            do
            {
                if (TableConstraintTokens[(int)LookAheadToken.Id] == 0) return Reread(start, out node);
                var item = new WrapperNode3(LookAheadToken.TextRange);
                if (!ParseTableConstraint(out ProcedureStatement constraint)) return Reread(start, out node);
                item.Definition = ToAlterTableConstraint(constraint);
                item.SetTableItemType(TableItemType.Constraint);
                item.EndOffset = Token.EndOffset;
                node.ConstraintItems.Add(item);
            }
            while (TryConsumeToken(TokenId.Comma));
        }
        else if (TryConsumeTokenSequence(TokenId.Drop, TokenId.Constraint))
        {
            node.SetAlterType(AlterTableType.Drop);
            var item = new AlterTableDropStatement(LookAheadToken.TextRange);
            item.SetDropItemType(AlterTableDropItemType.DropConstraint);
            if (!ParseIdentifier2(out SimpleName dropped)) return Reread(start, out node);
            item.Action = dropped;
            item.EndOffset = Token.EndOffset;
            node.PartitionItems.Add(item);
        }
        else
            return Reread(start, out node);

        if (!AtStatementEnd()) return Reread(start, out node);
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>Whether the statement ends here: the input ends, or ;, GO or another statement follows.</summary>
    private bool AtStatementEnd()
        => !HasLookAheadToken || GetLookAheadTokenKind() is TokenId.Semicolon or TokenId.Go
           || StatementStartTokens[(int)LookAheadToken.Id] != 0;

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
    /// in ConstraintOptions.
    /// </summary>
    private static AlterTableConstraint ToAlterTableConstraint(ProcedureStatement source)
    {
        var constraint = new AlterTableConstraint(source.TextRange)
        {
            ColumnRef = source.Expression?.ObjectIdentifier,
        };
        constraint.SetIsClustered(source.GetUnique());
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
                var foreignKey = source.Arguments;
                constraint.ReferencedTable = foreignKey.ReferencedTable;
                constraint.ColumnList.AddRange(foreignKey.Columns.ToArray());
                constraint.ReferencedColumns.AddRange(foreignKey.ReferencedColumns.ToArray());
                constraint.SetDeleteAction(foreignKey.GetDeleteAction());
                constraint.SetUpdateAction(foreignKey.GetUpdateAction());
                constraint.SetIsNotForReplication(foreignKey.IsNotForReplication());
                break;
            case TableConstraintType.Check:
                constraint.SetConstraintType(AlterTableConstraintType.Check);
                // the condition in DefaultExpression, where the printer, AstConverter and the binders read it
                constraint.DefaultExpression = source.Name.Operand;
                break;
        }
        constraint.IndexOptions.AddRange(source.Columns.ToArray());
        constraint.ConstraintOptions.AddRange(source.Items.ToArray());
        return constraint;
    }
}
