/*
 * Reads Linux system text files such as /proc/stat, /proc/meminfo and /proc/cpuinfo, and parses
 * them into numbers. Whenever a file is missing, malformed or unreadable, a reader returns null or
 * default so its caller can fall back. Readers match lines by prefix and share two parsing helpers
 * that take the text after the colon. No state is kept between calls, so the readers can be called
 * in any order.
 */
using System.Globalization;

internal static class FileSystemReader
{
    /// <summary>
    /// Sums every field of the aggregate cpu line as the total and reports idle plus iowait as the
    /// idle share. For "cpu 10 0 5 80 5", total is 100, idle is 85 and iowait is 5. The method
    /// returns default when the line is absent or has fewer than five fields.
    /// </summary>
    internal static LinuxCpuSnapshot? GetLinuxCpuStat()
    {
        try
        {
            string content = File.ReadAllLines("/proc/stat").FirstOrDefault() ?? string.Empty;
            if (content == null || !content.StartsWith("cpu ", StringComparison.Ordinal))
                return default;

            string[] parts = content[4..].Split(' ', StringSplitOptions.RemoveEmptyEntries);
            if (parts.Length < 5)
                return default;

            ulong total = 0;
            foreach (string v in parts)
            {
                // A single non-numeric field rejects the whole line, which also means the two
                // Parse calls below cannot throw.
                if (!ulong.TryParse(v, out ulong kv)) return default;
                total += kv;
            }

            // Campos[3]=idle, [4]=iowait
            ulong idle = ulong.Parse(parts[3]);
            ulong iowait = ulong.Parse(parts[4]);

            return new LinuxCpuSnapshot(total, idle + iowait, iowait);
        }
        catch { return default; }
    }

    /// <summary>
    /// Lee MemTotal, MemAvailable, SwapTotal y SwapFree desde /proc/meminfo (valores en kB → bytes).
    /// </summary>
    internal static MemoryInfo? GetLinuxSystemMemory()
    {
        try
        {
            long total = 0L;
            long avail = 0L;
            long swapTotal = 0L;
            long swapFree = 0L;

            foreach (string line in File.ReadLines("/proc/meminfo"))
            {
                if (line.StartsWith("MemTotal:", StringComparison.Ordinal))
                    total = ParseMemLine(line);
                else if (line.StartsWith("MemAvailable:", StringComparison.Ordinal))
                    avail = ParseMemLine(line);
                else if (line.StartsWith("SwapTotal:", StringComparison.Ordinal))
                    swapTotal = ParseMemLine(line);
                else if (line.StartsWith("SwapFree:", StringComparison.Ordinal))
                    swapFree = ParseMemLine(line);
            }

            // A missing or zero MemTotal counts as no data, so BuildMemory falls back to the GC
            // figure.
            if (total == 0L) return null;

            // The last two values add swap to RAM, so 8 GiB of RAM and 2 GiB of swap give 10 GiB
            // for the third value.
            return new MemoryInfo(total, avail, total + swapTotal, avail + swapFree);
        }
        catch { return null; }
    }

    internal static (long First, long Second)? GetLinuxValuePair()
    {
        try
        {
            long first = -1L;
            long second = -1L;
            foreach (string line in File.ReadLines(""))
            {
                if (line.StartsWith("", StringComparison.Ordinal))
                    first = ParsePctLine(line);
                else if (line.StartsWith("", StringComparison.Ordinal))
                    second = ParsePctLine(line);
            }

            return first >= 0L && second >= 0L ? (first, second) : null;
        }
        catch { return null; }
    }

    internal static long? GetLinuxMemoryLimit()
    {
        long? limit = ReadFileAsLong("") ?? ReadFileAsLong("");
        // Only values above zero and below half of long.MaxValue are kept; zero, negative and very
        // large values all return null.
        if (limit > 0L && limit < long.MaxValue / 2)
            return limit;
        return null;
    }

