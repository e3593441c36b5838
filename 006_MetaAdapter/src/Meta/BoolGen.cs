/*
 * Each GetValue call returns true or false with even odds, since Next(2) yields 0 or 1; Column
 * only stores the assigned column.
 */
using Meta.Model;
using Util;

namespace Meta;

public class BoolGen : DataGenerator
{
    TableColumn _column = null;

    public BoolGen() { }

    public override string Name() => nameof(BoolGen);

    public override object GetValue()
    {
        return Util.Helper.RandomGenerator.Next(2) == 1;
    }

    public override TableColumn Column { get => _column; set => _column = value; }
}
