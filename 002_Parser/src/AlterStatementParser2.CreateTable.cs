/*
 * CREATE TABLE of the warehouse dialect, written from CreateTableStatement3 and its readers (the
 * printer's PrintCreateTable, the partition analyzer, the binder and the Omni transformer). The
 * dispatch leaves TABLE as the look-ahead. Forms:
 *   CREATE TABLE name ( item, ... ) [WITH ( warehouse option, ... )]   -> Standard
 *   CREATE TABLE name [WITH ( ... )] AS SELECT ...                      -> Select (query in Options)
 *   CREATE TABLE name AS CLONE OF source                                -> Clone (source in SchemaName)
 * An item is a column (name type [COLLATE c] [NULL | NOT NULL] [IDENTITY [(seed, increment)]]
 * [[CONSTRAINT n] DEFAULT expr] [[CONSTRAINT n] PRIMARY KEY | UNIQUE [NONCLUSTERED | CLUSTERED]
 * [NOT ENFORCED]]) or a table constraint ([CONSTRAINT n] PRIMARY KEY | UNIQUE [NONCLUSTERED |
 * CLUSTERED] (column [ASC | DESC], ...) [NOT ENFORCED]). The warehouse options are the clustering,
 * DISTRIBUTION, PARTITION and LOCATION options that ParseWarehouseTableOption reads; the
 * clustering, PARTITION and LOCATION readers are here too:
 *   CLUSTERED COLUMNSTORE INDEX [ORDER (col, ...)] | CLUSTERED INDEX (col [ASC | DESC], ...) | HEAP
 *   | CLUSTER BY (col, ...)
 *   PARTITION ( col RANGE [LEFT | RIGHT] FOR VALUES ( value, ... ) )   (RIGHT unless LEFT is written)
 *   LOCATION = name   (the name is not kept: the node has no slot for it)
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.FabricWarehouse;

internal partial class AlterStatementParser2
{
    private bool ParseCreateTable(out CreateTableStatement3 node)
    {
        node = new CreateTableStatement3(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Table)) return false;
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode name)) return false;
        node.TableName = name;
        node.SetTableType(CreateTableType.Standard);

        bool hasItems = false;
        if (GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            Advance();
            do
            {
                if (!ParseCreateTableItem(out TableItem item)) return false;
                node.Columns.Add(item);
            }
            while (TryConsumeToken(TokenId.Comma));

            if (!TryConsumeToken(TokenId.CloseParen)) return false;
            hasItems = true;
        }

        if (GetLookAheadTokenKind() == TokenId.With)
        {
            if (!ParseWarehouseTableOptions(out ItemListNode5 options)) return false;
            node.IdentityOption = options;
        }

        if (GetLookAheadTokenKind() == TokenId.As)
        {
            Advance();
            if (TryConsumeToken(TokenId.Clone))
            {
                if (!TryConsumeToken(TokenId.Of)) return false;
                if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode source)) return false;
                node.SchemaName = source;
                node.SetTableType(CreateTableType.Clone);
            }
            else
            {
                if (!ParseQueryStatement(out SelectStatement select)) return false;
                node.Options = select;
                node.SetTableType(CreateTableType.Select);
            }
        }
        else if (!hasItems)
        {
            return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateTableItem(out TableItem item)
    {
        item = new TableItem(LookAheadToken.TextRange);
        if (GetLookAheadTokenKind() is TokenId.Constraint or TokenId.Primary or TokenId.Unique)
        {
            if (!ParseCreateTableConstraint(out FlagStatement constraint)) return false;
            item.Options = constraint;
            item.SetItemType(TableItemType.Constraint);
        }
        else
        {
            if (!ParseCreateTableColumn(out ColumnDefinitionNode2 column)) return false;
            item.DefaultValue = column;
            item.SetItemType(TableItemType.ColumnDefinition);
        }

        item.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseCreateTableColumn(out ColumnDefinitionNode2 column)
    {
        column = new ColumnDefinitionNode2(LookAheadToken.TextRange);
        if (!ParseIdentifier(out SimpleName name)) return false;
        column.Name = name;
        if (!ParseDataType(out DataTypeReference type)) return false;
        column.DataType = type;
        column.SetNullability(NullabilityType.NotSpecified);

        while (true)
        {
            switch (GetLookAheadTokenKind())
            {
                case TokenId.Collate:
                    Advance();
                    if (!ParseIdentifier(out SimpleName collation)) return false;
                    column.Collation = collation;
                    continue;
                case TokenId.Null:
                    Advance();
                    column.SetNullability(NullabilityType.Null);
                    continue;
                case TokenId.Not when AheadIsTokenSequence(TokenId.Not, TokenId.Null):
                    Advance();
                    Advance();
                    column.SetNullability(NullabilityType.NotNull);
                    continue;
                case TokenId.Identity:
                    Advance();
                    column.SetIsIdentity(true);
                    var identity = new FramePair(Token.TextRange);
                    if (TryConsumeToken(TokenId.OpenParen))
                    {
                        if (!ParseOrExpression(out SqlExpression seed)) return false;
                        identity.LowerBound = seed;
                        if (!TryConsumeToken(TokenId.Comma)) return false;
                        if (!ParseOrExpression(out SqlExpression increment)) return false;
                        identity.UpperBound = increment;
                        if (!TryConsumeToken(TokenId.CloseParen)) return false;
                    }

                    identity.EndOffset = Token.EndOffset;
                    column.Extra = identity;
                    continue;
                case TokenId.Constraint:
                case TokenId.Default:
                case TokenId.Primary:
                case TokenId.Unique:
                    if (!ParseCreateTableColumnConstraint(out ColumnConstraintNode constraint)) return false;
                    column.Options.Add(constraint);
                    continue;
            }

            break;
        }

        column.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A named or unnamed DEFAULT, PRIMARY KEY or UNIQUE of one column; the default expression
    /// goes into Reference.Option, where the Omni converter reads it.
    /// </summary>
    private bool ParseCreateTableColumnConstraint(out ColumnConstraintNode constraint)
    {
        constraint = new ColumnConstraintNode(LookAheadToken.TextRange);
        if (TryConsumeToken(TokenId.Constraint))
        {
            if (!ParseIdentifier(out SimpleName constraintName)) return false;
            constraint.Expression = new FullyQualifiedNameNode(constraintName);
        }

        switch (GetLookAheadTokenKind())
        {
            case TokenId.Default:
                Advance();
                if (!ParseExpressionPrecedence4(out SqlExpression value)) return false;
                constraint.SetConstraintType(ColumnConstraintType.Default);
                constraint.Reference = new NotForReplicationClause(value.TextRange) { Option = value };
                break;
            case TokenId.Primary:
                Advance();
                if (!TryConsumeToken(TokenId.Key)) return false;
                constraint.SetConstraintType(ColumnConstraintType.PrimaryKey);
                SkipKeyClusteringAndEnforcement();
                break;
            case TokenId.Unique:
                Advance();
                constraint.SetConstraintType(ColumnConstraintType.UniqueKey);
                SkipKeyClusteringAndEnforcement();
                break;
            default:
                return false;
        }

        constraint.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A table constraint is a FlagStatement, as the binder and the Omni transformer take it: the
    /// kind, the name in Expression, the key columns, and the flag set unless NOT ENFORCED is written.
    /// </summary>
    private bool ParseCreateTableConstraint(out FlagStatement constraint)
    {
        constraint = new FlagStatement(LookAheadToken.TextRange);
        if (TryConsumeToken(TokenId.Constraint))
        {
            if (!ParseIdentifier(out SimpleName constraintName)) return false;
            constraint.Expression = new FullyQualifiedNameNode(constraintName);
        }

        if (TryConsumeToken(TokenId.Primary))
        {
            if (!TryConsumeToken(TokenId.Key)) return false;
            constraint.SetConstraintType(TableConstraintType.PrimaryKey);
        }
        else if (TryConsumeToken(TokenId.Unique))
        {
            constraint.SetConstraintType(TableConstraintType.UniqueKey);
        }
        else
        {
            return false;
        }

        if (GetLookAheadTokenKind() is TokenId.Clustered or TokenId.Nonclustered)
        {
            Advance();
        }

        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode keyColumn)) return false;
            bool descending = GetLookAheadTokenKind() == TokenId.Desc;
            if (GetLookAheadTokenKind() is TokenId.Asc or TokenId.Desc)
            {
                Advance();
            }

            constraint.Columns.Add(ConstraintEntry.Create(keyColumn, descending));
        }
        while (TryConsumeToken(TokenId.Comma));

        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        SkipKeyClusteringAndEnforcement();
        // The helper reads ENFORCED only after NOT, so a last token ENFORCED means NOT ENFORCED.
        constraint.SetIsEnabled((TokenId)Token.Id != TokenId.Enforced);
        constraint.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// CLUSTERED / NONCLUSTERED and NOT ENFORCED after a key carry nothing the tree keeps.
    /// </summary>
    private void SkipKeyClusteringAndEnforcement()
    {
        if (GetLookAheadTokenKind() is TokenId.Clustered or TokenId.Nonclustered)
        {
            Advance();
        }

        if (AheadIsTokenSequence(TokenId.Not, TokenId.Enforced))
        {
            Advance();
            Advance();
        }
    }

    private bool ParseClusteringOptions(out ClusteringOptionsNode node)
    {
        node = new ClusteringOptionsNode(LookAheadToken.TextRange);
        if (TryConsumeToken(TokenId.Heap))
        {
            node.SetClusteringType(ClusteringTableOptionType.Heap);
        }
        else if (TryConsumeToken(TokenId.Cluster))
        {
            if (!TryConsumeToken(TokenId.By) || !ParseParenthesizedNames(node.Columns)) return false;
            node.SetClusteringType(ClusteringTableOptionType.ClusterBy);
        }
        else if (TryConsumeToken(TokenId.Clustered))
        {
            if (TryConsumeToken(TokenId.Columnstore))
            {
                if (!TryConsumeToken(TokenId.Index)) return false;
                node.SetClusteringType(ClusteringTableOptionType.ColumnstoreIndex);
                if (TryConsumeToken(TokenId.Order))
                {
                    if (!ParseParenthesizedNames(node.Columns)) return false;
                    node.SetClusteringType(ClusteringTableOptionType.ColumnsIndexOrder);
                }
            }
            else
            {
                if (!TryConsumeToken(TokenId.Index) || !TryConsumeToken(TokenId.OpenParen)) return false;
                do
                {
                    if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode column)) return false;
                    bool descending = GetLookAheadTokenKind() == TokenId.Desc;
                    if (GetLookAheadTokenKind() is TokenId.Asc or TokenId.Desc)
                    {
                        Advance();
                    }

                    node.Options.Add(ConstraintEntry.Create(column, descending));
                }
                while (TryConsumeToken(TokenId.Comma));

                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                node.SetClusteringType(ClusteringTableOptionType.ClusteredIndex);
            }
        }
        else
        {
            return false;
        }

        node.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseParenthesizedNames(OwnedList<SimpleName> names)
    {
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            if (!ParseIdentifier(out SimpleName name)) return false;
            names.Add(name);
        }
        while (TryConsumeToken(TokenId.Comma));

        return TryConsumeToken(TokenId.CloseParen);
    }

    private bool ParsePartitionRange(out PartitionRangeNode2 node)
    {
        node = new PartitionRangeNode2(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Partition) || !TryConsumeToken(TokenId.OpenParen)) return false;
        if (!ParseIdentifier(out SimpleName boundary)) return false;
        node.Boundary = boundary;
        if (!TryConsumeToken(TokenId.Range)) return false;
        node.SetRangeType(TryConsumeToken(TokenId.Left) ? PartitionRangeType.Left : PartitionRangeType.Right);
        TryConsumeToken(TokenId.Right);
        if (!TryConsumeToken(TokenId.For) || !TryConsumeToken(TokenId.Values) || !TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            if (!ParseOrExpression(out SqlExpression value)) return false;
            node.Values.Add(value);
        }
        while (TryConsumeToken(TokenId.Comma));

        if (!TryConsumeToken(TokenId.CloseParen) || !TryConsumeToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    private bool ParseLocation(out PlaceholderNode2 node)
    {
        node = new PlaceholderNode2(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Location) || !TryConsumeToken(TokenId.Equality) || !ParseIdentifier(out _)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A column added by ALTER TABLE ... ADD (ParseTableItem): name and type in NameNode and
    /// SchemaNode, the slots the printer and the Omni converter read; its options ([NOT] NULL,
    /// [CONSTRAINT name] DEFAULT value, ...) one each in HeaderItems (ParseAlterColumnOption).
    /// </summary>
    private bool ParseColumnDefinition(out ClauseListNode2 column)
    {
        column = new ClauseListNode2(LookAheadToken.TextRange);
        if (!ParseIdentifier(out SimpleName name)) return false;
        column.NameNode = name;
        if (!ParseDataType(out DataTypeReference type)) return false;
        column.SchemaNode = type;
        while (AlterColumnOptionStartTokens[(int)LookAheadToken.Id] != 0 || AheadIsTokenSequence(TokenId.Not, TokenId.Null)
               || AheadIsTokenSequence(TokenId.Default) || AheadIsTokenSequence(TokenId.Constraint, TokenId.Identifier, TokenId.Default))
        {
            if (!ParseAlterColumnOption(out AlterColumnNode option)) return false;
            column.HeaderItems.Add(option);
        }
        column.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>WITH ( warehouse option, ... ) of CREATE TABLE; the look-ahead is WITH.</summary>
    private bool ParseWarehouseTableOptions(out ItemListNode5 options)
    {
        Advance();
        options = null;
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        options = new ItemListNode5(Token.TextRange);
        do
        {
            if (!ParseWarehouseTableOption(out WarehouseTableOptions option)) return false;
            options.Items.Add(option);
        }
        while (TryConsumeToken(TokenId.Comma));

        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        options.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// For the partition analyzer (Partitions.GetPartitionTextRange): reads CREATE TABLE name and
    /// then only the WITH ( warehouse option, ... ) list that follows the name; false when there
    /// is none or it does not parse. What comes after the list is not read.
    /// </summary>
    internal bool IsWithOption(out ItemListNode5? options)
    {
        options = null;
        if (!TryConsumeToken(TokenId.Create) || !TryConsumeToken(TokenId.Table)) return false;
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode _)) return false;
        if (GetLookAheadTokenKind() != TokenId.With) return false;
        if (!ParseWarehouseTableOptions(out ItemListNode5 list)) return false;
        options = list;
        return true;
    }
}
