/*
 * Reads a single CREATE TABLE statement and describes its partitioning from the WITH clause's
 * partition option. It also validates that text and locates the partition option inside a bare
 * table-options string. AnalyzePartitions chooses a descriptor by the partition column's declared
 * type, and each boundary value must be the literal kind that type expects. Any mismatch yields
 * NoPartitioning. ValidateTableOptions parses the statement itself and then calls
 * AnalyzePartitions, so the script is parsed twice.
 */
using System;
using System.Linq;
using Meta;
using Meta.Partitioning;
using Meta.Partitioning.Descriptors;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Util;

namespace Parser.TSQL.Synapse.Analyzer;

public static class Partitions
{
  public static IPartitioningDescriptor AnalyzePartitions(string createTableDdl)
  {
    var partitioning = new NoPartitioning();
    if (string.IsNullOrWhiteSpace(createTableDdl))
      return partitioning;

    var lexer = new SynapseLexer(createTableDdl, false);
    var parser = new TSqlClauseParser(lexer);
    if (!parser.MatchStatement(out var statement))
      return partitioning;

    // Trailing tokens after the first statement reject the whole input, so a script with two
    // statements is not analyzed.
    if (!parser.IsAtEnd)
      return partitioning;

    if (statement is not CreateTableStatement6 stmt)
      return partitioning;

    // If several partition options are present, only the first one is used.
    var partitionOption = stmt.WithClause?.Items
      .Where(x => x.GetTableOptionType() == TableOptionType.Partition)
      .Select(x => x.Third)
      .FirstOrDefault();
    if (partitionOption == null)
      return partitioning;

    // Matching is case-insensitive and takes the first column definition whose name equals the
    // partition boundary name. Constraints and other table items are skipped.
    var partitionColumnDef = stmt.TableItems
      .Where(x => x.GetItemType() == TableItemType.ColumnDefinition)
      .Select(x => x.DefaultValue)
      .FirstOrDefault(x => x.Name.Name.EqInsensitive(partitionOption.Boundary.Name.AsSpan()));
    if (partitionColumnDef == null)
      return partitioning;

    // The range spans every WITH item, not only the partition option, so Definition holds the
    // whole option list's text.
    var textRange = TextRange.Merge(stmt.WithClause!.Items.Select(x => x.TextRange));
    // From here on, every fallback return of partitioning carries this Definition, including the
    // one for unsupported column types.
    partitioning.Definition = lexer.GetText(textRange);

    switch (partitionColumnDef.DataType.GetDataType())
    {
      case DataType.BigInt:
      case DataType.Int:
      case DataType.SmallInt:
      case DataType.TinyInt:
      {
        if (partitionOption.Values.Any(x => x is not NumericLiteral)) return partitioning;
        // The (long) conversion truncates toward zero and throws OverflowException for values
        // outside the long range.
        var explicitParts = partitionOption.Values.Cast<NumericLiteral>().Select(x => (long)x.AsDecimal());

        return new ExplicitIntegralPartitioning(partitionColumnDef.Name.Name, explicitParts)
        {
          Definition = lexer.GetText(textRange),
          IsRight = partitionOption.GetRangeType() == PartitionRangeType.Right
        };
      }
      case DataType.Decimal or DataType.Float or DataType.Real:
      {
        if (partitionOption.Values.Any(x => x is not RealLiteral2)) return partitioning;
        var explicitParts = partitionOption.Values.Cast<RealLiteral2>().Select(x => x.AsDecimalFromDouble());
        // The descriptor type is always Decimal, even when the column is declared Float or Real.
        var decimalType = new SimpleDataType(new(EngineType.Synapse, ColumnType.DECIMAL), ColumnType.Unknown);
        return new ExplicitDecimalPartitioning(partitionColumnDef.Name.Name, explicitParts,
          decimalType)
        {
          Definition = lexer.GetText(textRange),
          IsRight = partitionOption.GetRangeType() == PartitionRangeType.Right
        };
      }
      case DataType.Date or DataType.DateTime or DataType.DateTime2:
      {
        var opts = partitionOption.Values;
        if (opts.Any(x => x is not QuotedStringLiteral)) return partitioning;
        var dates = opts.Cast<QuotedStringLiteral>().Select(x => x.LiteralValue());
        System.DateTime[] dts;
        try
        {
          // ToArray forces every parse inside the try, so a failure on any one value is caught
          // here.
          dts = dates.Select(Util.Helper.ParseDbDateTime).ToArray();
        }
        catch (System.Exception)
        {
          // Unlike the other fallbacks, this returns a fresh NoPartitioning without the Definition
          // set above.
          return new NoPartitioning();
        }

        // Only the three cases of the enclosing case label can reach this expression, so it needs
        // no default arm.
        var dataType = partitionColumnDef.DataType.GetDataType() switch
        {
          DataType.Date => ColumnType.DATE,
          DataType.DateTime => ColumnType.DATETIME,
          DataType.DateTime2 => ColumnType.DATETIME2_mssql
        };

        var type = new SimpleDataType(new(EngineType.Synapse, dataType), ColumnType.Unknown);
        return new DatePartitioning(partitionColumnDef.Name.Name, type, dts)
        {
          Definition = lexer.GetText(textRange),
          IsRight = partitionOption.GetRangeType() == PartitionRangeType.Right
        };
      }
      case DataType.Char or DataType.NChar or DataType.NVarchar or DataType.Varchar:
      {
        var opts = partitionOption.Values;
        if (opts.Any(x => x is not QuotedStringLiteral)) return partitioning;
        // String boundaries are passed through as literal values without conversion.
        var vals = opts.Cast<QuotedStringLiteral>().Select(a => a.LiteralValue());
        return new ExplicitStringPartitioning(partitionColumnDef.Name.Name, vals)
        {
          Definition = lexer.GetText(textRange),
          IsRight = partitionOption.GetRangeType() == PartitionRangeType.Right
        };
      }
    }

    // Reached only for column types not handled by the switch.
    return partitioning;
  }