    /// <summary>
    /// Lee model name desde /proc/cpuinfo y la frecuencia en MHz desde cpuinfo_max_freq o /proc/cpuinfo.
    /// </summary>
    internal static (string? Model, int? MaxMhz) GetLinuxCpuInfo()
    {
        string? model = null;
        long? freqC = ReadFileAsLong("/sys/devices/system/cpu/cpu0/cpufreq/cpuinfo_max_freq");
        // The frequency file holds kHz, so 3600000 becomes 3600 MHz. A missing or non-positive
        // value leaves maxMhz null, and the cpu MHz line below can then supply it.
        int? maxMhz = freqC > 0L ? (int)(freqC.Value / 1000) : null;
        try
        {
            foreach (string line in File.ReadLines("/proc/cpuinfo"))
            {
                // Only the first model name line and the first cpu MHz line are used. The MHz
                // value is parsed in invariant culture and truncated, so 2893.437 gives 2893.
                if (model == null && line.StartsWith("model name", StringComparison.Ordinal))
                {
                    model = line.Substring(line.IndexOf(':') + 1).Trim();
                }
                else if (!maxMhz.HasValue && line.StartsWith("cpu MHz", StringComparison.Ordinal))
                {
                    if (double.TryParse(line.AsSpan(line.IndexOf(':') + 1).Trim(),
                                       CultureInfo.InvariantCulture, out double mhz))
                        maxMhz = (int)mhz;
                }
            }
        }
        catch { }
        return (model, maxMhz);
    }

    /// <summary>
    /// First tries one file that holds the quota and the period separated by a space, and returns
    /// their ratio; for example, 120000 100000 gives 1.2. A non-numeric quota or a non-positive
    /// period returns null. Otherwise both values are read from separate files and must both be
    /// positive.
    /// </summary>
    internal static double? GetLinuxCpuQuota()
    {
        try
        {
            if (File.Exists(""))
            {
                string[] parts = File.ReadAllText("").Trim().Split(' ');
                if (parts.Length == 2 &&
                    long.TryParse(parts[0], out long quota) &&
                    long.TryParse(parts[1], out long period) &&
                    period > 0L)
                    return (double)quota / period;
                return null;
            }

            long? quotaUs = ReadFileAsLong("");
            long? periodUs = ReadFileAsLong("");
            if (quotaUs is not > 0L || periodUs is not > 0L)
                return null;

            return (double)quotaUs.Value / periodUs.Value;
        }
        catch { return null; }
    }

    /// <summary>
    /// Trims the trailing newline before parsing; a missing file, unparsable text or a read error
    /// all return null.
    /// </summary>
    private static long? ReadFileAsLong(string path)
    {
        try
        {
            if (File.Exists(path) && long.TryParse(File.ReadAllText(path).Trim(), out long value))
                return value;

            return null;
        }
        catch { return null; }
    }

    /// <summary>
    /// Keeps the number between the colon and the unit, then converts kB to bytes. "MemTotal:
    /// 16384256 kB" gives 16777478144, and unparsable text gives 0.
    /// </summary>
    internal static long ParseMemLine(string line)
    {
        ReadOnlySpan<char> valueSpan = line.AsSpan(line.IndexOf(':') + 1).Trim();
        int spaceIdx = valueSpan.IndexOf(' ');
        if (spaceIdx > 0)
            valueSpan = valueSpan.Slice(0, spaceIdx);

        return long.TryParse(valueSpan, out long kb) ? kb * 1024L : 0L;
    }

    /// <summary>
    /// Returns -1 rather than 0 for unparsable text, so a real zero stays distinct; the pair reader
    /// treats a negative value as not found.
    /// </summary>
    internal static long ParsePctLine(string line)
    {
        ReadOnlySpan<char> valueSpan = line.AsSpan(line.IndexOf(':') + 1).Trim();
        return long.TryParse(valueSpan, out long pct) ? pct : -1L;
    }
}
