/*
 * Classifies each action in an alter-table statement. The actions range from adding or dropping
 * columns, keys, checks, periods and partitions to switches for compression, logging, locking,
 * volatility and access control. Combined forms get their own members, such as CompressYesAdaptive
 * beside CompressYes, so a handler matches exactly one member per written form.
 */
namespace Parser.Db2;

internal enum AlterTableItemType
{
    /// <summary>
    /// Invalid is zero, so an item whose kind was never set reads as Invalid.
    /// </summary>
    Invalid,
    ActivateColumnAccessControl,
    ActivateNotLoggedInitially,
    ActivateNotLoggedInitiallyWithEmptyTable,
    ActivateRowAccessControl,
    AddCheck,
    AddColumn,
    AddDistribution,
    AddForeignKey,
    AddPeriod,
    AddPrimaryKey,
    AddRestrictOnDrop,
    AddSecurityPolicy,
    AddUnique,
    AddVersioning,
    AlterCheck,
    AlterColumn,
    AlterForeignKey,
    AppendOff,
    AppendOn,
    AttachPartition,
    CompressNo,
    CompressYes,
    CompressYesAdaptive,
    CompressYesStatic,
    DataCaptureChanges,
    DataCaptureChangesWithLongVar,
    DataCaptureNone,
    DeactivateColumnAccessControl,
    DeactivateRowAccessControl,
    DetachPartition,
    DropCheck,
    DropColumn,
    DropConstraint,
    DropDistribution,
    DropForeignKey,
    DropPeriod,
    DropPrimaryKey,
    DropRestrictOnDrop,
    DropSecurityPolicy,
    DropUnique,
    DropVersioning,
    LockSizeBlockInsert,
    LockSizeRow,
    LockSizeTable,
    LogIndexBuildNull,
    LogIndexBuildOff,
    LogIndexBuildOn,
    NotVolatile,
    NotVolatileCardinality,
    PctFree,
    RenameColumn,
    Volatile,
    VolatileCardinality
}
