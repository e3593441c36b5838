/*
 * Wraps one row's values and picks columns from them by position.
 */
#nullable enable

internal readonly record struct RowValues(object[] Values)
{
    /// <summary>
    /// index [2, 0] yields Values[2] then Values[0]; a position outside Values throws.
    /// </summary>
    public object[] SelectValues(int[] index)
    {
        object[] result = new object[index.Length];
        for (int i = 0; i < index.Length; i++)
            result[i] = Values[index[i]];
        return result;
    }

    public void GetValues(out object[] values)
        => values = this.Values;
}
