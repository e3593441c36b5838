/*
 * Reads one CREATE TABLE statement, finds its PARTITION table option and turns the boundary
 * literals into a typed partitioning descriptor. The descriptor can be integral, decimal, date or
 * string, and it falls back to NoPartitioning whenever the input or the literals do not fit.
 * AnalyzePartitions lexes and parses the DDL and locates the range clause. It then matches the
 * clause's boundary column by name and switches on that column's SQL type. ValidateTableOptions
 * reparses the same DDL and reports a message only when a partition option exists but
 * AnalyzePartitions could not classify it. GetPartitionTextRange parses bare table options by
 * wrapping them in a throwaway statement.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Meta;
using Meta.Partitioning;
using Meta.Partitioning.Descriptors;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Util;

namespace Parser.TSQL.FabricWarehouse.Analyzer;

public static class Partitions
{
    /// <summary>
    /// Extracts explicit partition boundary values from the DDL on a best-effort basis.
    /// </summary>
    public static IPartitioningDescriptor AnalyzePartitions(string createTableDdl)
    {
        // Holds the range clause so the column lookup lambda can compare column names against the
        // clause's boundary name; Clause must be assigned before IsPartitionColumn runs, because
        // that method dereferences it with the null-forgiving operator.
        PartitionFilter collector = new();
        // One shared fallback instance is returned on most exits. After the clause text is known
        // its Definition is set, so later fallbacks carry the option text.
        IPartitioningDescriptor none = new NoPartitioning();

        if (string.IsNullOrWhiteSpace(createTableDdl))
        {
            return none;
        }

        FabricWarehouseLexer lexer = new(createTableDdl);
        AlterStatementParser2 parser = new(lexer);
        if (!parser.MatchStatement(out Parser.Base.Interfaces.Ast.IStatement? statement))
        {
            return none;
        }

        // Tokens left after the first statement mean the input is more than a single table
        // definition, and that is reported as no partitioning.
        if (!parser.IsAtEnd)
        {
            return none;
        }

        if (statement is not CreateTableStatement3 createTable)
        {
            return none;
        }

        // Takes the Distribution of the first option whose type is Partition; when there are no
        // options, or none of that type, Clause stays null.
        collector.Clause = createTable.IdentityOption?.Items.Where(o => o.GetTableOptionType() == TableOptionType.Partition).Select(o => o.Distribution).FirstOrDefault();

        if (collector.Clause is null)
        {
            return none;
        }

        // Only column-definition items are searched, and the first column whose name equals the
        // boundary name, ignoring case, wins; a boundary naming no declared column yields none.
        ColumnDefinitionNode2? partitionCol = createTable.Columns.Where(i => i.GetItemType() == TableItemType.ColumnDefinition).Select(i => i.DefaultValue).FirstOrDefault(i => collector.IsPartitionColumn(i));

        if (partitionCol is null)
        {
            return none; // Cannot find partitioning column
        }

        // The merged range spans every item of the option list, not only the partition option, so
        // Definition holds the whole option text.
        TextRange partitionTextRange = TextRange.Merge(createTable.IdentityOption!.Items.Select(o => o.TextRange));
        none.Definition = lexer.GetText(partitionTextRange);

        DataType partitionColType = partitionCol.DataType.GetDataType();

        switch (partitionColType)
        {
            case DataType.BigInt or DataType.Int or DataType.SmallInt or DataType.TinyInt:
                // Every boundary must be a NumericLiteral. One other literal kind, for example a
                // quoted string, makes the whole clause unclassified.
                if (collector.Clause.Values.Any(v => v is not NumericLiteral))
                {
                    return none;
                }
                // The cast from decimal to long truncates toward zero, so a value of 10.7 would
                // become 10.
                IEnumerable<long> ints = collector.Clause.Values.Cast<NumericLiteral>().Select(v => (long)v.AsDecimal());

                ExplicitIntegralPartitioning intPart = new(partitionCol.Name.Name, ints) { Definition = lexer.GetText(partitionTextRange), IsRight = collector.Clause.GetRangeType() == PartitionRangeType.Right };
                return intPart;
            case DataType.Decimal or DataType.Float or DataType.Real:
                if (collector.Clause.Values.Any(v => v is not RealLiteral2))
                {
                    return none;
                }
                IEnumerable<decimal> decimals = collector.Clause.Values.Cast<RealLiteral2>().Select(v => v.AsDecimalFromDouble());
                // The same Decimal column type is recorded whether the column is decimal, float or
                // real.
                SimpleDataType sdt = new(new ColumnDataType(EngineType.FabricWarehouse, ColumnType.DECIMAL), ColumnType.Unknown);
                ExplicitDecimalPartitioning decPart = new(partitionCol.Name.Name, decimals, sdt) { Definition = lexer.GetText(partitionTextRange), IsRight = collector.Clause.GetRangeType() == PartitionRangeType.Right };
                return decPart;
            case DataType.Date or DataType.DateTime or DataType.DateTime2:
                var litValsDt = collector.Clause.Values;

                if (litValsDt.Any(v => v is not QuotedStringLiteral))
                {
                    return none; // avoid funny business with -infinity or NVarChar
                }

                IEnumerable<string> dateRaw = litValsDt.Cast<QuotedStringLiteral>().Select(v => v.LiteralValue());

                DateTime[] dts;
                try
                {
                    // ToArray forces every date to be parsed inside the try; with a deferred LINQ
                    // query, a parse exception would escape later, at enumeration time.
                    dts = dateRaw.Select(Util.Helper.ParseDbDateTime).ToArray();
                }
                catch(System.Exception)
                {
                    // A new NoPartitioning is returned here, so unlike the shared fallback it has
                    // no Definition set.
                    return new NoPartitioning(); // Error could happen due to wrong parsing or partitioning directive
                }

                DataType sqlType = partitionCol.DataType.GetDataType();

                // The arms cover exactly the three types admitted by the enclosing case label.
                ColumnType coltype = sqlType switch
                {
                    DataType.Date => ColumnType.DATE,
                    DataType.DateTime => ColumnType.DATETIME,
                    DataType.DateTime2 => ColumnType.DATETIME2_mssql
                };

                SimpleDataType sdtDt = new(new ColumnDataType(EngineType.FabricWarehouse, coltype), ColumnType.Unknown);

                var res = new DatePartitioning(partitionCol.Name.Name, sdtDt, dts) { Definition = lexer.GetText(partitionTextRange), IsRight = collector.Clause.GetRangeType() == PartitionRangeType.Right};
                return res;
            case DataType.Char or DataType.NChar or DataType.NVarchar or DataType.Varchar:
                var litValsStr = collector.Clause.Values;
                if (litValsStr.Any(v => v is not QuotedStringLiteral))
                {
                    return none; // avoid funny business with -infinity
                }

                // LiteralValue supplies the boundary text; the range type then decides IsRight,
                // which is true only for a Right range.
                IEnumerable<string> strings = litValsStr.Cast<QuotedStringLiteral>().Select(a => a.LiteralValue());

                var res1 = new ExplicitStringPartitioning(partitionCol.Name.Name, strings) { Definition = lexer.GetText(partitionTextRange), IsRight = collector.Clause.GetRangeType() == PartitionRangeType.Right};
                return res1;
            default:
                return none;
        }
    }

    /// <summary>
    /// Captures the found range clause so that the column predicate can be passed as a lambda over
    /// a single shared value.
    /// </summary>
    private class PartitionFilter
    {
        public PartitionRangeNode2? Clause;

        public bool IsPartitionColumn(ColumnDefinitionNode2 a)
        {
            return a.Name.Name.EqInsensitive(Clause!.Boundary.Name.AsSpan());
        }
    }
    /// <returns> empty if valid</returns>
    public static string ValidateTableOptions(string createTableDdl)
    {
        if (string.IsNullOrWhiteSpace(createTableDdl))
        {
            return "No options to validate.";
        }

        FabricWarehouseLexer lexer = new(createTableDdl);
        AlterStatementParser2 parser = new(lexer);

        if (!parser.MatchStatement(out Parser.Base.Interfaces.Ast.IStatement? statement))
        {
            return "Syntax error in table options.";
        }

        if (!parser.IsAtEnd)
        {
            return "Syntax error in table options. Unexpected tokens outside of the table options.";
        }

        if (statement is not CreateTableStatement3 createTable)
        {
            return "Wrong table options."; // Should not really happen
        }

        // The DDL is lexed and parsed a second time inside AnalyzePartitions; this method reuses
        // only the final descriptor.
        IPartitioningDescriptor descriptor = AnalyzePartitions(createTableDdl);

        WarehouseTableOptions? weHateCSharpForThis = createTable.IdentityOption?.Items
                                              .FirstOrDefault(a =>
                                                  a.GetTableOptionType() == TableOptionType.Partition);
        // Pattern combinators bind tighter than the && operator, so this reads as: descriptor is
        // null or NoPartitioning, and a partition option exists. Without a partition option the
        // DDL is valid and an empty string is returned.
        if (descriptor is null or NoPartitioning && weHateCSharpForThis is not null)
        {
            return "Partioning type not recognized.";
        }

        return string.Empty;
    }

    public static TextRange GetPartitionTextRange(string tableOptions)
    {
        // The options are wrapped in a fixed CREATE TABLE prefix and a one-column body so they
        // parse as part of a whole statement, and the returned range is measured in that wrapped
        // text.
        FabricWarehouseLexer lexer = new("CREATE TABLE DummyNameThatDoesntMatter " + tableOptions + " (a int);");
        AlterStatementParser2 parser = new(lexer);

        // IsWithOption only tries to match a WITH option list; if none is matched, an empty range
        // is returned.
        if (!parser.IsWithOption(out ItemListNode5? options))
        {
            return TextRange.Empty;
        }

        var bc  = options?.Items;

        if (bc is null)
        {
            return TextRange.Empty;
        }

        WarehouseTableOptions? bcf = bc.FirstOrDefault(a => a.GetTableOptionType() == TableOptionType.Partition);

        if (bcf is null)
        {
            return TextRange.Empty;
        }

        // hacky way of discarding the = and ()
        return bcf.TextRange.MovedBy(-6);
    }
}
