/*
 * Models an interval value split into per-unit amounts from years down to seconds, each an
 * optional IntegerLiteral, plus From and To markers for the range of units written. The unit
 * amounts are linked to this node and visited; From and To are plain IntervalType values and are
 * never visited. AcceptChildren reports the set units from largest to smallest, so for an interval
 * with only Days and Hours a visitor receives the days literal and then the hours literal.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast
{
    /// <see langword="interval" /> <see langword="year" /> <see langword="to" /> <see langword="month" />
    public sealed class IntervalExpression : Expression
    {
        public IntervalExpression(TextRange textRange) : base(textRange)
        { }

        /// <summary>
        /// Each unit field stays null when that unit is absent; nothing here derives one unit from
        /// another, so months are not folded into years.
        /// </summary>
        private IntegerLiteral _years;

        //interval '1' year
        [Child]
        public IntegerLiteral Years
        {
            get => _years;
            init
            {
                _years = value;
                value?.SetParentNode(this);
            }
        }

        private IntegerLiteral _months;

        //interval '1' MONTH
        [Child]
        public IntegerLiteral Months
        {
            get => _months;
            init
            {
                _months = value;
                value?.SetParentNode(this);
            }
        }

        private IntegerLiteral _days;

        //interval '1' DAY
        [Child]
        public IntegerLiteral Days
        {
            get => _days;
            init
            {
                _days = value;
                value?.SetParentNode(this);
            }
        }

        private IntegerLiteral _hours;

        //interval '1' HOUR
        [Child]
        public IntegerLiteral Hours
        {
            get => _hours;
            init
            {
                _hours = value;
                value?.SetParentNode(this);
            }
        }

        private IntegerLiteral _minutes;

        //interval '1' MINUTE
        [Child]
        public IntegerLiteral Minutes
        {
            get => _minutes;
            init
            {
                _minutes = value;
                value?.SetParentNode(this);
            }
        }

        private IntegerLiteral _seconds;

        //interval '1' SECOND
        [Child]
        public IntegerLiteral Seconds
        {
            get => _seconds;
            init
            {
                _seconds = value;
                value?.SetParentNode(this);
            }
        }

        /// <summary>
        /// From and To are independent values; the class does not check them against each other or
        /// against which unit fields are set.
        /// </summary>
        private readonly IntervalType _from;

        public IntervalType From
        {
            get => _from;
            init
            {
                _from = value;
            }
        }

        private readonly IntervalType _to;

        public IntervalType To
        {
            get => _to;
            init
            {
                _to = value;
            }
        }

        public override String NodeName => "Interval expression";

        /// <summary>
        /// Visit order runs years, months, days, hours, minutes, seconds regardless of From and To.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Years != null)
            {
                visitor.Visit(Years);
            }
            if (Months != null)
            {
                visitor.Visit(Months);
            }
            if (Days != null)
            {
                visitor.Visit(Days);
            }
            if (Hours != null)
            {
                visitor.Visit(Hours);
            }
            if (Minutes != null)
            {
                visitor.Visit(Minutes);
            }
            if (Seconds != null)
            {
                visitor.Visit(Seconds);
            }
            base.AcceptChildren(ref visitor);
        }
    }
}
