/*
 * Produces random values that fit a column's decimal precision and scale.
 */
using System;
using Meta.Model;
using Util;

namespace Meta;

public class DecimalGen : DataGenerator
{
    public override string Name() => "DecimalGen";

    public override object GetValue()
    {
        // For precision 5 and scale 2, NextDouble is multiplied by 99999 and divided by 100,
        // giving 0 up to 999.99 after rounding to two places. The result is returned as a double.
        return Math.Round(Util.Helper.RandomGenerator.NextDouble() * (Math.Pow(10, Column.DataType.Precision) - 1) / Math.Pow(10, Column.DataType.Scale), Column.DataType.Scale);
    }

    public override TableColumn Column { get; set; }
}
