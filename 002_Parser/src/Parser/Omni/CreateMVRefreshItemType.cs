/*
 * Lists refresh clause items, from Complete (1) to WithRowid (12); Invalid is 0.
 */
namespace Parser.Omni
{
    public enum CreateMVRefreshItemType
    {
        Invalid,
        Complete,
        Fast,
        Force,
        NextDate,
        OnCommit,
        OnDemand,
        StartWithDate,
        UsingEnforcedConstraints,
        UsingItems,
        UsingTrustedConstraints,
        WithPrimaryKey,
        WithRowid
    }
}
