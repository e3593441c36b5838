/*
 * Each GetValue call returns a new 1000-byte array filled with random bytes; Column only stores
 * the column it was assigned.
 */
using Meta.Model;
using Util;

namespace Meta;

public class BlobGen : DataGenerator
{
    TableColumn _column = null;

    public BlobGen() { }

    public override string Name() => nameof(BlobGen);

    public override object GetValue()
    {
        var data = new byte[1000];

        Util.Helper.RandomGenerator.NextBytes(data);
        return data;
    }

    public override TableColumn Column { get => _column; set => _column = value; }
}
