namespace Parser.TSQL.FabricWarehouse.Binding
{
    /// <summary>
    /// FAB### error-code constants.
    /// </summary>
    public static class FabricWarehouseErrorCode
    {
        /// <summary>CREATE / ALTER / DROP of an unsupported object type.</summary>
        public const string UnsupportedStatement = "FAB001";

        /// <summary>CREATE TABLE column type not in the Parquet / Fabric type whitelist.</summary>
        public const string UnsupportedColumnType = "FAB002";

        /// <summary>CAST / CONVERT / TRY_CAST / TRY_CONVERT to an unsupported type.</summary>
        public const string UnsupportedCastTarget = "FAB003";

        /// <summary>#temp, @table, ##global — out of scope for this database.</summary>
        public const string TempTableNotSupported = "FAB004";

        /// <summary>Three/four-part name reference outside the current database.</summary>
        public const string CrossDatabaseReference = "FAB005";

        /// <summary>CREATE INDEX, Synapse-specific RENAME, or other Synapse leftover.</summary>
        public const string SynapseOnlyStatement = "FAB006";

        /// <summary>Synapse-only table option (DISTRIBUTION, CLUSTERED COLUMNSTORE, etc.).</summary>
        public const string SynapseOnlyTableOption = "FAB007";

        /// <summary>Function reference uses a built-in not supported by Fabric Warehouse.</summary>
        public const string UnsupportedFunctionCall = "FAB008";
    }
}
