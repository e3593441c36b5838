/*
 * The resx-style message class that FabricWarehouseAnalyzer reads for its findings;
 * the repository holds no .resx file for it. Each property gives its own key, a placeholder like the
 * hidden-string accessors, so no message text is made up.
 */
namespace Parser.TSQL.SqlServer.Analyzer;

internal static class FabricWarehouseAnalyzerRuleStrings
{
    public static string TemporaryTableNotSupported => nameof(TemporaryTableNotSupported);
    public static string XmlSqlVariantNotSupported => nameof(XmlSqlVariantNotSupported);
    public static string XmlSqlVariantTableNameNotSupported => nameof(XmlSqlVariantTableNameNotSupported);
    public static string DataManipulationUsingTableVariablesNotSupported => nameof(DataManipulationUsingTableVariablesNotSupported);
    public static string CursorNotSupported => nameof(CursorNotSupported);
    public static string UpdateStatementNotSupported => nameof(UpdateStatementNotSupported);
    public static string DeleteStatementNotSupported => nameof(DeleteStatementNotSupported);
    public static string ConditionalStatementNotSupported => nameof(ConditionalStatementNotSupported);
}
