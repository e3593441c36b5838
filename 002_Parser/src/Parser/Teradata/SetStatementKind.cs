/*
 * Kind of SET statement; Variable is 0 and is therefore the default value.
 */
namespace Parser.Teradata
{
    /// <summary>Kind of SET statement.</summary>
    internal enum SetStatementKind
    {
        Variable,
        QueryBand,
        Session,
        TimeZone,
        Role,
        TransformGroup
    }
}
