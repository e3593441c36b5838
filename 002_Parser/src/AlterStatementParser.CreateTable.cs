/*
 * CREATE TABLE of the SQL Server parser, which its dispatch and schema elements call and no file
 * held: the table name, the parenthesized table items (columns, table constraints, inline
 * indexes, column sets, PERIOD FOR SYSTEM_TIME: ParseTableItem), then ON filegroup or partition
 * scheme (kept in Partition), TEXTIMAGE_ON (read past) and WITH ( table_option [ , ... ] ).
 * The column definition fills the ColumnDefinitionNode2 that CreateTableStatement7 reads back
 * (name, type, collation, nullability, IDENTITY, ROWGUIDCOL, SPARSE and the column constraints),
 * and the CHECK and DEFAULT constraints the column and table constraint parsers call.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser
{
    /// <summary>CREATE TABLE: the look-ahead is TABLE (the dispatcher consumed CREATE).</summary>
    private bool ParseCreateTable(out CreateTableStatement7 table)
    {
        table = new CreateTableStatement7(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Table)) return false;
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode name)) return false;
        table.TableName = name;

        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            if (GetLookAheadTokenKind() == TokenId.CloseParen) break;
            if (!ParseTableItem(out ColumnDefinitionNode4 item)) return false;
            table.TableItems.Add(item);
        } while (TryConsumeToken(TokenId.Comma));
        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        while (true)
        {
            var kind = GetLookAheadTokenKind();
            if (kind == TokenId.On)
            {
                Advance();
                if (!ParseIdentifier2(out SimpleName partition)) return false;
                table.Partition = partition;
                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                {
                    Advance();
                    if (!ParseIdentifier2(out _)) return false;
                    if (!TryConsumeToken(TokenId.CloseParen)) return false;
                }
            }
            else if (kind == TokenId.Textimage_On)
            {
                Advance();
                if (!ParseIdentifier2(out _)) return false;
            }
            else if (kind == TokenId.With && AheadTwoIs(TokenId.OpenParen))
            {
                Advance(2);
                do
                {
                    if (!ParseTableOption(out TableOptionsNode4 option)) return false;
                    table.TableOptions.Add(option);
                } while (TryConsumeToken(TokenId.Comma));
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
            }
            else
                break;
        }

        table.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>Same statement, reached from CREATE SCHEMA's schema elements.</summary>
    private bool ParseCreateTableStatement(out CreateTableStatement7 table) => ParseCreateTable(out table);

    /// <summary>
    /// column_name data_type [ COLLATE name ] { NULL | NOT NULL | IDENTITY [ ( seed , increment ) ]
    /// | ROWGUIDCOL | SPARSE | column_constraint } ...
    /// </summary>
    private bool ParseColumnDefinition(out ColumnDefinitionNode2 column)
    {
        column = new ColumnDefinitionNode2(LookAheadToken.TextRange);
        column.SetNullability(NullabilityType.NotSpecified);
        if (!ParseIdentifier2(out SimpleName name)) return false;
        column.Name = name;
        if (!ParseDataType(out DataTypeSpecifier? type)) return false;
        column.DataType = type;

        while (true)
        {
            var kind = GetLookAheadTokenKind();
            if (kind == TokenId.Collate)
            {
                Advance();
                if (!ParseIdentifier2(out SimpleName collation)) return false;
                column.Collation = collation;
            }
            else if (kind == TokenId.Null)
            {
                Advance();
                column.SetNullability(NullabilityType.Null);
            }
            else if (AheadIsTokenSequence(TokenId.Not, TokenId.Null))
            {
                Advance(2);
                column.SetNullability(NullabilityType.NotNull);
            }
            else if (kind == TokenId.Identity)
            {
                Advance();
                column.SetIsIdentity(true);
                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                {
                    Advance();
                    if (!ParseOrExpression(out SqlExpression _)) return false;
                    if (!TryConsumeToken(TokenId.Comma)) return false;
                    if (!ParseOrExpression(out SqlExpression _)) return false;
                    if (!TryConsumeToken(TokenId.CloseParen)) return false;
                }
            }
            else if (kind == TokenId.Rowguidcol)
                Advance();
            else if (kind == TokenId.Sparse)
            {
                Advance();
                column.SetIsSparse(true);
            }
            else if (kind is TokenId.Constraint or TokenId.Primary or TokenId.Unique or TokenId.Foreign
                     or TokenId.References or TokenId.Check or TokenId.Default)
            {
                if (!ParseTableConstraint(out ColumnConstraint3 constraint)) return false;
                column.Options.Add(constraint);
            }
            else
                break;
        }

        column.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// CHECK [ NOT FOR REPLICATION ] ( search_condition ), with CHECK ahead: the condition in
    /// Operand (which the Omni converter and CreateTableStatement7 read), NOT FOR REPLICATION as
    /// the flag.
    /// </summary>
    private bool ParseCheckConstraint(out FlaggedChildNode check)
    {
        check = new FlaggedChildNode(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Check)) return false;
        if (AheadIsTokenSequence(TokenId.Not, TokenId.For, TokenId.Replication))
        {
            Advance(3);
            check.SetFlagged(true);
        }
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseOrExpression(out SqlExpression condition)) return false;
        check.Operand = condition;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        check.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// DEFAULT constant_expression [ WITH VALUES ], with DEFAULT ahead: the value in Option (which
    /// the printer and the Omni converter read); WITH VALUES is read past.
    /// </summary>
    private bool ParseDefaultConstraint(out NotForReplicationClause defaultValue)
    {
        defaultValue = new NotForReplicationClause(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Default)) return false;
        if (!ParseOrExpression(out SqlExpression value)) return false;
        defaultValue.Option = value;
        if (AheadIsTokenSequence(TokenId.With, TokenId.Values))
            Advance(2);
        defaultValue.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// CREATE [UNIQUE] [CLUSTERED | NONCLUSTERED] INDEX name ON table ( column [ASC | DESC], ... )
    /// [INCLUDE ( column, ... )] [WHERE filter] [WITH ( option, ... )] [ON filegroup | ON
    /// scheme ( column )], into the slots the SQL Server printer and the Omni converter read: the
    /// index name in KeyLength, the table in FillFactor, the keys in KeyColumns, INCLUDE in
    /// IncludeColumns, the filter in Options, the WITH options in Parameters (each read as its
    /// text), ON filegroup in WithClause, ON scheme(column) in Filter and OnClause. A COLUMNSTORE
    /// index is read as statement text.
    /// </summary>
    private bool ParseCreateIndex(out CreateIndexStatement4 index)
    {
        index = new CreateIndexStatement4(LookAheadToken.TextRange);
        var unique = TryConsumeToken(TokenId.Unique);
        index.SetUnique(unique);
        index.SetIndexKind(unique ? IndexType.Unique : IndexType.Standard);
        if (TryConsumeToken(TokenId.Clustered))
            index.SetClustered(true);
        else
            TryConsumeToken(TokenId.Nonclustered);
        if (GetLookAheadTokenKind() == TokenId.Columnstore)
            return ParseStatementText(index, false, out index);

        if (!TryConsumeToken(TokenId.Index)) return false;
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode name)) return false;
        index.KeyLength = name;
        if (!TryConsumeToken(TokenId.On)) return false;
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode table)) return false;
        index.FillFactor = table;

        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            if (!ParseSortKey(out ConstraintEntry key)) return false;
            index.KeyColumns.Add(key);
        } while (TryConsumeToken(TokenId.Comma));
        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (TryConsumeToken(TokenId.Include))
        {
            if (!TryConsumeToken(TokenId.OpenParen)) return false;
            do
            {
                if (!ParseIdentifier2(out SimpleName column)) return false;
                index.IncludeColumns.Add(column);
            } while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            if (!ParseWhereClause(out WhereClause2 filter)) return false;
            index.Options = filter;
        }

        if (GetLookAheadTokenKind() == TokenId.With && AheadTwoIs(TokenId.OpenParen))
        {
            Advance(2);
            do
            {
                if (!ParseIndexDefinition(out IndexDefinition option)) return false;
                index.Parameters.Add(option);
            } while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        if (TryConsumeToken(TokenId.On))
        {
            if (!ParseIdentifier2(out SimpleName storage)) return false;
            if (TryConsumeToken(TokenId.OpenParen))
            {
                index.Filter = storage;
                if (!ParseIdentifier2(out SimpleName column)) return false;
                index.OnClause = column;
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
            }
            else
                index.WithClause = storage;
        }

        index.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// An inline index of CREATE TABLE (or of a table type): INDEX name [UNIQUE] [CLUSTERED |
    /// NONCLUSTERED] [COLUMNSTORE] ( column [ASC | DESC], ... ) [INCLUDE ( column, ... )] [WHERE
    /// filter] [WITH ( option, ... )] [ON filegroup | ON scheme ( column )]: the name in
    /// IdentifierName, the kind as the index type, the keys in KeyColumns, INCLUDE in IncludeColumns,
    /// the filter in Tail, the WITH options in Partitions (each read as its text), the storage in
    /// Expression with its location type.
    /// </summary>
    private bool ParseTableIndexDefinition(out TableIndexDefinition index)
    {
        index = new TableIndexDefinition(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Index)) return false;
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode name)) return false;
        index.IdentifierName = name;

        var kind = TryConsumeToken(TokenId.Unique) ? IndexType.Unique : IndexType.Standard;
        if (TryConsumeToken(TokenId.Clustered))
            kind = TryConsumeToken(TokenId.Columnstore) ? IndexType.ClusteredColumnstore : IndexType.Clustered;
        else if (TryConsumeToken(TokenId.Nonclustered))
            kind = TryConsumeToken(TokenId.Columnstore) ? IndexType.NonClusteredColumnstore : IndexType.NonClustered;
        else if (TryConsumeToken(TokenId.Columnstore))
            kind = IndexType.Columnstore;
        index.SetIndexType(kind);

        if (TryConsumeToken(TokenId.OpenParen))
        {
            do
            {
                if (kind is IndexType.Columnstore or IndexType.NonClusteredColumnstore)
                {
                    if (!ParseIdentifier2(out SimpleName column)) return false;
                    index.IncludeColumns.Add(column);
                }
                else
                {
                    if (!ParseSortKey(out ConstraintEntry key)) return false;
                    index.KeyColumns.Add(key);
                }
            } while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        if (TryConsumeToken(TokenId.Include))
        {
            if (!TryConsumeToken(TokenId.OpenParen)) return false;
            do
            {
                if (!ParseIdentifier2(out SimpleName column)) return false;
                index.IncludeColumns.Add(column);
            } while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        if (TryConsumeToken(TokenId.Where))
        {
            if (!ParseOrExpression(out SqlExpression filter)) return false;
            index.Tail = filter;
        }

        if (GetLookAheadTokenKind() == TokenId.With && AheadTwoIs(TokenId.OpenParen))
        {
            Advance(2);
            do
            {
                if (!ParseIndexDefinition(out IndexDefinition option)) return false;
                index.Partitions.Add(option);
            } while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        if (TryConsumeToken(TokenId.On))
        {
            if (!ParseIdentifier2(out SimpleName storage)) return false;
            index.Expression = storage;
            index.SetLocationType(TableIndexLocationType.Filegroup);
            if (TryConsumeToken(TokenId.OpenParen))
            {
                index.SetLocationType(TableIndexLocationType.Partition);
                if (!ParseIdentifier2(out SimpleName column)) return false;
                index.FilterColumns.Add(column);
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
            }
        }

        index.EndOffset = Token.EndOffset;
        return true;
    }
}
