/*
 * Keeps an integer constant as source text and parses it on each call; Evaluate returns Int64.
 */
using System;
using System.Globalization;
using Parser.Base;

namespace Parser.Omni.Ast
{
    public class IntegerLiteral : ConstantExpression
    {
        public IntegerLiteral(String valueText, TextRange textRange) : base(valueText, textRange)
        { }

        /// <summary>
        /// No sign or spaces are allowed; "1E3" gives 1000, and "12.7" gives 12.7, which AsInt32
        /// truncates to 12.
        /// </summary>
        public Decimal AsDecimal() =>
            Decimal.Parse(ValueText, NumberStyles.AllowExponent | NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture);

        public Int32 AsInt32() => (Int32)AsDecimal();
        public Int64 AsInt64() => (Int64)AsDecimal();
        public Int64 AsLong() => (Int64)AsDecimal();

        public override Object Evaluate() => AsLong();

        /// <summary>
        /// Null in, null out; 42 yields text "42" with an empty range.
        /// </summary>
        public static IntegerLiteral Build(Int32? value)
        {
            if (!value.HasValue)
            {
                return null;
            }
            return new IntegerLiteral($"{value}", TextRange.Empty);
        }

        public override String NodeName => "Integer literal";
    }
}
