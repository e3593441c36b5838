/*
 * Marks a Method entry as a procedure. It adds no members of its own.
 */
namespace Parser.TSQL.Sybase.Intelli
{
  public class ProcedureMethod : Method
  {
  }
}
