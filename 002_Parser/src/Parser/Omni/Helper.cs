/*
 * Turns numeric date/time style codes into format pattern strings in two notations and inspects
 * parsed SQL nodes for simple shapes. The style methods are pure switch lookups. The first returns
 * .NET custom format strings and throws on an unknown code. The three SqlFormat methods return
 * patterns for full date-time, date-only and time-only conversions, and fall back to an ISO-like
 * default instead of throwing. IsSimpleScalarSelect and HasFuncInParameter only read AST nodes.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using Parser.Base;
using Parser.Omni.Ast;
using Util;
using Util.Extensions;

namespace Parser.Omni
{
    /// <summary>
    /// In the .NET patterns, MM is the month, mm the minute, HH the 24-hour clock and hh the
    /// 12-hour clock with tt for AM/PM. The SqlFormat patterns use mm for the month, mi for the
    /// minute and hh24 for the 24-hour clock. As a result, style 120 gives "yyyy-MM-dd HH:mm:ss" in
    /// one notation and "yyyy-mm-dd hh24:mi:ss" in the other. Style 114 is listed only in the
    /// SqlFormat methods, and the .NET method throws for it.
    /// </summary>
    public static class Helper
    {
        // See: https://learn.microsoft.com/en-us/sql/t-sql/functions/cast-and-convert-transact-sql?view=sql-server-ver16#:~:text=Date%20and%20Time%20Styles
        public static string SqlServerDateTimeStyleFormat(int style) =>
            style switch
            {
                0 or 100 => "MMM dd yyyy hh:mmtt",
                1 => "MM/dd/yy",
                101 => "MM/dd/yyyy",
                2 => "yy.MM.dd",
                102 => "yyyy.MM.dd",
                3 => "dd/MM/yy",
                103 => "dd/MM/yyyy",
                4 => "dd.MM.yy",
                104 => "dd.MM.yyyy",
                5 => "dd-MM-yy",
                105 => "dd-MM-yyyy",
                6 => "dd MMM yy",
                106 => "dd MMM yyyy",
                7 => "MMM dd, yy",
                107 => "MMM dd, yyyy",
                8 or 24 or 108 => "HH:mm:ss",
                9 or 109 => "MMM dd yyyy hh:mm:ss:ffffffftt",
                10 => "MM-dd-yy",
                110 => "MM-dd-yyyy",
                11 => "yy/MM/dd",
                111 => "yyyy/MM/dd",
                12 => "yyMMdd",
                112 => "yyyyMMdd",
                13 or 113 => "dd MMM yyyy HH:mm:ss:fffffff",
                14 => "HH:mm:ss:fffffff",
                20 or 120 => "yyyy-MM-dd HH:mm:ss",
                21 or 25 or 121 => "yyyy-MM-dd HH:mm:ss.fffffff",
                22 => "MM/dd/yy hh:mm:ss:fffffff tt",
                23 => "yyyy-MM-dd",
                126 => "yyyy-MM-ddTHH:mm:ss.fffffff",
                127 => "yyyy-MM-ddTHH:mm:ss.fffffffZ",
                130 => "dd MMM yyyy hh:mm:ss:fffffff tt",
                131 => "dd/MM/yyyy hh:mm:ss:fffffff tt",
                _ => throw new ArgumentOutOfRangeException(nameof(style), style, null)
            };

        // See: https://learn.microsoft.com/en-us/sql/t-sql/functions/cast-and-convert-transact-sql?view=sql-server-ver16#date-and-time-styles
        public static string SqlServerDateTimeStyleSqlFormat(int style) =>
            style switch
            {
                0 or 100 => "mon dd yyyy hh:miAM", // (or PM)
                1 => "mm/dd/yy",
                101 => "mm/dd/yyyy",
                2 => "yy.mm.dd",
                102 => "yyyy.mm.dd",
                3 => "dd/mm/yy",
                103 => "dd/mm/yyyy",
                4 => "dd.mm.yy",
                104 => "dd.mm.yyyy",
                5 => "dd-mm-yy",
                105 => "dd-mm-yyyy",
                10 => "mm-dd-yy",
                110 => "mm-dd-yyyy",
                11 => "yy/mm/dd",
                111 => "yyyy/mm/dd",
                12 => "yymmdd",
                112 => "yyyymmdd",
                23 => "yyyy-mm-dd",
                8 or 24 or 108 => "hh24:mi:ss",
                14 or 114 => "hh24:mi:ss.ff",
                20 or 120 => "yyyy-mm-dd hh24:mi:ss",
                21 or 25 or 121 => "yyyy-mm-dd hh24:mi:ss.ff",
                22 => "mm/dd/yy hh:mi:ss AM", // (or PM)
                126 or 127 => "yyyy-mm-ddThh24:mi:ss.ff",
                6 => "dd mon yy",
                106 => "dd mon yyyy",
                7 => "Mon dd, yy",
                107 => "Mon dd, yyyy",
                9 or 109 => "Mon dd yyyy hh:mi:ss:ffAM", // (or PM) 
                13 or 113 => "dd mon yyyy hh24:mi:ss:ff",
                130 => "dd mon yyyy hh:mi:ss:ffAM", // (or PM)
                131 => "dd/mm/yyyy hh:mi:ss:ffAM", // (or PM)
                _ => "yyyy-mm-dd hh24:mi:ss"
            };

        // See: https://learn.microsoft.com/en-us/sql/t-sql/functions/cast-and-convert-transact-sql?view=sql-server-ver16#date-and-time-styles
        public static string SqlServerDateStyleSqlFormat(int style) =>
            style switch
            {
                1 => "mm/dd/yy",
                101 => "mm/dd/yyyy",
                2 => "yy.mm.dd",
                102 => "yyyy.mm.dd",
                3 => "dd/mm/yy",
                103 => "dd/mm/yyyy",
                4 => "dd.mm.yy",
                104 => "dd.mm.yyyy",
                5 => "dd-mm-yy",
                105 => "dd-mm-yyyy",
                10 => "mm-dd-yy",
                110 => "mm-dd-yyyy",
                11 => "yy/mm/dd",
                111 => "yyyy/mm/dd",
                12 => "yymmdd",
                112 => "yyyymmdd",
                6 => "dd mon yy",
                13 or 106 or 113 => "dd mon yyyy",
                7 => "Mon dd, yy",
                107 => "Mon dd, yyyy",
                0 or 100 => "mon dd yyyy", // (or yyyy-mm-dd)
                _ => "yyyy-mm-dd"
            };

        /// <summary>
        /// Keeps only the time part of a style. Codes 20 and 120, which are full date-time styles
        /// elsewhere, give "hh24:mi:ss" here. Any code not listed, such as 121, falls to
        /// "hh24:mi:ss.ff" with fractional seconds.
        /// </summary>
        public static string SqlServerTimeStyleSqlFormat(int style) =>
            style switch
            {
                0 or 100 => "hh:mi AM", // (or hh:miPM for 0 or hh:mi:ss:mmmAM for 100 or hh:mi:ss:mmmPM)
                8 or 20 or 24 or 108 or 120 => "hh24:mi:ss",
                22 => "hh:mi:ss AM", // (or PM)
                _ => "hh24:mi:ss.ff"
            };

        /// <summary>
        /// True when the query block has exactly one select-list item and no FROM clause, as in
        /// SELECT 1 + 2. Subquery and QueryBlock are dereferenced without null checks.
        /// </summary>
        public static bool IsSimpleScalarSelect(Select select)
        {
            var queryBlock = select.Subquery.QueryBlock;

            return queryBlock.SelectList.Items.Length == 1 && queryBlock.From == null;
        }

        /// <summary>
        /// Reports whether the argument at a 1-based position is a call to funcName and returns
        /// that call through func. For example, with arguments (x, CONVERT(a, b)), position 2 and
        /// funcName "CONVERT", index 1 is read, the name is compared, and on a match func is that
        /// call.
        /// </summary>
        public static bool HasFuncInParameter(FunctionCallParameter[] parameters,
            int position, string funcName, 
            [MaybeNullWhen(false)] out StandardFunctionExpression func)
        {
            func = null;
            // Zero or a negative position throws, while a position past the end counts as an
            // absent argument and returns false.
            if (position < 1)
                throw new ArgumentOutOfRangeException(nameof(position), position, null);

            if (parameters.Length < position)
                return false;

            var param = parameters[position - 1];
            // A null entry, or an argument that is any other kind of expression, returns false.
            if (param?.Expression is not StandardFunctionExpression f)
                return false;

            // A null or empty funcName skips the name test, so any function call with at least one
            // argument matches.
            if (!funcName.IsNullOrEmpty() && !f.Name.AsString.EqualsSimple(funcName))
                return false;

            var par = f.Parameters;
            // This check runs after the name comparison, so only a matching function call with no
            // arguments at that position throws.
            if (par == null || par.Length <= 0)
                throw new TranspilationException(funcName + " requires a parameter");

            func = f;

            return true;
        }
    }
}
