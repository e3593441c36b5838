/*
 * Lists what a created index is built on; Invalid is the zero default.
 */
namespace Parser.Omni
{
    public enum CreateIndexOnType
    {
        Invalid,
        BitmapJoin,
        Cluster,
        Table
    }
}
