/*
 * Kind of user object; User is 0 and is therefore the default.
 */
namespace Parser.Teradata
{
    /// <summary>Kind of user object: user, database, role, or profile.</summary>
    internal enum UserObjectKind
    {
        User,
        Database,
        Role,
        Profile
    }
}