  /// <summary>
  ///   Validates create table dll and returns validation error message
  /// </summary>
  public static string ValidateTableOptions(string createTableDdl)
  {
    // The checks run in order and return the first failure message. An empty string means the
    // statement is valid.
    if (string.IsNullOrWhiteSpace(createTableDdl)) return "Script is completely empty";
    var lexer = new SynapseLexer(createTableDdl, false);
    var parser = new TSqlClauseParser(lexer);
    if (!parser.MatchStatement(out var statement)) return "Cannot parse as a statement";

    if (!parser.IsAtEnd) return "Parser has not immediately reached EOF";
    if (statement is not CreateTableStatement6 stmt) return "Statement is not create table statement";

    var parts = AnalyzePartitions(createTableDdl);

    var partitionOption = stmt.WithClause?.Items.FirstOrDefault(x => x.GetTableOptionType() == TableOptionType.Partition);
    // A partition option that AnalyzePartitions could not describe is reported here. That includes
    // boundary literals of the wrong kind, an undefined partition column and an unsupported column
    // type.
    if ((parts is null or NoPartitioning) && partitionOption != null) return "Invalid partition syntax";

    return string.Empty;
  }

  public static TextRange GetPartitionTextRange(string tableOptions)
  {
    // The options are wrapped between two resolved strings so the parser can read them as an
    // option list.
    var p = new TSqlClauseParser(new SynapseLexer(
      StringResolver.GetString(-322484828) + tableOptions + StringResolver.GetString(-322502800), false));
    if (!p.TrySyntaxAssert(out ListNode2? options))
      return TextRange.Empty;

    var values = options?.Items;
    if (values == null)
      return TextRange.Empty;

    var option = values.FirstOrDefault(x => x.GetTableOptionType() == TableOptionType.Partition);
    if (option == null)
      return TextRange.Empty;

    // The range is measured in the wrapped text, and it is shifted six positions back before being
    // returned.
    return option.TextRange.MovedBy(-6);
  }
}
