/*
 * Declares an auto-completer class that has no fields or methods.
 */
namespace Parser.TSQL.Sybase.Intelli
{
  public class AutoCompleter
  {
  }
}
