/*
 * Orders FunctionInfo entries by Name through string.CompareTo, which compares culture-sensitively
 * and case-aware.
 */
namespace Parser.TSQL.Sybase.Intelli
{
  using System.Collections.Generic;

  public class FunctionComparer : IComparer<FunctionInfo>
  {
    public int Compare(FunctionInfo x, FunctionInfo y)
    {
      return x.Name.CompareTo(y.Name);
    }
  }
}
