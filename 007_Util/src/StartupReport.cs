/*
 * Collects a one-time diagnostic snapshot of the process and host, and writes it to StateLog as
 * entries tagged "[STARTUP] ...". Run calls six section builders in sequence. They share no state,
 * and each catches its own exceptions and logs a one-line error under the same tag, so a failing
 * probe does not stop the later sections. Windows data comes from WindowsNative and Linux data
 * from FileSystemReader. Where neither applies, the sections print Unknown, N/A or a GC-based
 * figure.
 */
using System.Diagnostics;
using System.Globalization;
using System.Net.NetworkInformation;
using System.Runtime;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using Util.Diagnostics;
using Util.Helpers;

internal static class StartupReport
{
    /// <summary>
    /// The order only sets the order of the entries in the log; no section reads another section's
    /// results.
    /// </summary>
    internal static void Run()
    {
        BuildEnvironment();
        BuildOSRuntime();
        BuildCPU();
        BuildMemory();
        BuildDrives();
        BuildNetwork();
    }

    private static void BuildEnvironment()
    {
        try
        {
            GCMemoryInfo gcInfo = GC.GetGCMemoryInfo();
            DateTime? processStartTime = null;
            try
            {
                // Disposing the Process object releases its handle. Reading StartTime can throw on
                // some platforms; the empty catch then leaves processStartTime null, which prints
                // as N/A.
                using var proc = Process.GetCurrentProcess();
                processStartTime = proc.StartTime;
            }
            catch { }

            // ProcessStart uses the round-trip "o" format, which keeps fractional seconds and the
            // local time zone offset.
            StateLog.Log("[STARTUP] ENVIRONMENT", $"""
                Application: {Util.Helper.AppFileNameNoExt}
                Version: {Util.Helper.AssemblyFullVersion}
                Architecture: {Util.Helper.Architecture}
                ProcessId: {Environment.ProcessId}
                Console: {Util.Helper.IsConsole}
                Elevated: {Environment.IsPrivilegedProcess}
                Runtime: {RuntimeInformation.FrameworkDescription}
                ServerGC: {GCSettings.IsServerGC}
                Concurrent GC: {gcInfo.Concurrent}
                GC Latency: {GCSettings.LatencyMode}
                Culture: {CultureInfo.CurrentCulture.Name}
                ProcessStart: {processStartTime?.ToString("o") ?? "N/A"}
                """);

            StateLog.Log("[STARTUP] PATH", $"""
                BaseDirectory: {AppContext.BaseDirectory}
                AppDir: {FileHelper.AppDir}
                TempPath: {Path.GetTempPath()}
                """);
        }
        catch (Exception ex)
        {
            StateLog.Log("[STARTUP] ENVIRONMENT", $"Error collecting environment info: {ex.Message}");
        }
    }

    private static void BuildOSRuntime()
    {
        try
        {
            bool isWine = Environment.GetEnvironmentVariable("WINEPREFIX") == "" ||
                          File.Exists("/.wine");
            // Uptime is the time since the system started, taken from TickCount64 milliseconds and
            // shown as days.hh:mm:ss. For example, 90061000 ms prints 1.01:01:01.
            StateLog.Log("[STARTUP] OS RUNTIME", $"""
                {RuntimeInformation.OSDescription}
                OSArchitecture: {RuntimeInformation.OSArchitecture}
                RuntimeIdentifier: {RuntimeInformation.RuntimeIdentifier}
                MachineName: {Environment.MachineName}
                UserName: {Environment.UserName}
                Uptime: {TimeSpan.FromMilliseconds(Environment.TickCount64):d\.hh\:mm\:ss}
                IsWine: {isWine}
                """);
        }
        catch (Exception ex)
        {
            StateLog.Log("[STARTUP] OS RUNTIME", $"Error collecting OS/runtime info: {ex.Message}");
        }
    }

    private static void BuildCPU()
    {
        try
        {
            string? cpuModel = null;
            string cpuCores = "Unknown";
            int? numaNodes = null;

            if (OperatingSystem.IsWindows())
            {
                (cpuModel, numaNodes) = WindowsNative.GetWindowsCpuInfo();
                // On Windows, Cores counts the processors the process may run on, which are the
                // set bits of its affinity mask; it prints N/A if the mask cannot be read.
                cpuCores = "Cores: " + (GetAffinityMaskForProcess()?.ToString() ?? "N/A");
            }
            else if (OperatingSystem.IsLinux())
            {
                (cpuModel, numaNodes) = FileSystemReader.GetLinuxCpuInfo();
                // On Linux, Cores is the CPU quota ratio rounded to a whole number in invariant
                // culture, so a ratio of 1.2 prints 1. With no quota it prints Unknown.
                cpuCores = "Cores: " + (FileSystemReader.GetLinuxCpuQuota()?
                    .ToString("F0", CultureInfo.InvariantCulture) ?? "Unknown");
            }

            int logical = Environment.ProcessorCount;

            StateLog.Log("[STARTUP] CPU", $"""
                LogicalProcessors: {logical}
                Model: {cpuModel ?? "Unknown"}
                NumaNodes: {numaNodes?.ToString() ?? "N/A"}
                {cpuCores}
                """);
        }
        catch (Exception ex)
        {
            StateLog.Log("[STARTUP] CPU", $"Error collecting CPU info: {ex.Message}");
        }
    }

