/*
 * Marks a Method entry as a function. It adds no members of its own.
 */
namespace Parser.TSQL.Sybase.Intelli
{
  public class FunctionMethod : Method
  {
  }
}
