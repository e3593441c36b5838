/*
 * Declares Reformat as a public class with no members.
 */
namespace Parser.TSQL.SqlServer.Intelli
{
    public class Reformat
    {
    }
}
