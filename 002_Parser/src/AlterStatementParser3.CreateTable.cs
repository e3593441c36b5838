/*
 * CREATE TABLE of the Sybase parser (TABLE ahead): the table name, its items (columns, table
 * constraints, inline indexes, read by ParseTableElement into the statement's Columns), then an
 * optional ON segment. A column reads its name, data type (TryParseDataType) or computed
 * expression, and its options: COLLATE, NULL / NOT NULL, IDENTITY, and column constraints
 * (the class's ParseTableConstraint into Options), in the slots of ColumnDefinitionNode2 the T-SQL printers
 * and binders read.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser3
{
    /// <summary>
    /// TABLE name ( item [ , ... ] ) [ ON segment ], TABLE ahead. A name starting with # is a
    /// temporary table (also flagged through SetIsTemporary).
    /// </summary>
    private bool ParseCreateTable(out CreateTableStatement4 table)
    {
        table = new CreateTableStatement4(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Table)) return false;
        if (!ParseMultipartName(out FullyQualifiedNameNode name)) return false;
        table.Name = name;
        table.SetIsTemporary(name.GetObjectName4().StartsWith('#'));
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            if (!ParseTableElement(out TableColumnDefinition item)) return false;
            table.Columns.Add(item);
        }
        while (TryConsumeToken(TokenId.Comma));
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        if (GetLookAheadTokenKind() == TokenId.On)
        {
            Advance();
            if (!ParseIdentifier2(out SimpleName segment)) return false;
            table.Anchor = segment;
        }
        table.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// name { data_type | AS computed_expression } [ COLLATE name | NULL | NOT NULL | IDENTITY
    /// [ ( seed , increment ) ] | column_constraint ] ...: a computed column's expression in
    /// Collation, the collation name in ComputedExpression, IDENTITY's seed and increment in Extra.
    /// </summary>
    private bool ParseColumnDefinition(out ColumnDefinitionNode2 column)
    {
        column = new ColumnDefinitionNode2(LookAheadToken.TextRange);
        column.SetNullability(NullabilityType.NotSpecified);
        if (!ParseIdentifier2(out SimpleName name)) return false;
        column.Name = name;
        if (TryConsumeToken(TokenId.As))
        {
            if (!ParseBooleanExpression(out SqlExpression computed)) return false;
            column.Collation = computed;
        }
        else
        {
            if (!TryParseDataType(out DataTypeSpec type)) return false;
            column.DataType = type;
        }

        while (true)
        {
            var kind = GetLookAheadTokenKind();
            if (kind == TokenId.Collate)
            {
                Advance();
                if (!ParseIdentifier2(out SimpleName collation)) return false;
                column.ComputedExpression = collation;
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
                var identity = new FramePair(Token.TextRange);
                if (GetLookAheadTokenKind() == TokenId.OpenParen)
                {
                    Advance();
                    if (!ParseBooleanExpression(out SqlExpression seed)) return false;
                    identity.LowerBound = seed;
                    if (!TryConsumeToken(TokenId.Comma)) return false;
                    if (!ParseBooleanExpression(out SqlExpression increment)) return false;
                    identity.UpperBound = increment;
                    if (!TryConsumeToken(TokenId.CloseParen)) return false;
                }
                identity.EndOffset = Token.EndOffset;
                column.Extra = identity;
            }
            else if (kind is TokenId.Constraint or TokenId.Primary or TokenId.Unique or TokenId.Foreign
                     or TokenId.References or TokenId.Check or TokenId.Default)
            {
                if (!ParseTableConstraint(out ColumnDefinition2 constraint)) return false;
                column.Options.Add(constraint);
            }
            else
                break;
        }

        column.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// CHECK [ NOT FOR REPLICATION ] ( search_condition ), CHECK ahead: the condition in Operand,
    /// NOT FOR REPLICATION as the flag.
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
        if (!ParseBooleanExpression(out SqlExpression condition)) return false;
        check.Operand = condition;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        check.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// [ UNIQUE ] [ CLUSTERED | NONCLUSTERED ] INDEX name ON table ( column [ ASC | DESC ] [ , ... ] )
    /// [ INCLUDE ( column [ , ... ] ) ] [ WHERE filter ] [ WITH ( option [ , ... ] ) ]
    /// [ ON segment | ON scheme ( column ) ], the index kind ahead: the name in LowBoundary, the
    /// table in HighBoundary, CLUSTERED as the flag the printer reads through GetIsUnique and
    /// GetIsClustered, ON segment in Filegroup, ON scheme ( column ) in TableName and DataSpace.
    /// </summary>
    private bool ParseCreateIndex(out IndexDefinition3 index)
    {
        index = new IndexDefinition3(LookAheadToken.TextRange);
        index.SetIndexType(TryConsumeToken(TokenId.Unique) ? IndexType.Unique : IndexType.Standard);
        if (TryConsumeToken(TokenId.Clustered))
        {
            index.SetIsUnique(true);
            index.SetIsClustered(true);
        }
        else
            TryConsumeToken(TokenId.Nonclustered);
        if (!TryConsumeToken(TokenId.Index)) return false;
        if (!ParseMultipartName(out FullyQualifiedNameNode name)) return false;
        index.LowBoundary = name;
        if (!TryConsumeToken(TokenId.On)) return false;
        if (!ParseMultipartName(out FullyQualifiedNameNode table)) return false;
        index.HighBoundary = table;
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            if (!ParseSortKey(out ConstraintEntry key)) return false;
            index.KeyColumns.Add(key);
        }
        while (TryConsumeToken(TokenId.Comma));
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        if (TryConsumeToken(TokenId.Include))
        {
            if (!TryConsumeToken(TokenId.OpenParen)) return false;
            do
            {
                if (!ParseIdentifier2(out SimpleName column)) return false;
                index.IncludeColumns.Add(column);
            }
            while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        if (TryConsumeToken(TokenId.Where))
        {
            if (!ParseBooleanExpression(out SqlExpression filter)) return false;
            index.PartitionSchemeRef = WhereClause2.CreateExpressionWhere(filter);
        }
        if (AheadIsTokenSequence(TokenId.With, TokenId.OpenParen))
        {
            Advance(2);
            do
            {
                if (!ParseIndexOption(out IndexDefinition option)) return false;
                index.IndexOptions.Add(option);
            }
            while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        if (TryConsumeToken(TokenId.On))
        {
            if (!ParseIdentifier2(out SimpleName storage)) return false;
            if (TryConsumeToken(TokenId.OpenParen))
            {
                if (!ParseIdentifier2(out SimpleName column)) return false;
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                index.TableName = storage;
                index.DataSpace = column;
            }
            else
                index.Filegroup = storage;
        }
        index.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// ON segment after a key constraint (ON ahead): the segment's name in Second, where the
    /// printer reads it. Read as text, the item ran past the statement's end when no comma or
    /// closing parenthesis followed (as in ALTER TABLE ... ADD CONSTRAINT ... ON segment).
    /// </summary>
    private bool ParseIndexReference(out PairNode node)
    {
        node = new PairNode(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.On) || !ParseIdentifier2(out SimpleName segment)) return false;
        node.Second = segment;
        node.EndOffset = Token.EndOffset;
        return true;
    }
}
