/*
 * Two ways of creating tables, initialization file or SQL; zero is unset.
 */
namespace ReplicationEngine
{
    public enum CreateTableType
    {
        Invalid = 0,
        InitializeFile = 1,
        Sql = 2
    }
}
