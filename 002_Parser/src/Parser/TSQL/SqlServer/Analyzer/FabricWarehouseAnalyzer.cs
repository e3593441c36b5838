/*
 * Reports which constructs in a SQL Server script the warehouse target cannot run, as a list of
 * message strings. The text overload parses the script and hands the resulting unit to the unit
 * overload. That overload adds the base analyzer's findings, then runs each per-statement check on
 * every top-level statement. Every check returns messages without changing anything, and the
 * combined list is cut to one copy of each message.
 */
using System.Collections.Frozen;
using Parser.Base;
using Parser.TSQL.Base;
using Util;
namespace Parser.TSQL.SqlServer.Analyzer;

/// <summary>
/// Analyzes SQL Server queries for Microsoft Fabric Warehouse limitations.
/// </summary>
public static class FabricWarehouseAnalyzer
{
    /// <summary>
    /// Matched without regard to case, so "XmlParse" and "xmlparse" are found as well as
    /// "XMLPARSE".
    /// </summary>
    private static readonly FrozenSet<string> UnsupportedFunctios =
        new[] { "XMLPARSE" }
            .ToFrozenSet(StringComparer.OrdinalIgnoreCase);

    public static string[] DetectLimitations(string sql)
    {
        var unit = Api.ParseScript(sql);
        return DetectLimitations(unit);
    }

    public static string[] DetectLimitations(BaseCompilationUnit unit)
    {
        // A unit with syntax errors yields no messages at all, not partial results.
        if (unit == null || unit.HasSyntaxErrors) return Array.Empty<string>();
        var limitations = new List<string>();
        // The base analyzer's messages come first in the list.
        limitations.AddRange(TSQL.Base.Analyzer.FabricWarehouseAnalyzer.DetectLimitations(unit));
        foreach (var statement in unit.Statements)
        {
            limitations.AddRange(DetectUnsupportedDatatypes(statement));
            limitations.AddRange(DetectUnsupportedTableNames(statement));
            limitations.AddRange(DetectTempTables(statement));
            limitations.AddRange(DetectXmlInFunctions(statement));
            limitations.AddRange(DetectTableVariablesNotSupported(statement));

            switch (statement)
            {
                // Only function definitions get the cursor and data-change check, so the same body
                // inside a trigger is not checked this way.
                case CreateFunctionStatement createFunction:
                    limitations.AddRange(DetectCursor(createFunction));
                    break;
            }
        }

        // Many statements can raise the same message, for example two temp tables both giving
        // TemporaryTableNotSupported, and this keeps one copy.
        return limitations.Distinct().ToArray();
    }

    private static IEnumerable<string> DetectTempTables(AstNode a)
    {
        // A name with no schema whose object part starts with '#', such as "#orders", counts as a
        // temp table, while a name with a schema never does.
        if (a is not CreateTableStatement7 { TableName: { } tableName }
            || tableName.HasSchema()
            || !tableName.GetObjectName4().StartsWith('#'))
            return [];

        return [FabricWarehouseAnalyzerRuleStrings.TemporaryTableNotSupported];
    }

    private static IEnumerable<string> DetectUnsupportedDatatypes(AstNode a)
    {
        // The check looks at the text of the pair's left side, not at a parsed data type.
        if (a is not PairStatement pair || !pair.Left.AsString.ContainsAnyOf([
                "xml",
                "sql_variant"
            ]))
            return [];

        return [FabricWarehouseAnalyzerRuleStrings.XmlSqlVariantNotSupported];
    }

    private static IEnumerable<string> DetectUnsupportedTableNames(AstNode a)
    {
        if (a is not CreateTableStatement7 createTable || !createTable.TableName.AsString.ContainsAnyOf([
                "xml",
                "sql_variant"
            ]))
            return [];

        return [FabricWarehouseAnalyzerRuleStrings.XmlSqlVariantTableNameNotSupported];
    }

    private static IEnumerable<string> DetectXmlInFunctions(AstNode a)
    {
        // The message here is the function name itself in upper case, so a table source "xmlparse"
        // adds "XMLPARSE".
        return a
            .GetAllChildrenRecursivelyOfType<TableSourceNode>()
            .Where(t => t.TableReference != null && UnsupportedFunctios.Contains(t.TableReference.Name.ToDottedName()))
            .Select(t => t.TableReference.Name.ToDottedName().ToUpper())
            .Distinct();
    }

    private static IEnumerable<string> DetectTableVariablesNotSupported(AstNode a)
    {
        if (a is not (CreateFunctionStatement or CreateTriggerStatement))
            return [];

        // A function or trigger declaring several table-typed items still yields the message once.
        return a
            .GetAllChildrenRecursivelyOfType<DeclaredTypeNode>()
            .Where(v => v?.DataType?.GetDataType() == DataType.Table)
            .Select(_ => FabricWarehouseAnalyzerRuleStrings.DataManipulationUsingTableVariablesNotSupported)
            .Distinct();
    }

    private static IEnumerable<string> DetectCursor(AstNode a)
    {
        // Only functions that return a table, have no Declaration and have an ExecuteAs clause are
        // checked.
        if (a is not CreateFunctionStatement { ReturnType: { } returnType } createFunction
            || returnType.GetDataType() != DataType.Table
            || createFunction.Declaration != null
            || createFunction.ExecuteAs == null)
            yield break;

        // Declarations count only when they declare a cursor, while update, delete and conditional
        // statements always count.
        var cursorStatements = a
            .GetAllChildrenRecursivelyWhere(c => c is DeclareVariableStatement declare
                ? declare.GetDeclareType() == DeclareType.Cursor
                : c is UpdateStatement2 or DeleteStatement or ConditionalStatement7);
        // This method is lazy, so these messages are produced only when the caller's AddRange
        // enumerates them.
        foreach (var cursorStatement in cursorStatements)
        {
            switch (cursorStatement)
            {
                case DeclareVariableStatement:
                    yield return FabricWarehouseAnalyzerRuleStrings.CursorNotSupported;
                    break;
                case UpdateStatement2:
                    yield return FabricWarehouseAnalyzerRuleStrings.UpdateStatementNotSupported;
                    break;
                case DeleteStatement:
                    yield return FabricWarehouseAnalyzerRuleStrings.DeleteStatementNotSupported;
                    break;
                case ConditionalStatement7:
                    yield return FabricWarehouseAnalyzerRuleStrings.ConditionalStatementNotSupported;
                    break;
            }
        }
    }
}
