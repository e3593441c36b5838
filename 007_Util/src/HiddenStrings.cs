/*
 * Placeholder accessors of the program's hidden text. The shipped decoder
 * (ha.cs, hc.cs) and the obfuscator's resource are not in the source, so nothing is decoded: each
 * accessor answers "#" + its argument (invariant culture), distinct per id and the same on every call.
 */
using System.Globalization;

/// <summary>Placeholder for the hidden-string decoder ha.bkk (ha.cs stays out of the build).</summary>
internal static class ha
{
    internal static string bkk(int id) => "#" + id.ToString(CultureInfo.InvariantCulture);
}

/// <summary>Placeholder for the obfuscator's resource accessor fm (CompressionHelper's default key and password).</summary>
internal static class fm
{
    internal static string bdd() => "#" + nameof(bdd);

    internal static fm.Store dje_zQT4PNK5ULTJBH68JNA5B3UTVJFZ89HF7BD6B24QHPJWFDD3V66X8YTSM2EBQ_ejd() => Store.Instance;

    /// <summary>Answers a placeholder made from the key for every lookup.</summary>
    internal sealed class Store
    {
        internal static readonly Store Instance = new();

        internal object dje_tpcB8YwNhGt2MoHK(string key, string fallback) => "#" + key;
    }
}

namespace Util
{
    /// <summary>Placeholder for the hidden strings looked up by key (Lang._("@...")).</summary>
    public static class Lang
    {
        public static string _(string key) => "#" + key;
    }

    /// <summary>Placeholder for the hidden strings looked up by id (EncryptedStrings.Get(id)).</summary>
    public static class EncryptedStrings
    {
        public static string Get(int id) => "#" + id.ToString(CultureInfo.InvariantCulture);
    }
}
