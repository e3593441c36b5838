/*
 * Describes the rules rebuilt from a column's check constraint. These cover numeric and date
 * ranges with inclusive ends, allowed value lists, a LikePattern and length limits, plus bounds
 * and not-equal conditions tied to other columns or fixed values. Every option is a plain field
 * behind a property, and a null value means that option is unset. HasConstraint sums this up by
 * reporting whether any value-restricting option is present.
 */
namespace Meta.Seeder
{
    using Meta.Model;
    using System;
    public class TableColumnConstraint
    {
        private QualifiedName columnName;
        private double? minNumeric;
        private double? maxNumeric;
        /// <summary>
        /// Both numeric inclusive flags start true and are ignored by HasConstraint, so they matter
        /// only alongside MinNumeric or MaxNumeric.
        /// </summary>
        private bool minInclusive = true;
        private bool maxInclusive = true;
        /// <summary>
        /// Left null until assigned; HasConstraint treats a null array and an empty array alike.
        /// </summary>
        private double[] allowedNumeric;

        private string[] allowedStrings;
        private DateTime? minDate;
        private DateTime? maxDate;
        /// <summary>
        /// The date inclusive flags also start true and are independent of the numeric pair.
        /// </summary>
        private bool minDateInclusive = true;
        private bool maxDateInclusive = true;
        private DateTime[] allowedDates;

        // Advanced Options
        private string likePattern;
        private string minColumnRef;
        private string maxColumnRef;
        /// <summary>
        /// Defaults to 0 and never makes HasConstraint true on its own.
        /// </summary>
        private int minColumnRefOffsetDays = 0;
        /// <summary>
        /// Nullable so that an unset limit stays distinct from a limit of 0; MinLength = 0 still
        /// counts in HasConstraint because only null means unset.
        /// </summary>
        private int? minLength;
        private int? maxLength;
        private string notEqualColumnRef;
        private double? notEqualNumeric;
        private string notEqualString;

        /// <summary>
        /// All references start null and both pairs of inclusive flags start true, so a new
        /// instance reports HasConstraint as false.
        /// </summary>
        public TableColumnConstraint()
        {
        }

        public QualifiedName ColumnName
        {
            get => columnName;
            set => columnName = value;
        }

        public double? MinNumeric
        {
            get => minNumeric;
            set => minNumeric = value;
        }

        public double? MaxNumeric
        {
            get => maxNumeric;
            set => maxNumeric = value;
        }

        public bool MinInclusive
        {
            get => minInclusive;
            set => minInclusive = value;
        }

        public bool MaxInclusive
        {
            get => maxInclusive;
            set => maxInclusive = value;
        }

        public double[] AllowedNumeric
        {
            get => allowedNumeric;
            set => allowedNumeric = value;
        }

        public string[] AllowedStrings
        {
            get => allowedStrings;
            set => allowedStrings = value;
        }

        public DateTime? MinDate
        {
            get => minDate;
            set => minDate = value;
        }

        public DateTime? MaxDate
        {
            get => maxDate;
            set => maxDate = value;
        }

        public bool MinDateInclusive
        {
            get => minDateInclusive;
            set => minDateInclusive = value;
        }

        public bool MaxDateInclusive
        {
            get => maxDateInclusive;
            set => maxDateInclusive = value;
        }

        public DateTime[] AllowedDates
        {
            get => allowedDates;
            set => allowedDates = value;
        }

        public string LikePattern
        {
            get => likePattern;
            set => likePattern = value;
        }

        public string MinColumnRef
        {
            get => minColumnRef;
            set => minColumnRef = value;
        }

        public string MaxColumnRef
        {
            get => maxColumnRef;
            set => maxColumnRef = value;
        }

        public int MinColumnRefOffsetDays
        {
            get => minColumnRefOffsetDays;
            set => minColumnRefOffsetDays = value;
        }

        public int? MinLength
        {
            get => minLength;
            set => minLength = value;
        }

        public int? MaxLength
        {
            get => maxLength;
            set => maxLength = value;
        }

        public string NotEqualColumnRef
        {
            get => notEqualColumnRef;
            set => notEqualColumnRef = value;
        }

        public double? NotEqualNumeric
        {
            get => notEqualNumeric;
            set => notEqualNumeric = value;
        }

        public string NotEqualString
        {
            get => notEqualString;
            set => notEqualString = value;
        }

        /// <summary>
        /// Array options count only when non-empty: for a null array the lifted comparison null
        /// &gt; 0 is false, and an empty array gives 0 &gt; 0, also false. ColumnName, the four
        /// inclusive flags and MinColumnRefOffsetDays take no part in the test.
        /// </summary>
        public bool HasConstraint =>
            MinNumeric != null || MaxNumeric != null || (AllowedNumeric?.Length > 0) ||
            (AllowedStrings?.Length > 0) || MinDate != null || MaxDate != null ||
            (AllowedDates?.Length > 0) || MinColumnRef != null || MaxColumnRef != null ||
            LikePattern != null || MinLength != null || MaxLength != null || NotEqualColumnRef != null || NotEqualNumeric != null || NotEqualString != null;
    }
}
