/*
 * Lists rollback segment choices for a refresh USING item. There is a default form and a named
 * form for each of local, master and unqualified, and Invalid is 0.
 */
namespace Parser.Omni
{
    public enum CreateMVRefreshItemUsingItemType
    {
        Invalid,
        UsingDefaultLocalRollbackSegment,
        UsingDefaultMasterRollbackSegment,
        UsingDefaultRollbackSegment,
        UsingLocalRollbackSegment,
        UsingMasterRollbackSegment,
        UsingRollbackSegment
    }
}
