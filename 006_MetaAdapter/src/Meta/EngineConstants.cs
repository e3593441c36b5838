/*
 * Names that the engines use and no file held: the Access engine version the type
 * mapping tests for and the default-value words of the SQL Server family and Teradata.
 */
namespace Meta
{
    public static class EngineVersion
    {
        public const string Jet_4_0 = "4.0";
    }

    public static class Variables
    {
        public const string V_DEFAULT_DATE_LITERAL = "'1900-01-01";
        public const string V_DEFAULT_MINDATE_DATE = "'1900-01-01'";
        public const string V_DEFAULT_MINDATE_DATETIME = "'1753-01-01'";
        public const string V_DEFAULT_MINDATE_SMALLDATETIME = "'1900-01-01'";
        public const string V_DEFAULT_TIMESTAMP = "CURRENT_TIMESTAMP";
    }
}

