namespace Parser.TSQL.FabricWarehouse.Binding
{
    /// <summary>
    /// Category of a Fabric-Warehouse violation.
    /// </summary>
    public enum RestrictionKind
    {
        /// <summary>CREATE / ALTER / DROP of an unsupported object type.</summary>
        UnsupportedStatement,
        /// <summary>CREATE TABLE column type not in the Parquet / Fabric type whitelist.</summary>
        UnsupportedColumnType,
        /// <summary>CAST / CONVERT / TRY_CAST / TRY_CONVERT to an unsupported type.</summary>
        UnsupportedCastTarget,
        /// <summary>#temp, @table, ##global — out of scope for this database.</summary>
        TempTable,
        /// <summary>Three- or four-part name reference that points outside the current database.</summary>
        CrossDatabaseReference,
        /// <summary>Synapse-only object or syntax that has no Fabric analogue (CREATE INDEX,
        /// Synapse-specific RENAME, etc.).</summary>
        SynapseLeftover,
        /// <summary>Built-in function reference that Fabric Warehouse does not support.</summary>
        UnsupportedFunction
    }
}
