/*
 * Options allowed after a create-table-as-query. They cover data initialization and refresh, query
 * optimization, whether source defaults and identity attributes are included or excluded, and who
 * maintains the table. Invalid is zero.
 */
namespace Parser.Db2;

internal enum CreateTableSelectOptionsType
{
    Invalid,
    DataInitiallyDeferredRefreshDeferred,
    DataInitiallyDeferredRefreshImmediate,
    DisableQueryOptimization,
    EnableQueryOptimization,
    ExcludingColumnDefaults,
    ExcludingDefaults,
    ExcludingIdentity,
    ExcludingIdentityColumnAttributes,
    IncludingColumnDefaults,
    IncludingDefaults,
    IncludingIdentity,
    IncludingIdentityColumnAttributes,
    MaintainedByFederatedTool,
    MaintainedByReplication,
    MaintainedByUser
}
