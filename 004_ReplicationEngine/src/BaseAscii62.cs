/*
 * ExternalFileWriter names each file it writes after a sequence number, written
 * in base 62 with the ASCII digits and letters (0-9, A-Z, a-z) so the names stay short.
 */
public static class BaseAscii62
{
    private const string Digits = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz";

    public static string Encode(ulong value)
    {
        if (value == 0) return "0";

        var chars = new Stack<char>();
        while (value > 0)
        {
            chars.Push(Digits[(int)(value % 62)]);
            value /= 62;
        }
        return new string(chars.ToArray());
    }
}
