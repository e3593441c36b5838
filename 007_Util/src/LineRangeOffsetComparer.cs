/*
 * Orders LineRange values by position: x entirely before y gives -1, entirely after gives 1, and
 * any overlap or shared boundary counts as equal; a null argument throws.
 */
using System.Collections.Generic;

namespace Util;

public class LineRangeOffsetComparer : IComparer<LineRange>
{
    public int Compare(LineRange x, LineRange y)
    {
        static void throw_helper1(string s)
        {
            throw new ArgumentNullException(s);
        }
        if (x == null) { throw_helper1("x"); }
        if (y == null) { throw_helper1("y"); }
        if (x.End < y.Start) { return -1; }
        if (x.Start > y.End) { return 1; }
        return 0;
    }
}
