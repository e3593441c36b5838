/*
 * Declares a reformatting class that has no fields or methods.
 */
namespace Parser.TSQL.Sybase.Intelli
{
  public class Reformat
  {
  }
}
