/*
 * Orders FunctionInfo entries by Name using culture-sensitive string comparison.
 */
using System.Collections.Generic;

namespace Parser.TSQL.SqlServer.Intelli
{
    public class FunctionComparer : IComparer<FunctionInfo>
    {
        public int Compare(FunctionInfo x, FunctionInfo y)
        {
            return x.Name.CompareTo(y.Name);
        }
    }
}
