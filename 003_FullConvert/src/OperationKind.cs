/*
 * Which kind of work a run operation does, as the run report files its figures: a conversion
 * copies data, a replication writes the differences it finds, a data validation only compares.
 */
using ReplicationEngine;

public static class OperationKind
{
    public static bool HasConversion(ReplicationOperation operation) =>
        operation is ReplicationOperation.Conversion or ReplicationOperation.Export or ReplicationOperation.Import;

    public static bool HasReplication(ReplicationOperation operation) =>
        operation is ReplicationOperation.DataReplication or ReplicationOperation.ComparedDiffReplication
            or ReplicationOperation.ReplicationByRowVersion or ReplicationOperation.BiReplication
            or ReplicationOperation.ReplicateAndValidate or ReplicationOperation.SyncAndValidate
            or ReplicationOperation.RowVersionReplication or ReplicationOperation.Recovery;

    public static bool HasDataValidation(ReplicationOperation operation) =>
        operation is ReplicationOperation.DataComparison or ReplicationOperation.ComparisonByRowVersion
            or ReplicationOperation.RowVersionComparison;
}
