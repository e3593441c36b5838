/*
 * The text conventions of the values BaseVerticaBulkCopy.TransformValues writes for COPY: a quote
 * inside text is doubled, and binary values go as hex text after a 0x prefix, which the
 * ::varchar::varbinary cast of ColFormat turns back into bytes.
 */
namespace MetaAdapter.Dbs.Vertica;

internal static class ColumnInfo
{
    public const string QUOTE = "\"";
    public const string QUOTE_QUOTE = "\"\"";
    public const string PREFIX = "0x";
}
