/*
 * The Databricks engine that EngineTypeExtensions creates for EngineType.Databricks:
 * identifiers in backticks, schemas supported, the base type mapping.
 */
namespace Meta.Engines;

public class DatabricksEngine : BaseEngine
{
    public override EngineType Type => EngineType.Databricks;
    public override char OpeningDelimiter => '`';
    public override char ClosingDelimiter => '`';
    public override bool SupportsSchemas => true;
    public override int MaxIdentifierLength => 255;
}
