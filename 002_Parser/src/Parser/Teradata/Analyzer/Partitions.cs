/*
 * Works out how a Teradata CREATE TABLE statement partitions its table and returns a descriptor
 * for it. It cuts the DDL text at the first "partition" keyword and parses only that tail as a
 * create target. It then tests the first expression group against three shapes in a fixed order: a
 * date range with an interval, integer slice bounds, and an extract function named "no primary"
 * that lists columns. The first shape that matches wins. Every descriptor that comes back after
 * the keyword is found carries that tail as its Definition, including the NoPartitioning fallback.
 */
using Meta;
using Meta.Partitioning;
using Meta.Partitioning.Descriptors;
using Parser.Base;
using Parser.Teradata.Ast;
using System;
using System.Linq;
using System.Text.RegularExpressions;
using Util;
using Util.Extensions;

namespace Parser.Teradata.Analyzer;

public static class Partitions
{
    /// <summary>
    /// Will look first if query have PARTITION BY header to determine if a query
    /// contains a :
    /// <see cref="SlicedNumericPartitioning"/>
    ///
    /// </summary>
    /// <param name="createTableDdl">A create table query which has partitioning in query</param>
    public static IPartitioningDescriptor AnalyzePartitions(string createTableDdl)
    {
        // This single instance is the answer for every case that fails to match, so its Definition
        // is set before any parsing.
        var noPartitioning = new NoPartitioning();
        var keywordMatch = Regex.Match(createTableDdl, @"(?<![\w$#""])partition(?![\w$#""])",
            RegexOptions.IgnoreCase | RegexOptions.CultureInvariant);
        var idx = keywordMatch.Success ? keywordMatch.Index : -1;
        if (idx == -1) return noPartitioning;

        var partitionQuery = createTableDdl[idx..];
        noPartitioning.Definition = partitionQuery;
        
        // The lexer sees only the text from the keyword onward, so the CREATE TABLE header before
        // it is never parsed here.
        var tsql = new TeradataSemanticParser(new TeradataLexer(partitionQuery, false));
        if(!tsql.TryMatchCreateTarget(out var root))
            return noPartitioning;

        /* First lets look if our data is date partitioned */
        var partitioning = root.First as ExpressionGroup
                           ?? (root.Items.Count > 0 ? root.Items[0].LowerBound as ExpressionGroup : null);
        // The group is taken from root.First, or else from the lower bound of the first item; without a
        // group there is nothing to classify.
        if (partitioning == null) return noPartitioning;

        // The date range is read as Argument4 the start, Argument2 the end and Argument3 the step
        // interval.
        if (partitioning.Argument4 is DateTimeLiteralExpression startExpression &&
            partitioning.Argument2 is DateTimeLiteralExpression endLiteral &&
            partitioning.Argument3 is IntervalExpression2 interval)
        {
            var columnName = ((QualifiedNameExpression)partitioning.Argument1).GetObjectName2();
            // Convert.ToInt32 throws on a magnitude that is not an integer or that overflows
            // Int32.
            var quantity = System.Convert.ToInt32(interval.Magnitude.LiteralValue());

            var start = startExpression.ToDateTime();
            var end = endLiteral.ToDateTime();

            // Only the interval's start field decides the period, and any field outside Year
            // through Minute throws.
            var partitioningTimePeriod = interval.GetStartField() switch
            {
                IntervalType.Year => PartitioningTimePeriod.Year,
                IntervalType.Month => PartitioningTimePeriod.Month,
                IntervalType.Day => PartitioningTimePeriod.Day,
                IntervalType.Hour => PartitioningTimePeriod.Hour,
                IntervalType.Minute => PartitioningTimePeriod.Minute,
                _ => throw new ArgumentOutOfRangeException(nameof(interval), interval.GetStartField(), null)
            };
            
            // For example, a start of 2020-01-01, an end of 2020-04-01 and INTERVAL '1' MONTH
            // yield four boundaries: Jan 1, Feb 1, Mar 1 and Apr 1.
            var partitions = GenerateRange(start, end, quantity, partitioningTimePeriod);
            var result = new DatePartitioning(columnName, 
                new SimpleDataType(new ColumnDataType(EngineType.Teradata, ColumnType.DATETIME),
                    ColumnType.CHAR),
                partitions
                );

            result.Definition = partitionQuery;
            return result;
        }
        
        /* Second we look if our data is sliced by a number of columns */
        if (partitioning is 
            {
                Argument4: IntegerLiteralNode lowerLiteral,
                Argument2: IntegerLiteralNode upperLiteral,
                Argument3: IntegerLiteralNode sliceLiteral
            })
        {
            var columnName = ((QualifiedNameExpression)partitioning.Argument1).GetObjectName2();
            // The decimal values are cast to long, which drops any fractional part.
            var lowerBound = (long)lowerLiteral.AsDecimal();
            var upperBound = (long)upperLiteral.AsDecimal();
            var slice = (long)sliceLiteral.AsDecimal();
            
            var result = new SlicedNumericPartitioning(columnName, lowerBound, upperBound, slice);
            result.Definition = partitionQuery;
            return result;
        }
    
        /* Third we look if our data is just hashed by columns */
        var firstnode = Parser.Base.Helper.FindNodes<ExtractFunctionExpression>(partitioning.Argument1)
            .FirstOrDefault(a => a.Name.AsString.EqInsensitive("no primary".AsSpan()));
        // Only the first extract function whose name matches "no primary", ignoring case, is used.
        if (firstnode != null)
        {
            var expressions = firstnode.Arguments;
            if (expressions != null && expressions.Count > 0)
            {
                // Arguments that are not qualified names are skipped; if none remain, the method
                // falls through to NoPartitioning.
                var columns = expressions.Where(a => a is QualifiedNameExpression).Cast<QualifiedNameExpression>().Select(a => a.GetObjectName2())
                    .ToArray();
                if (columns.Length > 0)
                {
                    var result = new HashPartitioning(columns);
                    result.Definition = partitionQuery;
                    return result;
                }
            }
        }
        
        return noPartitioning;
    }

    /// <summary>
    /// Builds the boundaries by stepping from a by c units of period i. Both ends are included, but
    /// b only if a step lands on it exactly. If a is after b, the result is empty. AddMonths clamps
    /// to the month's last day, so Jan 31 plus one month becomes Feb 28 or 29, and later steps
    /// continue from that clamped date.
    /// </summary>
    private static DateTime[] GenerateRange(DateTime a, DateTime b, int c, PartitioningTimePeriod i)
    {
        var list = new System.Collections.Generic.List<DateTime>();
        for(var current = a; current <= b; current = i switch
            {
                PartitioningTimePeriod.Minute => current.AddMinutes(c),
                PartitioningTimePeriod.Hour => current.AddHours(c),
                PartitioningTimePeriod.Day => current.AddDays(c),
                PartitioningTimePeriod.Month => current.AddMonths(c),
                PartitioningTimePeriod.Year => current.AddYears(c),
                _ => throw new ArgumentOutOfRangeException(nameof(i), i, null)
            })
        {
            list.Add(current);
        }
        return list.ToArray();
    }
}
