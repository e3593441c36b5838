using System;
using System.ComponentModel;
using System.Linq;
using System.Runtime.Serialization;
using Util.Attributes;

#nullable enable

namespace ReplicationEngine
{
    /// <summary>
    ///     <para>Available types of <see cref="Project" /> operations. Invoking an operation starts a new RunXXX work item.</para>
    /// </summary>
    public enum ReplicationOperation
    {
        /// <summary>
        ///     Invalid value that must never get assigned to a project or user intentionally.
        /// </summary>
        [EnumMember(Value="invalid")]
        [Description("Invalid")]
        Invalid = 0,

        /// <summary>
        ///     Fetch the metadata of primary key, tables and all their columns.
        /// </summary>
        [EnumMember(Value="metadata")]
        [Description("Metadata fetch")]
        MetadataFetch = 1,

        /// <summary>
        ///     Run a legacy DDL fetch with deprecated <see cref="ReplicationEngine.WorkItems.DdlFetchWorkItem" />. ÜB-11352
        /// </summary>
        [EnumMember(Value="ddl")]
        [Description("Fetch DDL")]
        FetchDdl = 2,

        /// <summary>
        ///     <para>Convert the structure of a table from one database dialect to another.</para>
        /// </summary>
        [EnumMember(Value="convert")]
        [Description("Conversion")]
        Conversion = 10,

        /// <summary>
        ///     <para>Compare the structure and data of a table between "source" domain and "target" domain. Produce difference files on the file system.</para>
        /// </summary>
        [EnumMember(Value="compare")]
        [Description("Comparison")]
        DataComparison = 20,

        /// <summary>
        ///     Compare the structure and data of a table between "source" domain and "target" domain using building row hashes and its by row column hashes. Produce difference files on the file system.
        /// </summary>
        [EnumMember(Value="compare_row_version")]
        [Description("Comparison by row version")]
        ComparisonByRowVersion = 22,

        /// <summary>
        ///     <para>Start the full replication from "source" to "target". Create tables, copy data and indexes, create schemas and sequences.</para>
        /// </summary>
        [EnumMember(Value="replicate")]
        [Description("Replication")]
        DataReplication = 30,

        /// <summary>
        ///     Before replicating use <see cref="ReplicationOperation.DataComparison" /> to clear differences.
        /// </summary>
        [EnumMember(Value="replicate_compared")]
        [Description("Replicate differences")]
        ComparedDiffReplication = 31,

        /// <summary>
        ///     Replicate by row version by using file made with connection to both databases and compared each other at building time.
        /// </summary>
        [EnumMember(Value="replicate_row_version")]
        [Description("Replication by row version")]
        ReplicationByRowVersion = 34,

        /// <summary>
        ///     <para>Start restored a project using active file and backup file from replication.</para>
        /// </summary>
        [EnumMember(Value="recovery")]
        [Description("Recovery")]
        Recovery = 90,

        // The operations the console engine names that had no member.
        [EnumMember(Value="import")]
        [Description("Import")]
        Import = 40,

        [EnumMember(Value="export")]
        [Description("Export")]
        Export = 41,

        [EnumMember(Value="replicate_bidirectional")]
        [Description("Bidirectional replication")]
        BiReplication = 35,

        [EnumMember(Value="replicate_validate")]
        [Description("Replicate and validate")]
        ReplicateAndValidate = 36,

        [EnumMember(Value="sync_validate")]
        [Description("Synchronize and validate")]
        SyncAndValidate = 37,

        [EnumMember(Value="row_version_compare")]
        [Description("Row version comparison")]
        RowVersionComparison = 38,

        [EnumMember(Value="row_version_replicate")]
        [Description("Row version replication")]
        RowVersionReplication = 39,

        // Runs that only trace the planner's table dependencies or the schema; they open no log files.
        [EnumMember(Value="debug_dependencies")]
        [Description("Debug dependencies")]
        DebugDependencies = 91,

        [EnumMember(Value="debug_schema")]
        [Description("Debug schema")]
        DebugSchema = 92,
    }
}
