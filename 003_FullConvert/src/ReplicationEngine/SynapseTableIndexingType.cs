/*
 * Table storage kinds with implicit values: Invalid 0, Heap 1, ColumnStore 2, Index 3.
 */
namespace ReplicationEngine
{
    public enum SynapseTableIndexingType
    {
        Invalid, Heap, ColumnStore, Index
    }
}
