/*
 * Checks that StartupReport.Run traces memory and CPU values matching what the test reads itself
 * from /proc/meminfo, /proc/cpuinfo and Environment. A TextWriterTraceListener captures the trace
 * output into a StringWriter, and each expected string is rebuilt independently and searched for
 * in that text.
 */
using System.Diagnostics;
using System.Globalization;
using Xunit;

namespace Util.Tests;

public class StartupReportTests
{
    [Fact]
    public void Run_ReportsMemoryAndCpuReadFromProc()
    {
        // Without /proc there is nothing to compare against, so on other platforms the test
        // returns early and asserts nothing.
        if (!OperatingSystem.IsLinux()) return;
        var writer = new StringWriter();
        var listener = new TextWriterTraceListener(writer);
        Trace.Listeners.Add(listener);
        try
        {
            StartupReport.Run();
            Trace.Flush();
        }
        finally
        {
            // Trace.Listeners is global, so the listener is removed even if Run throws, keeping
            // later traces out of this writer.
            Trace.Listeners.Remove(listener);
        }
        var log = writer.ToString();

        var memTotalKb = long.Parse(File.ReadLines("/proc/meminfo").First(l => l.StartsWith("MemTotal:"))
            .Split(' ', StringSplitOptions.RemoveEmptyEntries)[1], CultureInfo.InvariantCulture);
        // MemTotal is in kB: for example, 16318076 kB times 1024 over 1048576 is 15935.6, printed
        // as "15936".
        Assert.Contains($"System: {(memTotalKb * 1024L / (1024.0 * 1024)).ToString("F0")} MB total", log);
        Assert.Contains($"LogicalProcessors: {Environment.ProcessorCount}", log);
        var model = File.ReadLines("/proc/cpuinfo").FirstOrDefault(l => l.StartsWith("model name"));
        // When cpuinfo has no model name line, the model check is skipped.
        if (model is not null)
            Assert.Contains("Model: " + model[(model.IndexOf(':') + 1)..].Trim(), log);
        Assert.Contains("[STARTUP] ENVIRONMENT", log);
    }
}
