/*
 * Host probes of the startup report and the samples: the drives that can be read, the network
 * interfaces that are real (up, not loopback or tunnel), the Windows memory and CPU facts, and the
 * clean-up of names written into the log.
 */
using System.Net.NetworkInformation;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;

internal static class SystemProbe
{
    /// <summary>Drives that are ready and hold files (fixed, removable, network).</summary>
    internal static IEnumerable<DriveInfo> GetReadyDrives()
    {
        DriveInfo[] drives;
        try { drives = DriveInfo.GetDrives(); }
        catch (Exception) { yield break; }
        foreach (var d in drives)
        {
            bool ready;
            try { ready = d.IsReady && d.DriveType is DriveType.Fixed or DriveType.Removable or DriveType.Network && d.TotalSize > 0; }
            catch (Exception) { ready = false; }
            if (ready) yield return d;
        }
    }

    /// <summary>True for an interface that is up and is neither loopback nor a tunnel.</summary>
    internal static bool IsRealNetworkInterface(NetworkInterface nic)
        => nic.OperationalStatus == OperationalStatus.Up
           && nic.NetworkInterfaceType is not (NetworkInterfaceType.Loopback or NetworkInterfaceType.Tunnel or NetworkInterfaceType.Unknown);
}

internal static class LogSanitizer
{
    /// <summary>The text on one line, without control characters.</summary>
    internal static string Sanitize(string text)
        => text is null ? string.Empty : new string(text.Select(c => char.IsControl(c) ? ' ' : c).ToArray());
}

[SupportedOSPlatform("windows")]
internal static class WindowsNative
{
    [StructLayout(LayoutKind.Sequential)]
    private struct MEMORYSTATUSEX
    {
        public uint dwLength;
        public uint dwMemoryLoad;
        public ulong ullTotalPhys;
        public ulong ullAvailPhys;
        public ulong ullTotalPageFile;
        public ulong ullAvailPageFile;
        public ulong ullTotalVirtual;
        public ulong ullAvailVirtual;
        public ulong ullAvailExtendedVirtual;
    }

    [DllImport("kernel32.dll", SetLastError = true)]
    private static extern bool GlobalMemoryStatusEx(ref MEMORYSTATUSEX buffer);

    [DllImport("kernel32.dll", SetLastError = true)]
    private static extern bool GetNumaHighestNodeNumber(out uint highestNodeNumber);

    internal static MemoryInfo? GetWindowsSystemMemory()
    {
        var status = new MEMORYSTATUSEX { dwLength = (uint)Marshal.SizeOf<MEMORYSTATUSEX>() };
        if (!GlobalMemoryStatusEx(ref status)) return null;
        return new MemoryInfo((long)status.ullTotalPhys, (long)status.ullAvailPhys, (long)status.ullTotalPageFile, (long)status.ullAvailPageFile);
    }

    /// <summary>The processor's name and the number of NUMA nodes.</summary>
    internal static (string? Model, int? NumaNodes) GetWindowsCpuInfo()
    {
        string? model = null;
        try
        {
            using var key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"HARDWARE\DESCRIPTION\System\CentralProcessor\0");
            model = (key?.GetValue("ProcessorNameString") as string)?.Trim();
        }
        catch (Exception) { }
        model ??= Environment.GetEnvironmentVariable("PROCESSOR_IDENTIFIER");
        int? nodes = GetNumaHighestNodeNumber(out var highest) ? (int)highest + 1 : null;
        return (model, nodes);
    }
}
