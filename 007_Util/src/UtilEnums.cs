namespace Util;

public static class UtilEnums
{
    public enum PlatformType
    {
        Unknown,
        Windows,
        Linux,
        Mac
    }

    /// <summary>
    /// Converts a size given in the specified unit to the equivalent number of bytes.
    /// Example: Size of 10 kb = 10 * 1024
    /// </summary>
    public static long? ToBytes(this ByteUnit enumValue, long? size) => enumValue switch
    {
        ByteUnit.Byte => size,
        ByteUnit.Kilobyte => size * 1024,
        ByteUnit.Megabyte => size * 1024 * 1024,
        ByteUnit.Gigabyte => size * 1024 * 1024 * 1024,
        ByteUnit.Terabyte => size * 1024 * 1024 * 1024 * 1024
    };
}
