/*
 * Identifies the CockroachDB target while reusing the PostgreSQL engine's behaviour,
 * as GreenplumEngine does; CockroachServer and EngineTypeExtensions create it.
 */
namespace Meta.Engines;

public class CockroachEngine : Databases.Postgres.PostgresEngine
{
    public override EngineType Type => EngineType.CockroachDB;
}
