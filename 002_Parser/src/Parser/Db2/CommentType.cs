/*
 * Object kinds a COMMENT ON statement can target, ranging from tables, columns and constraints to
 * security, workload and federation objects. Column and TableColumns are separate members, so a
 * comment on a single column and a multi-column comment list take different paths. Invalid is
 * zero.
 */
namespace Parser.Db2;

internal enum CommentType
{
    Invalid,
    Alias,
    AuditPolicy,
    Column,
    Constraint,
    Function,
    FunctionMapping,
    HistogramTemplate,
    Index,
    Mask,
    Module,
    Nick,
    Package,
    PartitionGroup,
    Permission,
    Procedure,
    Role,
    Schema,
    SecurityLabel,
    SecurityLabelComponent,
    SecurityPolicy,
    Sequence,
    Server,
    ServerOption,
    ServerOptionRemoteServer,
    ServiceClass,
    StorageGroup,
    Table,
    TableColumns,
    Tablespace,
    Threshold,
    Trigger,
    TrustedContext,
    Type,
    TypeMapping,
    UsageList,
    Variable,
    VersionId,
    WorkActionSet,
    WorkClassSet,
    Workload,
    Wrapper,
    XsrObject
}
