/*
 * Binds the FabricSql engine type to SqlAzureEngine behavior, which it inherits unchanged.
 */
namespace Meta.Engines;

/// <summary>
/// This class encapsulates the protocol for a SQL Analytics Endpoint for querying Fabric Lakehouse using classic SQL, via SQL Server T-SQL.
/// </summary>
public class FabricSqlEngine : SqlAzureEngine
{
	public FabricSqlEngine() { }

	public override EngineType Type => EngineType.FabricSql;
}
