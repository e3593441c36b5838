/*
 * Validates a connection's settings by building, in the constructor, one conditional rule block
 * per engine type, so each instance only gets the rules that match its Type. Some blocks require
 * an engine-specific settings object and pass it to its own validator, while others Include a
 * validator that runs over the whole connection. The optional side argument overrides the
 * connection's own Side for every side-aware check. Storage and external blob rules are added
 * after the engine blocks, and PreValidate stops validation before any rule runs on a null
 * instance.
 */
using FluentValidation;
using Meta.ConnInfos;
using Meta.Databases.Postgres;
using Meta.Databases.Spanner;
using Meta.Databases.SynapseServerless;
using Meta.FileStorage;
using Meta.Validators.Storage;

namespace Meta.Validators.DbConnInfo
{
    public class ConnInfoValidator : AbstractValidator<ConnInfo>
    {
        /// <summary>
        /// When side is null, each side-aware rule uses the connection's own Side; when side is
        /// given, it wins. For example, side Source with a.Side Target gives Source.
        /// </summary>
        public ConnInfoValidator(ConnectionSide? side = null)
        {
            // The When blocks don't exclude each other, so a Type that matches more than one
            // condition gets the rules of every matching block.
            When(a => a.Type == EngineType.CSV || a.Type == EngineType.Parquet, () =>
            {
                // The settings validator is built per instance because it needs that instance's
                // Type; NotNull reports a missing object before the nested rules run.
                RuleFor(a => a.StorageConnInfo).NotNull().SetValidator(a => new StorageConnInfoValidator(a.Type));
                RuleFor(a => a.Database).NotEmpty().When(a => a.StorageConnInfo?.StorageType == StorageType.LocalStorage);
            });
            When(a => a.Type == EngineType.BigQuery, () => RuleFor(a => a.BigQueryConnInfo).NotNull().SetValidator(a => new BigQueryConnInfoValidator(side ?? a.Side)));
            When(a => a.Type == EngineType.MariaDB || a.Type == EngineType.MySQL, () => Include(new MySQLConnInfoValidator()));
            When(a => a.Type == EngineType.FabricLakehouse, () => RuleFor(a => a.FabricLakehouseConnInfo).NotNull().SetValidator(a => new FabricLakehouseConnInfoValidator(side ?? a.Side)));
            When(a => a.Type == EngineType.FabricMirrored, () => RuleFor(a => a.FabricMirroredConnInfo).NotNull().SetValidator(a => new FabricMirroredConnInfoValidator(side ?? a.Side)));
            When(a => a.Type == EngineType.FabricSql, () => RuleFor(a => a.FabricSqlConnInfo).NotNull().SetValidator(a => new FabricSqlConnInfoValidator()));
            When(a => a.Type == EngineType.FabricWarehouse, () => RuleFor(a => a.FabricWarehouseConnInfo).NotNull().SetValidator(a => new FabricWarehouseConnInfoValidator(side ?? a.Side)));
            When(a => a.Type == EngineType.GuptaSqlBase, () => Include(new GuptaSqlBaseConnInfoValidator()));
            When(a => a.Type == EngineType.Oracle, () => Include(new OracleConnInfoValidator()));
            When(a => a.Type.IsOdbcEngine(), () => Include(new OdbcConnInfoValidator()));
            // A single shared validator instance is passed here, unlike the per-instance factories
            // used for the side-aware engines.
            When(a => a.Type == EngineType.CockroachDB || a.Type == EngineType.Greenplum || a.Type == EngineType.Postgres, () => RuleFor(a => a.PostgresConnInfo).NotNull().SetValidator(new PostgresConnInfoValidator()));
            When(a => a.Type == EngineType.Snowflake, () => RuleFor(a => a.SnowflakeConnInfo).NotNull().SetValidator(a => new SnowflakeConnInfoValidator()));
            When(a => a.Type == EngineType.SqlAzure, () => RuleFor(a => a.SqlAzureConnInfo).NotNull().SetValidator(new SqlAzureConnInfoValidator()));
            When(a => a.Type == EngineType.AzureSqlHyperscale, () => RuleFor(a => a.AzureSqlHyperscaleConnInfo).NotNull().SetValidator(new AzureSqlHyperscaleConnInfoValidator()));
            When(a => a.Type == EngineType.Aps || a.Type == EngineType.SQLServer, () => Include(new SqlServerConnInfoValidator()));
            When(a => a.Type == EngineType.SybaseAsa || a.Type == EngineType.SybaseIq, () => Include(new SybaseIqConnInfoValidator()));
            When(a => a.Type == EngineType.Synapse, () => RuleFor(a => a.SynapseConnInfo).NotNull().SetValidator(a => new SynapseConnInfoValidator(side ?? a.Side)));
            When(a => a.Type == EngineType.SynapseServerless, () => RuleFor(a => a.SynapseServerlessConnInfo).NotNull().SetValidator(a => new SynapseServerlessConnInfoValidator(side ?? a.Side)));
            When(a => a.Type == EngineType.Spanner, () => RuleFor(a => a.SpannerConnInfo).NotNull().SetValidator(a => new SpannerConnInfoValidator(side ?? a.Side)));
            // These engines need no engine-specific settings object, so only the common connection
            // rules apply.
            When(a => a.Type == EngineType.DB2iSeries || a.Type == EngineType.DB2Luw || a.Type == EngineType.DB2zOS ||
                a.Type == EngineType.Firebird || a.Type == EngineType.Ingres || a.Type == EngineType.Interbase ||
                a.Type == EngineType.NuoDb || a.Type == EngineType.Pervasive || a.Type == EngineType.RedShift ||
                a.Type == EngineType.SybaseAse || a.Type == EngineType.Teradata || a.Type == EngineType.Vertica ||
                a.Type == EngineType.Yellowbrick, () => Include(new BaseConnInfoValidator()));
            When(a => a.UsesStorage && ((side ?? a.Side) == ConnectionSide.Target && !(a.Type == EngineType.FabricWarehouse || a.Type == EngineType.CSV || a.Type == EngineType.Parquet)),
                () => RuleFor(a => a.StorageConnInfo).NotNull().SetValidator(a => new StorageConnInfoValidator(a.Type)));
            // This check depends on neither engine nor side, so any connection that uses external
            // blob storage must supply and pass these settings.
            When(a => a.UsesStorageExternalBlob, () => RuleFor(a => a.StorageExternalConnInfo).NotNull().SetValidator(new StorageExternalConnInfoValidator()));
        }

        /// <summary>
        /// Returning false skips every rule, so none of the lambdas above dereference a null
        /// instance. The one failure added here has an empty property name, so it is tied to no
        /// field.
        /// </summary>
        protected override bool PreValidate(ValidationContext<ConnInfo> context, FluentValidation.Results.ValidationResult result)
        {
            if(context.InstanceToValidate == null)
            {
                result.Errors.Add(new FluentValidation.Results.ValidationFailure(string.Empty, "Please check"));
                return false;
            }
            return true;
        }
    }
}
