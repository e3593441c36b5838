/*
 * Identifies the Greenplum target while reusing the PostgreSQL engine's behavior unchanged.
 */
namespace Meta.Engines;

/// <summary>
/// This class encapsulates the protocol for a Greenplum database accessed through PostgreSQL interface.
/// </summary>
public class GreenplumEngine : Databases.Postgres.PostgresEngine
{
	public GreenplumEngine() { }

	public override EngineType Type => EngineType.Greenplum;
}
