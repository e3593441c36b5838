/*
 * One reading of the machine and process for ComputeMetricBuilder and StateLog: when it was taken,
 * the system CPU counters (/proc/stat), the process's CPU time, I/O bytes (/proc/self/io) and working
 * set, the bytes received and sent on the real network interfaces, the system memory and, for a full
 * sample, the free space of each ready drive. Readings this platform can't give stay null.
 * ComputeMetric is one named value with the least change worth logging and its number format.
 */
using System.Net.NetworkInformation;
using Util.Diagnostics;

/// <summary>A metric line: name, value, the least change worth logging (Epsilon) and its number format.</summary>
internal sealed record ComputeMetric(string Name, double ValueNum, double Epsilon, string Format);

/// <summary>System CPU counters: total and idle (idle + iowait) jiffies, and iowait alone.</summary>
internal readonly record struct LinuxCpuSnapshot(ulong Total, ulong Idle, ulong? IoWait)
{
    internal ulong GetTotal() => Total;
    internal ulong GetIdle() => Idle;
    internal ulong? GetIoWait() => IoWait;
}

/// <summary>System memory in bytes: physical total and available, and the same with the page file (swap) added.</summary>
internal readonly record struct MemoryInfo(long TotalPhysicalBytes, long AvailablePhysicalBytes, long TotalPageFileBytes, long AvailablePageFileBytes)
{
    /// <summary>Physical memory in use.</summary>
    internal long GetUsedPhysicalBytes() => TotalPhysicalBytes - AvailablePhysicalBytes;
}

/// <summary>The process's own counters.</summary>
internal readonly record struct ProcessCounters(TimeSpan? CpuTime, long? ReadBytes, long? WriteBytes, long WorkingSet)
{
    internal TimeSpan? GetCpuTime() => CpuTime;
    internal long? GetReadBytes() => ReadBytes;
    internal long? GetWriteBytes() => WriteBytes;
    internal long GetWorkingSet() => WorkingSet;
}

internal sealed class ComputeSample
{
    private readonly long _timestamp;
    private readonly LinuxCpuSnapshot? _cpu;
    private readonly ProcessCounters _process;
    private readonly long? _received;
    private readonly long? _sent;
    private readonly MemoryInfo? _memory;

    private ComputeSample(bool full)
    {
        _timestamp = Stopwatch.GetTimestamp();
        _cpu = OperatingSystem.IsLinux() ? FileSystemReader.GetLinuxCpuStat() : null;
        _process = ReadProcess();
        (_received, _sent) = ReadNetwork();
        _memory = OperatingSystem.IsWindows() ? WindowsNative.GetWindowsSystemMemory()
            : OperatingSystem.IsLinux() ? FileSystemReader.GetLinuxSystemMemory() : null;
        if (full)
            DriveFreeSpace = SystemProbe.GetReadyDrives().Select(d => (d.Name, d.AvailableFreeSpace)).ToArray();
    }

    /// <summary>Takes a sample now; a full one also reads the drives.</summary>
    internal static ComputeSample TakeSample(bool full) => new(full);

    /// <summary>Stopwatch timestamp of the sample.</summary>
    internal long GetTimestamp() => _timestamp;

    internal LinuxCpuSnapshot? GetCpuSnapshot() => _cpu;

    internal ProcessCounters GetProcessCounters() => _process;

    /// <summary>Bytes received on the real network interfaces.</summary>
    internal long? GetBytesReceived() => _received;

    /// <summary>Bytes sent on the real network interfaces.</summary>
    internal long? GetBytesSent() => _sent;

    internal MemoryInfo? GetMemory() => _memory;

    /// <summary>Free bytes per ready drive (full samples only).</summary>
    internal (string path, long size)[]? DriveFreeSpace { get; }

    private static ProcessCounters ReadProcess()
    {
        using var p = Process.GetCurrentProcess();
        TimeSpan? cpu = null;
        try { cpu = p.TotalProcessorTime; } catch (Exception) { }
        long? read = null, write = null;
        if (OperatingSystem.IsLinux())
        {
            try
            {
                foreach (var line in File.ReadLines("/proc/self/io"))
                {
                    if (line.StartsWith("read_bytes:", StringComparison.Ordinal)) read = FileSystemReader.ParsePctLine(line);
                    else if (line.StartsWith("write_bytes:", StringComparison.Ordinal)) write = FileSystemReader.ParsePctLine(line);
                }
            }
            catch (Exception) { }
        }
        return new ProcessCounters(cpu, read, write, p.WorkingSet64);
    }

    private static (long?, long?) ReadNetwork()
    {
        try
        {
            long rx = 0, tx = 0;
            foreach (var nic in NetworkInterface.GetAllNetworkInterfaces().Where(SystemProbe.IsRealNetworkInterface))
            {
                var s = nic.GetIPStatistics();
                rx += s.BytesReceived;
                tx += s.BytesSent;
            }
            return (rx, tx);
        }
        catch (Exception)
        {
            return (null, null);
        }
    }
}
