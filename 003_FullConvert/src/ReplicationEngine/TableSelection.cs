/*
 * Which tables an action covers; None is zero, the default value.
 */
namespace ReplicationEngine
{
    public enum TableSelection
    {
        None = 0,
        All = 1,
        Selected = 2,
        Unselected = 3
    }
}
