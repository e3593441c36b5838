/*
 * Produces random test values for date, time and year columns. Name and GetValue both classify the
 * column's ColumnType through GetDateTimeType, so Column must be set before either is called.
 * Unsupported types throw at that point.
 */
using System;
using Meta.Model;
using Util;

namespace Meta
{
    public class DateTimeGen : DataGenerator
    {
        readonly Random random = new Random();

        public override string Name()
        {
            return GetDateTimeType(Column.DataType.ColumnType) switch
            {
                DateTimeType.DateTime => "DateTimeGen",

                DateTimeType.Date => "DateGen",

                DateTimeType.Time => "TimeStampGen",

                DateTimeType.Year => "YearGen",

                _ => throw new System.Runtime.CompilerServices.SwitchExpressionException(Column.DataType.ColumnType)
            };
        }

        /// <summary>
        /// DATE and the SQL Server date-time types all map to DateTime, TIME and TIMESTAMP map to
        /// Time, and YEAR maps to Year. Any other type throws an Exception that names it, before
        /// the callers' switches run.
        /// </summary>
        private DateTimeType GetDateTimeType(ColumnType columnType)
        {
            switch (columnType)
            {
                case ColumnType.DATE:
                case ColumnType.SMALLDATETIME_mssql:
                case ColumnType.DATETIME:
                case ColumnType.DATETIME2_mssql:
                    return DateTimeType.DateTime;
                
                case ColumnType.TIME:
                case ColumnType.TIMESTAMP:
                    return DateTimeType.Time;

                case ColumnType.YEAR:
                    return DateTimeType.Year;
                
                default:
                    throw new Exception($"DateTimeGen. Unsupported type '{columnType}'");
            }
        }
        
        public override object GetValue()
        {
            var dateTimeType = GetDateTimeType(Column.DataType.ColumnType);
            switch (dateTimeType)
            {
                case DateTimeType.DateTime:
                    // Gives a moment 0 to 4999 whole days before now with the current time of day
                    // kept, since Next(5000) returns 0 through 4999.
                    return DateTime.Now.AddDays(-Util.Helper.RandomGenerator.Next(5000));
                
                case DateTimeType.Date:
                    return DateTime.Now.AddDays(-Util.Helper.RandomGenerator.Next(5000));

                case DateTimeType.Time:
                    // Gives a moment up to 4999 seconds, about 83 minutes, before now, returned as
                    // a full DateTime.
                    return DateTime.Now.AddSeconds(-Util.Helper.RandomGenerator.Next(5000));

                case DateTimeType.Year:
                   // Returns an int from 1900 to 1999, not a DateTime.
                   return 1900 + Util.Helper.RandomGenerator.Next(100);
               
                default:
                    throw new System.Runtime.CompilerServices.SwitchExpressionException(Column.DataType.ColumnType);
            }
        }

        private Meta.Model.TableColumn column;
        public override TableColumn Column { get => column; set => column = value; }
    }
}
