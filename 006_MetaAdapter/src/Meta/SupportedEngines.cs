/*
 * Which engines offer which connection options, as EngineTypeExtensions' sets and
 * the connection editors ask: SSL (the PostgreSQL family, whose settings carry PostgresSsl, and the
 * SQL Server family, with its server-certificate option), a charset of the connection's choosing
 * (the engines whose ConnInfo keeps a charset list) and a choice of authentication (the engines with
 * SqlServerAuthenticationType settings).
 */
using System.Collections.Frozen;

namespace Meta;

public static class SupportedEngines
{
    private static readonly FrozenSet<EngineType> Ssl =
    [
        EngineType.Postgres, EngineType.CockroachDB, EngineType.Greenplum, EngineType.RedShift,
        EngineType.SQLServer, EngineType.SqlAzure, EngineType.AzureSqlHyperscale, EngineType.Synapse, EngineType.FabricSql
    ];

    private static readonly FrozenSet<EngineType> CharsetOverriding =
    [
        EngineType.CSV, EngineType.DBF, EngineType.Paradox, EngineType.Firebird, EngineType.Interbase, EngineType.Ingres,
        EngineType.Netezza, EngineType.Pervasive, EngineType.SybaseAsa, EngineType.SybaseAse, EngineType.Advantage, EngineType.Postgres
    ];

    private static readonly FrozenSet<EngineType> Authentication =
    [
        EngineType.SQLServer, EngineType.SqlAzure, EngineType.AzureSqlHyperscale, EngineType.Synapse, EngineType.SynapseServerless,
        EngineType.FabricSql, EngineType.FabricWarehouse, EngineType.FabricLakehouse, EngineType.FabricMirrored
    ];

    public static IEnumerable<EngineType> SupportSslEngines() => Ssl;

    public static IEnumerable<EngineType> SupportCharsetOverriding() => CharsetOverriding;

    public static bool SupportsAuthentication(this EngineType engineType) => Authentication.Contains(engineType);

    /// <summary>The engine types for which the predicate holds.</summary>
    public static FrozenSet<EngineType> GetEngineTypes(Func<EngineType, bool> predicate) =>
        Enum.GetValues<EngineType>().Where(predicate).ToFrozenSet();
}
