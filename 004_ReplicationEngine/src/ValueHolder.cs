/*
 * Small value boxes. ValueHolder<T> carries a value through the column-name
 * grouping of MetadataLoader; Holder<T> is the JSON body that LicenseCache posts to the licence
 * server.
 */
public sealed class ValueHolder<T>(T value)
{
    public T GetValue() => value;
}

public sealed class Holder<T>(T value)
{
    public T Value { get; set; } = value;
}
