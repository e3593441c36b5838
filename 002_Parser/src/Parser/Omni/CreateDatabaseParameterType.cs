/*
 * Lists the parameters a create-database statement can set, from Invalid at 0 to Template at 9.
 */
namespace Parser.Omni
{
    public enum CreateDatabaseParameterType
    {
        Invalid,
        AllowConnections,
        ConnectionsLimit,
        Encoding,
        IsTemplate,
        LcCollate,
        LcCType,
        Owner,
        Tablespace,
        Template
    }
}