    private static void BuildMemory()
    {
        try
        {
            MemoryInfo? sysMem = null;
            if (OperatingSystem.IsWindows())
                sysMem = WindowsNative.GetWindowsSystemMemory();
            else if (OperatingSystem.IsLinux())
                sysMem = FileSystemReader.GetLinuxSystemMemory();

            // Null means the OS is neither Windows nor Linux, or the probe failed. The entry then
            // reports only the GC's available-memory figure and skips the limit.
            if (sysMem == null)
            {
                // Bytes are divided by 1024 * 1024 to give megabytes, so 17179869184 bytes prints
                // 16384 MB.
                StateLog.Log("[STARTUP] MEMORY", $"System: {GC.GetGCMemoryInfo().TotalAvailableMemoryBytes / (1024.0 * 1024):F0} MB (GC only)");
                return;
            }

            long? memLimit;
            if (OperatingSystem.IsLinux())
                memLimit = FileSystemReader.GetLinuxMemoryLimit();
            else
                memLimit = null;

            // Only Linux can supply a limit; on other systems limitStr is empty and adds nothing
            // to the message.
            string limitStr = memLimit.HasValue ? $"{memLimit.Value / (1024.0 * 1024):F0} MB" : string.Empty;

            StateLog.Log("[STARTUP] MEMORY",
                $"System: {sysMem.Value.TotalPhysicalBytes / (1024.0 * 1024):F0} MB total, " +
                $"{sysMem.Value.AvailablePhysicalBytes / (1024.0 * 1024):F0} MB available, " +
                $"File: {sysMem.Value.TotalPageFileBytes / (1024.0 * 1024):F0} MB total, " +
                $"{sysMem.Value.AvailablePageFileBytes / (1024.0 * 1024):F0} MB free" +
                limitStr);
        }
        catch (Exception ex)
        {
            StateLog.Log("[STARTUP] MEMORY", $"Error collecting memory info: {ex.Message}");
        }
    }

    private static void BuildDrives()
    {
        foreach (var di in SystemProbe.GetReadyDrives())
        {
            // The try sits inside the loop, so an exception while reading one drive's size or
            // format is logged and the loop moves on to the next drive.
            try
            {
                StateLog.Log("[STARTUP] DRIVE", $"""
                    Name: {LogSanitizer.Sanitize(di.Name)}
                    Type: {di.DriveType}
                    Format: {di.DriveFormat}
                    Total: {di.TotalSize / (1024.0 * 1024):F0} MB
                    Free: {di.AvailableFreeSpace / (1024.0 * 1024):F0} MB
                    """);
            }
            catch (Exception ex)
            {
                StateLog.Log("[STARTUP] DRIVE", $"Error reading drive: {ex.Message}");
            }
        }
    }

    private static void BuildNetwork()
    {
        try
        {
            foreach (var nic in NetworkInterface.GetAllNetworkInterfaces())
            {
                if (SystemProbe.IsRealNetworkInterface(nic))
                {
                    // Speed is in bits per second and is integer-divided into Mbps, so 1000000000
                    // prints 1000; a zero or negative speed prints -1.
                    StateLog.Log("[STARTUP] NETWORK", $"""
                        Description: {nic.Description}
                        Type: {nic.NetworkInterfaceType}
                        Speed: {(nic.Speed > 0 ? nic.Speed / 1_000_000 : -1)} Mbps
                        """);
                }
            }
        }
        catch (Exception ex)
        {
            StateLog.Log("[STARTUP] NETWORK", $"Error collecting network info: {ex.Message}");
        }
    }

    /// <summary>
    /// Counts the set bits of the affinity mask, one bit per usable processor, so a mask of 0b1011
    /// gives 3. Any failure while reading the mask returns null.
    /// </summary>
    [SupportedOSPlatform("windows")]
    private static int? GetAffinityMaskForProcess()
    {
        try
        {
            using var proc = Process.GetCurrentProcess();
            nint masc = proc.ProcessorAffinity;
            int assigned = System.Numerics.BitOperations.PopCount((ulong)masc);
            return assigned;
        }
        catch { return null; }
    }
}
