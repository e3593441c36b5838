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
}
