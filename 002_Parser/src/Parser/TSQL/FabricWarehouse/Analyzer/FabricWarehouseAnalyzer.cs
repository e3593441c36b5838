/*
 * Parses a script and reports, as plain message strings, features that this analyzer flags for the
 * warehouse target. It runs the base analyzer first and then several per-statement detectors, and
 * returns each message once. A null unit or one with syntax errors yields an empty array, not
 * partial results.
 */
using System.Collections.Frozen;
using Parser.Base;
using Util;

namespace Parser.TSQL.FabricWarehouse.Analyzer;

public static class FabricWarehouseAnalyzer
{
    /// <summary>
    /// Matched case-insensitively against the whole dotted name of each table reference.
    /// </summary>
    private static readonly FrozenSet<string> UnsupportedSystemTables = FrozenSet.ToFrozenSet([
        StringResolver.GetString(-322486230), StringResolver.GetString(-322486191), StringResolver.GetString(-322486164),
        StringResolver.GetString(-322485359), StringResolver.GetString(-322485319), StringResolver.GetString(-322485289),
        StringResolver.GetString(-322485258), StringResolver.GetString(-322485479), StringResolver.GetString(-322485452),
        StringResolver.GetString(-322485420), StringResolver.GetString(-322485391), StringResolver.GetString(-322485616)
    ], StringComparer.OrdinalIgnoreCase);
    /// <summary>
    /// Detect limitation.
    /// </summary>
    /// <param name="sql">SQL.</param>
    public static string[] DetectLimitations(string sql) 
        => DetectLimitations(Api.ParseScript(sql));

    public static string[] DetectLimitations(BaseCompilationUnit unit)
    {
        if (unit is null || unit.HasSyntaxErrors)
            return [];

        var list = new List<string>();
        list.AddRange(TSQL.Base.Analyzer.FabricWarehouseAnalyzer.DetectLimitations(unit));
        foreach (AstNode statement in unit.Statements)
        {
            list.AddRange(DetectRowGuidCol(statement));
            list.AddRange(DetectEncryption(statement));
            list.AddRange(DetectTempTable(statement));
            list.AddRange(DetectResultSetCachingDdl(statement));
            list.AddRange(DetectUnsupportedCalls(statement));
        }

        // Distinct keeps the first occurrence in order, so base-analyzer messages lead. Two temp
        // tables in different statements give a single message.
        return [..list.Distinct()];
    }

    /// <summary>
    /// Searches the whole statement tree, emits one message per matching SET statement, and relies
    /// on the caller's Distinct to collapse repeats.
    /// </summary>
    private static IEnumerable<string> DetectResultSetCachingDdl(AstNode statement)
        => statement
            .GetAllChildrenRecursivelyOfType<SetStatement>()
            .Where(a => a.GetSetKind() == Parser.TSQL.Base.SetType.ResultSetCaching)
            .Select(a => "Unsupported on calls: RESULT_SET_CACHING");

    /// <summary>
    /// Only a statement that is itself a PairStatement is examined, not nested ones. It matches
    /// when the Left text contains the ROWGUIDCOL keyword.
    /// </summary>
    private static IEnumerable<string> DetectRowGuidCol(AstNode node)
    {
        var statement = node as PairStatement;
        return statement is null
               || !statement.Left.AsString.ContainsAnyOf(["ROWGUIDCOL"])
            ? []
            : ["ROW_GUID_COL"];
    }

    private static IEnumerable<string> DetectEncryption(AstNode node)
    {
        var table = node as CreateTableStatement3;
        return table is null
               || !table.TableName.AsString.ContainsAnyOf(["ENCRYPTED WITH", "SCHEMABINDING"])
            ? []
            : ["WITH ENCRYPTION/SCHEMABINDING"];
    }

    /// <summary>
    /// Flags only schema-less names starting with '#'. For example, "#t" and "##g" are flagged,
    /// while "dbo.#t" and "t" are not.
    /// </summary>
    private static IEnumerable<string> DetectTempTable(AstNode node)
    {
        var table = node as CreateTableStatement3;
        return table is null || table.TableName is null || table.TableName.HasSchema() || !table.TableName.GetObjectName4().StartsWith('#')
            ? []
            : [StringResolver.GetString(-322485582)];
    }

    /// <summary>
    /// Checks every table source in the tree. A prefix test on the full dotted name means "sp_who"
    /// matches and reports "SP_WHO", while "dbo.sp_who" does not match the prefix.
    /// </summary>
    private static IEnumerable<string> DetectUnsupportedCalls(AstNode node)
    {
        IReadOnlyList<TableSourceNode> sources = node.GetAllChildrenRecursivelyOfType<TableSourceNode>();

        return sources.Where(c =>
                {
                    string? name = c.TableReference?.Name?.ToDottedName();
                    return name is not null
                        && (UnsupportedSystemTables.Contains(name)
                            || name.StartsWith("SP_", StringComparison.OrdinalIgnoreCase));
                })
                .Select(c => c.TableReference.Name.ToDottedName().ToUpper())
                .Distinct();
    }
}
