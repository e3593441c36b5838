/*
 * Declares Refactoring as a public class with no members.
 */
namespace Parser.TSQL.SqlServer.Intelli
{
    public class Refactoring
    {
    }
}
