/*
 * CREATE TABLE of the SQL Server parser, which its dispatch and schema elements call and no file
 * held: the table name, the parenthesized table items (columns, table constraints, inline
 * indexes, column sets, PERIOD FOR SYSTEM_TIME: ParseTableItem), then ON filegroup or partition
 * scheme (kept in Partition), TEXTIMAGE_ON (read past) and WITH ( table_option [ , ... ] ).
 * The column definition fills the ColumnDefinitionNode2 that CreateTableStatement7 reads back
 * (name, type, collation, nullability, IDENTITY, ROWGUIDCOL, SPARSE and the column constraints),
 * and the CHECK and DEFAULT constraints the column and table constraint parsers call. Also CREATE
 * INDEX, the inline table INDEX (TableIndexDefinition), the index options of WITH ( ... )
 * (IndexDefinition) and CREATE TYPE.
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
    /// column_name { data_type | AS computed_expression [PERSISTED] } [ COLLATE name ] { NULL | NOT
    /// NULL | IDENTITY [ ( seed , increment ) ] | ROWGUIDCOL | SPARSE | column_constraint } ..., in
    /// the slots the T-SQL printer and the Omni converter read: a computed column's expression in
    /// Collation (with no DataType), the collation name in ComputedExpression, IDENTITY's seed and
    /// increment in Extra.
    /// </summary>
    private bool ParseColumnDefinition(out ColumnDefinitionNode2 column)
    {
        column = new ColumnDefinitionNode2(LookAheadToken.TextRange);
        column.SetNullability(NullabilityType.NotSpecified);
        if (!ParseIdentifier2(out SimpleName name)) return false;
        column.Name = name;
        if (TryConsumeToken(TokenId.As))
        {
            if (!ParseOrExpression(out SqlExpression computed)) return false;
            column.Collation = computed;
            if (TryConsumeToken(TokenId.Persisted))
                column.SetIsPersisted(true);
        }
        else
        {
            if (!ParseDataType(out DataTypeSpecifier? type)) return false;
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
                    if (!ParseOrExpression(out SqlExpression seed)) return false;
                    identity.LowerBound = seed;
                    if (!TryConsumeToken(TokenId.Comma)) return false;
                    if (!ParseOrExpression(out SqlExpression increment)) return false;
                    identity.UpperBound = increment;
                    if (!TryConsumeToken(TokenId.CloseParen)) return false;
                }
                identity.EndOffset = Token.EndOffset;
                column.Extra = identity;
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
        if (!ParseComparisonExpression(out SqlExpression value)) return false;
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
    /// index has the kind Columnstore and may leave out the key list (ORDER is not read).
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
        if (TryConsumeToken(TokenId.Columnstore))
            index.SetIndexKind(IndexType.Columnstore);

        if (!TryConsumeToken(TokenId.Index)) return false;
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode name)) return false;
        index.KeyLength = name;
        if (!TryConsumeToken(TokenId.On)) return false;
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode table)) return false;
        index.FillFactor = table;

        if (index.GetIndexKind() != IndexType.Columnstore || GetLookAheadTokenKind() == TokenId.OpenParen)
        {
            if (!TryConsumeToken(TokenId.OpenParen)) return false;
            do
            {
                if (!ParseSortKey(out ConstraintEntry key)) return false;
                index.KeyColumns.Add(key);
            } while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }

        if (TryConsumeToken(TokenId.Include) && !ParseNameList(index.IncludeColumns)) return false;

        if (GetLookAheadTokenKind() == TokenId.Where)
        {
            if (!ParseWhereClause(out WhereClause2 filter)) return false;
            index.Options = filter;
        }

        if (!ParseIndexOptions(index.Parameters)) return false;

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

        if (TryConsumeToken(TokenId.Include) && !ParseNameList(index.IncludeColumns)) return false;

        if (TryConsumeToken(TokenId.Where))
        {
            if (!ParseOrExpression(out SqlExpression filter)) return false;
            index.Tail = filter;
        }

        if (!ParseIndexOptions(index.Partitions)) return false;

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

    /// <summary>( name [, name ...] ) into names.</summary>
    private bool ParseNameList(OwnedList<SimpleName> names)
    {
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            if (!ParseIdentifier2(out SimpleName name)) return false;
            names.Add(name);
        } while (TryConsumeToken(TokenId.Comma));
        return TryConsumeToken(TokenId.CloseParen);
    }

    /// <summary>An index's WITH ( option [, option ...] ), when WITH ( follows; each option read as its text.</summary>
    private bool ParseIndexOptions(OwnedList<IndexDefinition> options)
    {
        if (GetLookAheadTokenKind() != TokenId.With || !AheadTwoIs(TokenId.OpenParen))
            return true;
        Advance(2);
        do
        {
            if (!ParseIndexDefinition(out IndexDefinition option)) return false;
            options.Add(option);
        } while (TryConsumeToken(TokenId.Comma));
        return TryConsumeToken(TokenId.CloseParen);
    }

    /// <summary>
    /// One index option of WITH ( ... ), NAME = value, into the slot the T-SQL printer reads for its
    /// kind: the ON/OFF value of PAD_INDEX in Compression, IGNORE_DUP_KEY in Filegroup,
    /// ALLOW_ROW_LOCKS in Partition, ALLOW_PAGE_LOCKS in PrimaryKey, SORT_IN_TEMPDB in Sort,
    /// STATISTICS_NORECOMPUTE in Padding, STATISTICS_INCREMENTAL in Fillfactor,
    /// OPTIMIZE_FOR_SEQUENTIAL_KEY in Filestream, XML_COMPRESSION in IgnoreDup (its ON PARTITIONS
    /// list in IncludeColumns), DROP_EXISTING in Rebuild and ONLINE in LockOption; the number of
    /// COMPRESSION_DELAY, FILLFACTOR, MAXDOP and MAX_DURATION in Table; DATA_COMPRESSION as the
    /// compression type with its ON PARTITIONS list in Columns. Any other option is read as its
    /// text.
    /// </summary>
    private bool ParseIndexDefinition(out IndexDefinition option)
    {
        option = new IndexDefinition(LookAheadToken.TextRange);
        var kind = GetLookAheadTokenKind();
        IndexOptionType type = kind switch
        {
            TokenId.Pad_Index => IndexOptionType.PadIndex,
            TokenId.Ignore_Dup_Key => IndexOptionType.IgnoreDupKey,
            TokenId.Allow_Row_Locks => IndexOptionType.AllowRowLocks,
            TokenId.Allow_Page_Locks => IndexOptionType.AllowPageLocks,
            TokenId.Sort_In_Tempdb => IndexOptionType.SortInTempDB,
            TokenId.Statistics_Norecompute => IndexOptionType.StatisticsNoRecompute,
            TokenId.Statistics_Incremental => IndexOptionType.StatisticsIncremental,
            TokenId.Optimize_For_Sequential_Key => IndexOptionType.OptimizeForSequentialKey,
            TokenId.Xml_Compression => IndexOptionType.XmlCompression,
            TokenId.Drop_Existing => IndexOptionType.DropExisting,
            TokenId.Online => IndexOptionType.Online,
            TokenId.Compression_Delay => IndexOptionType.CompressionDelay,
            TokenId.Fillfactor => IndexOptionType.FillFactor,
            TokenId.Maxdop => IndexOptionType.MaxDop,
            TokenId.Max_Duration => IndexOptionType.MaxDuration,
            TokenId.Data_Compression => IndexOptionType.DataCompression,
            _ => IndexOptionType.Invalid,
        };
        if (type == IndexOptionType.Invalid || !AheadTwoIs(TokenId.Equality))
            return ReadItemText(option, out option);

        Advance(2);
        option.SetOptionType(type);
        switch (type)
        {
            case IndexOptionType.CompressionDelay:
            case IndexOptionType.FillFactor:
            case IndexOptionType.MaxDop:
            case IndexOptionType.MaxDuration:
            {
                if (!ParseOrExpression(out SqlExpression value)) return false;
                option.Table = value;
                TryConsumeToken(TokenId.Minutes);
                break;
            }
            case IndexOptionType.DataCompression:
            {
                DataCompressionType compression = GetLookAheadTokenKind() switch
                {
                    TokenId.None => DataCompressionType.None,
                    TokenId.Row => DataCompressionType.Row,
                    TokenId.Page => DataCompressionType.Page,
                    TokenId.Columnstore => DataCompressionType.Columnstore,
                    TokenId.Columnstore_Archive => DataCompressionType.ColumnstoreArchive,
                    _ => DataCompressionType.Invalid,
                };
                if (compression == DataCompressionType.Invalid) return false;
                Advance();
                option.SetCompressionType(compression);
                if (!ParseCompressionPartitions(option.Columns)) return false;
                break;
            }
            default:
            {
                if (!ParseOnOffOption(out OnOffOptionNode value)) return false;
                switch (type)
                {
                    case IndexOptionType.PadIndex: option.Compression = value; break;
                    case IndexOptionType.IgnoreDupKey: option.Filegroup = value; break;
                    case IndexOptionType.AllowRowLocks: option.Partition = value; break;
                    case IndexOptionType.AllowPageLocks: option.PrimaryKey = value; break;
                    case IndexOptionType.SortInTempDB: option.Sort = value; break;
                    case IndexOptionType.StatisticsNoRecompute: option.Padding = value; break;
                    case IndexOptionType.StatisticsIncremental: option.Fillfactor = value; break;
                    case IndexOptionType.OptimizeForSequentialKey: option.Filestream = value; break;
                    case IndexOptionType.DropExisting: option.Rebuild = value; break;
                    case IndexOptionType.Online: option.LockOption = value; break;
                    case IndexOptionType.XmlCompression:
                        option.IgnoreDup = value;
                        if (!ParseCompressionPartitions(option.IncludeColumns)) return false;
                        break;
                }
                break;
            }
        }

        option.EndOffset = Token.EndOffset;
        return true;
    }

    /// <summary>
    /// The optional ON PARTITIONS ( n | n TO m [, ...] ) of a compression option: each number or
    /// range a PairNode11 (First, and Second for the end of a range).
    /// </summary>
    private bool ParseCompressionPartitions(OwnedList<PairNode11> partitions)
    {
        if (!AheadIsTokenSequence(TokenId.On, TokenId.Partitions))
            return true;
        Advance(2);
        if (!TryConsumeToken(TokenId.OpenParen)) return false;
        do
        {
            var range = new PairNode11(LookAheadToken.TextRange);
            if (!ParseOrExpression(out SqlExpression first)) return false;
            range.First = first;
            if (TryConsumeToken(TokenId.To))
            {
                if (!ParseOrExpression(out SqlExpression last)) return false;
                range.Second = last;
            }
            range.EndOffset = Token.EndOffset;
            partitions.Add(range);
        } while (TryConsumeToken(TokenId.Comma));
        return TryConsumeToken(TokenId.CloseParen);
    }

    /// <summary>
    /// CREATE TYPE (the look-ahead is TYPE): name FROM base_type [NULL | NOT NULL] (the base type in
    /// Parameters, NOT NULL as a true nullability flag, as the printer and the Omni converter read
    /// it), name AS TABLE ( table items ) (the items in Members), or name EXTERNAL NAME
    /// assembly.class (First and Second).
    /// </summary>
    private bool ParseCreateType(out CreateTypeNode type)
    {
        type = new CreateTypeNode(LookAheadToken.TextRange);
        if (!TryConsumeToken(TokenId.Type)) return false;
        if (!ParseMultiPartIdentifier(out FullyQualifiedNameNode name)) return false;
        type.Name = name;

        if (TryConsumeToken(TokenId.From))
        {
            type.SetTypeKind(TypeType.BaseTypeDerivation);
            if (!ParseDataType(out DataTypeSpecifier? baseType)) return false;
            type.Parameters = baseType;
            if (TryConsumeToken(TokenId.Null))
                type.SetNullable(false);
            else if (TryConsumeTokenSequence(TokenId.Not, TokenId.Null))
                type.SetNullable(true);
        }
        else if (TryConsumeTokenSequence(TokenId.As, TokenId.Table))
        {
            type.SetTypeKind(TypeType.Table);
            if (!TryConsumeToken(TokenId.OpenParen)) return false;
            do
            {
                if (GetLookAheadTokenKind() == TokenId.CloseParen) break;
                if (!ParseTableItem(out ColumnDefinitionNode4 member)) return false;
                type.Members.Add(member);
            } while (TryConsumeToken(TokenId.Comma));
            if (!TryConsumeToken(TokenId.CloseParen)) return false;
        }
        else if (TryConsumeTokenSequence(TokenId.External, TokenId.Name))
        {
            type.SetTypeKind(TypeType.ExternalClass);
            if (!ParseIdentifier2(out SimpleName assembly)) return false;
            type.First = assembly;
            if (!TryConsumeToken(TokenId.Dot) || !ParseIdentifier2(out SimpleName className)) return false;
            type.Second = className;
        }
        else
            return false;

        type.EndOffset = Token.EndOffset;
        return true;
    }
}
