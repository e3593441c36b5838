/*
 * Declares a refactoring class that has no fields or methods.
 */
namespace Parser.TSQL.Sybase.Intelli
{
  public class Refactoring
  {
  }
}
