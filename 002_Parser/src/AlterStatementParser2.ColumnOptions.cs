/*
 * The column parts of ALTER TABLE ... ALTER COLUMN and of the materialized view options that the
 * warehouse parser calls and no file held, written from their callers (ParseAlterColumnDefinition,
 * ParseCreateMaterializedView) and the nodes they fill.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal partial class AlterStatementParser2
{
    /// <summary>
    /// One attribute of an altered column: COLLATE name, NULL, NOT NULL, [CONSTRAINT name] DEFAULT
    /// expression, IDENTITY [(seed, increment)], SPARSE, ROWGUIDCOL, FILESTREAM, MASKED [WITH (...)],
    /// ENCRYPTED WITH (...), or another attribute word (HIDDEN, PERSISTED, GENERATED ALWAYS AS ...),
    /// read as its words.
    /// </summary>
    private bool ParseAlterColumnOption(out AlterColumnNode node)
    {
        node = new AlterColumnNode(LookAheadToken.TextRange);
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Collate:
                Advance();
                // The collation name is kept in the Expression slot; there is no dedicated
                // collation slot on this node.
                if (!ParseIdentifier(out var collation)) return false;
                node.Expression = collation;
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.Collate);
                break;
            case TokenId.Null:
                Advance();
                node.SetNullability(NullabilityType.Null);
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.Null);
                break;
            case TokenId.Not:
                Advance();
                // NOT is already consumed here, so NOT followed by anything but NULL fails with
                // the stream one token further on.
                if (!TryConsumeToken(TokenId.Null)) return false;
                node.SetNullability(NullabilityType.NotNull);
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.NotNull);
                break;
            case TokenId.Constraint:
            case TokenId.Default:
                // CONSTRAINT and DEFAULT share this case. The constraint name goes into the
                // Default slot and the expression into Column; for example, "CONSTRAINT df DEFAULT
                // 0" gives Default = df and Column = 0, while "DEFAULT 0" leaves Default unset.
                if (GetLookAheadTokenKind() == TokenId.Constraint)
                {
                    Advance();
                    if (!ParseIdentifier(out var constraintName)) return false;
                    node.Default = constraintName;
                }
                if (!TryConsumeToken(TokenId.Default)) return false;
                if (!ParseExpressionPrecedence4(out var value)) return false;
                node.Column = value;
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.Default);
                break;
            case TokenId.Identity:
                Advance();
                // The optional (seed, increment) group is skipped as a whole and not kept; only
                // the item type records IDENTITY.
                if (GetLookAheadTokenKind() == TokenId.OpenParen && !SkipParenthesizedGroup()) return false;
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.Identity);
                break;
            case TokenId.Sparse:
                Advance();
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.Sparse);
                break;
            case TokenId.Rowguidcol:
                Advance();
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.RowGuidCol);
                break;
            case TokenId.Filestream:
                Advance();
                node.SetAlterItemType(AlterTableColumnDefinitionItemType.FileStream);
                break;
            case TokenId.Masked:
            case TokenId.Encrypted:
                // The item type is chosen before Advance, because after it the look-ahead has
                // moved past MASKED or ENCRYPTED.
                node.SetAlterItemType(GetLookAheadTokenKind() == TokenId.Masked
                    ? AlterTableColumnDefinitionItemType.Masked
                    : AlterTableColumnDefinitionItemType.Encrypted);
                Advance();
                // A following WITH (...) group is consumed and its settings are not kept; without
                // WITH, the bare word alone is the option.
                if (GetLookAheadTokenKind() == TokenId.With)
                {
                    Advance();
                    if (!SkipParenthesizedGroup()) return false;
                }
                break;
            // The loop consumes GENERATED and every word after it until it reaches a list
            // delimiter, START, END, or the end of input. For example, "GENERATED ALWAYS AS ROW
            // START" consumes five tokens, the last being START.
            case TokenId.Generated:
                // GENERATED ALWAYS AS ROW | TRANSACTION_ID | SEQUENCE_NUMBER START | END [HIDDEN]
                while (HasLookAheadToken && GetLookAheadTokenKind() is not (TokenId.Comma or TokenId.CloseParen
                           or TokenId.Semicolon or TokenId.Start or TokenId.End))
                    Advance();
                // Reaching a comma, close paren, semicolon or the end of input before START or END
                // fails the option.
                if (GetLookAheadTokenKind() is TokenId.Start or TokenId.End) Advance();
                else return false;
                break;
            default:
                // Any other token is taken as a one-word option and consumed, with only its range
                // kept. The delimiters and end of input return false instead, so an option loop in
                // a caller stops there.
                if (!HasLookAheadToken || GetLookAheadTokenKind() is TokenId.Comma or TokenId.CloseParen or TokenId.Semicolon)
                    return false;
                Advance();
                break;
        }
        // Token is the last consumed token, so EndOffset covers the final word or closing
        // parenthesis read above.
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// ADD | DROP followed by ROWGUIDCOL, PERSISTED, NOT FOR REPLICATION, SPARSE, HIDDEN or MASKED.
    /// </summary>
    private bool ParseColumnAlteration(out AlterColumnNode2 node)
    {
        node = new AlterColumnNode2(LookAheadToken.TextRange);
        // ADD or DROP is remembered once as a flag, and each case below maps the following word to
        // its add or drop variant.
        var add = GetLookAheadTokenKind() == TokenId.Add;
        if (!add && GetLookAheadTokenKind() != TokenId.Drop) return false;
        Advance();
        AlterColumnOptionType type;
        switch (GetLookAheadTokenKind())
        {
            // Each single-word case consumes exactly one token; for example, "DROP SPARSE" gives
            // DropSparse.
            case TokenId.Rowguidcol: Advance(); type = add ? AlterColumnOptionType.AddRowGuidCol : AlterColumnOptionType.DropRowGuidCol; break;
            case TokenId.Persisted: Advance(); type = add ? AlterColumnOptionType.AddPersisted : AlterColumnOptionType.DropPersisted; break;
            case TokenId.Sparse: Advance(); type = add ? AlterColumnOptionType.AddSparse : AlterColumnOptionType.DropSparse; break;
            case TokenId.Hidden: Advance(); type = add ? AlterColumnOptionType.AddHidden : AlterColumnOptionType.DropHidden; break;
            case TokenId.Masked:
                Advance();
                type = add ? AlterColumnOptionType.AddMasked : AlterColumnOptionType.DropMasked;
                // Only ADD MASKED may take WITH (...), and the group is skipped, not kept. After
                // DROP MASKED, a WITH is left as the look-ahead.
                if (add && GetLookAheadTokenKind() == TokenId.With)
                {
                    Advance();
                    if (!SkipParenthesizedGroup()) return false;
                }
                break;
            case TokenId.Not:
                Advance();
                // All three words NOT FOR REPLICATION are required; a missing FOR or REPLICATION
                // fails with the earlier words consumed.
                if (!TryConsumeToken(TokenId.For) || !TryConsumeToken(TokenId.Replication)) return false;
                type = add ? AlterColumnOptionType.AddNotForReplication : AlterColumnOptionType.DropNotForReplication;
                break;
            // Any other word after ADD or DROP fails, with ADD or DROP already consumed.
            default:
                return false;
        }
        node.SetOptionType(type);
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The options of CREATE MATERIALIZED VIEW: WITH ( DISTRIBUTION = HASH ( column [, ...] ) |
    /// ROUND_ROBIN ). The warehouse has no REPLICATE distribution.
    /// </summary>
    private bool ParseDistributionOption(out DistributionNode node)
    {
        node = new DistributionNode(LookAheadToken.TextRange);
        // The exact prefix WITH ( DISTRIBUTION = is required; the first missing token returns
        // false.
        if (!TryConsumeToken(TokenId.With) || !TryConsumeToken(TokenId.OpenParen)
            || !TryConsumeToken(TokenId.Distribution) || !TryConsumeToken(TokenId.Equality))
            return false;
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Hash:
                Advance();
                node.SetDistributionType(Parser.TSQL.FabricWarehouse.DistributionType.Hash);
                if (!TryConsumeToken(TokenId.OpenParen)) return false;
                // HASH needs at least one column, and the loop continues only while a comma
                // follows a name.
                do
                {
                    if (!ParseIdentifier(out var column)) return false;
                    node.Columns.Add(column);
                } while (TryConsumeToken(TokenId.Comma));
                if (!TryConsumeToken(TokenId.CloseParen)) return false;
                break;
            case TokenId.Round_Robin:
                Advance();
                node.SetDistributionType(Parser.TSQL.FabricWarehouse.DistributionType.RoundRobin);
                break;
            default:
                return false;
        }
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// PERCENTILE_CONT | PERCENTILE_DISC ( value ) WITHIN GROUP ( ORDER BY name [ASC | DESC] )
    /// OVER ( [PARTITION BY expression [, ...]] ), into the slots AstConverter.ToOmniPercentileFunction
    /// reads: the type, Value, Order (the name and its DESC flag) and Partition.
    /// </summary>
    private bool ParsePercentileFunction(out PercentileFunction node)
    {
        node = new PercentileFunction(LookAheadToken.TextRange);
        // Only PERCENTILE_DISC gives PercentileDisc; any other leading token, which is consumed
        // the same way, gives PercentileCont.
        node.SetPercentileType(GetLookAheadTokenKind() == TokenId.Percentile_Disc
            ? PercentileFunctionType.PercentileDisc
            : PercentileFunctionType.PercentileCont);
        Advance();
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        // The percentile value is one full expression and must be followed directly by the close
        // paren.
        if (!ParseOrExpression(out var value)) return false;
        node.Value = value;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (!TryConsumeToken(TokenId.Within) || !TryConsumeToken(TokenId.Group) || !TryConsumeToken(TokenId.OpenParen)
            || !TryConsumeToken(TokenId.Order) || !TryConsumeToken(TokenId.By))
            return false;
        // The ORDER BY item reuses ConstraintEntry: Constraint holds the name, and the flag is set
        // true for DESC and false for ASC. When neither is written, the flag is left as
        // constructed.
        var order = new ConstraintEntry(LookAheadToken.TextRange);
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode orderName)) return false;
        order.Constraint = orderName;
        if (GetLookAheadTokenKind() is TokenId.Asc or TokenId.Desc)
        {
            order.SetFlagged(GetLookAheadTokenKind() == TokenId.Desc);
            Advance();
        }
        // The order entry ends at the name or at its ASC or DESC word, before the close paren of
        // WITHIN GROUP.
        order.EndOffset = Token.EndOffset;
        node.Order = order;
        if (!TryConsumeToken(TokenId.CloseParen)) return false;

        if (!TryConsumeToken(TokenId.Over) || !TryConsumeToken(TokenId.OpenParen)) return false;
        // PARTITION BY is optional, so "OVER ()" leaves Partition unset.
        if (GetLookAheadTokenKind() == TokenId.Partition)
        {
            var partition = new ExpressionList2(LookAheadToken.TextRange);
            Advance();
            if (!TryConsumeToken(TokenId.By)) return false;
            // At least one partition expression is required, and the list ends at the first
            // expression not followed by a comma.
            do
            {
                if (!ParseOrExpression(out var item)) return false;
                partition.Items.Add(item);
            } while (TryConsumeToken(TokenId.Comma));
            partition.EndOffset = Token.EndOffset;
            node.Partition = partition;
        }
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// A database file spec: ( NAME = logical_name, FILENAME = 'path', SIZE = n [unit],
    /// MAXSIZE = n [unit] | UNLIMITED, FILEGROWTH = n [unit | %] ), the items in any order.
    /// </summary>
    private bool ParseFileSpec(out SizeSpecNode2 node)
    {
        node = new SizeSpecNode2(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            // The option word is consumed before the equals sign whatever it is. The switch uses
            // the remembered kind, so an unknown word fails only after "=" has been read.
            var kind = GetLookAheadTokenKind();
            Advance();
            if (!TryConsumeToken(TokenId.Equality)) return false;
            switch (kind)
            {
                case TokenId.Name:
                    // Writing an item twice is accepted, and the later value replaces the earlier
                    // one in its slot.
                    if (!ParseStringLiteralOperand(out var logicalName)) return false;
                    node.LogicalName = logicalName;
                    break;
                case TokenId.Filename:
                    if (!ParseStringLiteralOperand(out var fileName)) return false;
                    node.FileName = fileName;
                    break;
                case TokenId.Size:
                    if (!ParseNameLiteral(out var size)) return false;
                    node.Size = size;
                    // The unit is read by ParseSizeUnit directly after the number.
                    node.SetInitialSizeUnit(ParseSizeUnit());
                    break;
                case TokenId.Maxsize:
                    // UNLIMITED marks the spec unbounded and leaves SizeLimit unset. The break
                    // exits the switch, so the comma loop still continues.
                    if (GetLookAheadTokenKind() == TokenId.Unlimited)
                    {
                        Advance();
                        node.SetUnbounded(true);
                        break;
                    }
                    if (!ParseNameLiteral(out var limit)) return false;
                    node.SizeLimit = limit;
                    node.SetMaxSizeUnit(ParseSizeUnit());
                    break;
                case TokenId.Filegrowth:
                    if (!ParseNameLiteral(out var growth)) return false;
                    node.GrowthRate = growth;
                    // Growable is set whenever FILEGROWTH appears. For example, "FILEGROWTH = 10%"
                    // sets GrowthRate to 10 and consumes the percent sign without calling
                    // SetGrowthUnit, so a percentage shows only as an unset growth unit.
                    node.SetGrowable(true);
                    if (GetLookAheadTokenKind() == TokenId.PercentageSign) Advance();
                    else node.SetGrowthUnit(ParseSizeUnit());
                    break;
                default:
                    return false;
            }
        } while (TryConsumeToken(TokenId.Comma));
        // Items repeat while commas follow, and the spec must end with a close paren.
        if (!TryConsumeToken(TokenId.CloseParen)) return false;
        node.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// One option of ALTER DATABASE ... SET (read as its text: the option word, = and its value or
    /// parenthesized settings), into the node the statement's Files list holds.
    /// </summary>
    private bool ParseDatabaseOption(out CreateTableStatement node) => ReadItemText(new CreateTableStatement(LookAheadToken.TextRange), out node);

    /// <summary>
    /// One or more comma-separated expressions, read from the look-ahead (no leading token is
    /// skipped; the callers consume their own parentheses or BY).
    /// </summary>
    private bool ParseExpressionList(out System.Collections.Generic.List<SqlExpression> expressions)
    {
        // The list is created first, so on failure the out list still holds the expressions parsed
        // before the failing one. At least one expression is required, and parsing stops at the
        // first expression not followed by a comma.
        expressions = new System.Collections.Generic.List<SqlExpression>();
        do
        {
            if (!ParseOrExpression(out var expression)) return false;
            expressions.Add(expression);
        } while (TryConsumeToken(TokenId.Comma));
        return true;
    }
}
