/*
 * Role choice in SET ROLE; NotSet (0) is the default and stays apart from None (2) and Null (3).
 */
namespace Parser.Teradata
{
    /// <summary>Kind of role in SET ROLE statement.</summary>
    internal enum SetRoleKind
    {
        NotSet,
        All,
        None,
        Null,
        External,
        Named
    }
}
