/*
 * Object kinds a DROP statement can name, spanning tables, views, indexes, routines, security
 * objects, federation objects and storage. SpecificFunction and SpecificMethod are separate from
 * Function, so a drop by specific name has its own member.
 */
namespace Parser.Db2;

internal enum DropObjectKind
{
    Invalid,
    Alias,
    Bufferpool,
    Database,
    EventMonitor,
    Function,
    FunctionMapping,
    Index,
    IndexExtension,
    Mask,
    MaterializedQueryTable,
    Module,
    Nickname,
    Permission,
    Procedure,
    Role,
    Schema,
    SecurityLabel,
    SecurityLabelComponent,
    SecurityPolicy,
    Sequence,
    Server,
    SpecificFunction,
    SpecificMethod,
    Stogroup,
    Synonym,
    Table,
    Tablespace,
    Transform,
    Trigger,
    TrustedContext,
    Type,
    TypeMapping,
    UserMapping,
    Variable,
    View,
    Wrapper,
    Xsrobject
}
