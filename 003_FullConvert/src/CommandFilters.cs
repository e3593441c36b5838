/*
 * Which phases of a table synchronization run (TableLoadOptions.SetCommandFilter): All runs deletes,
 * inserts and updates, and Invalid none of them. 004 keeps the same enum nested in its static
 * ReplicationRunner, which 003's own ReplicationRunner hides here.
 */
public static class CommandFilters
{
    public enum CommandFilterType
    {
        Invalid,
        Insert,
        Update,
        Delete,
        All
    }
}
