/*
 * Turns resource samples into metric lines. Compare derives elapsed seconds from the two samples'
 * timestamps in Stopwatch ticks, then adds two usage percentages, a CPU percentage, four
 * per-second rates in MiB and the memory lines. Snapshot reports only the memory lines of a single
 * sample. Every metric goes through Add, which drops missing values, so a list may hold fewer
 * lines than its capacity. Names and units come from bkk.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

/// <summary>
/// Builds comparison metric lines from two <see cref="ComputeSample"/> values.
/// </summary>
internal static class ComputeMetricBuilder
{
    internal static List<ComputeMetric> Compare(ComputeSample current, ComputeSample previous)
    {
        // For example, a tick difference of 20,000,000 at a frequency of 10,000,000 gives 2
        // seconds. A zero or negative difference falls back to 1 so that rates never divide by
        // zero or turn negative.
        double seconds = (double)(current.GetTimestamp() - previous.GetTimestamp()) / (double)Stopwatch.Frequency;
        if (seconds <= 0.0)
        {
            seconds = 1.0;
        }
        List<ComputeMetric> list = new List<ComputeMetric>(12);
        (double? busy, double? secondary) = ComputeMetricBuilder.GetCpuUsage(current.GetCpuSnapshot(), previous.GetCpuSnapshot());
        // The thresholds are 2 for the percentages, 0.5 for rates, 16 for memory and 256 per path.
        // They are passed unchanged into each ComputeMetric.
        ComputeMetricBuilder.Add(list, ha.bkk(-1262931258), busy, 2.0, ha.bkk(-1262931416));
        ComputeMetricBuilder.Add(list, ha.bkk(-1262931421), secondary, 2.0, ha.bkk(-1262931416));
        ComputeMetricBuilder.Add(list, ha.bkk(-1262931406), ComputeMetricBuilder.GetCpuPercent(current.GetProcessCounters().GetCpuTime(), previous.GetProcessCounters().GetCpuTime(), seconds), 2.0, ha.bkk(-1262931416));
        ComputeMetricBuilder.Add(list, ha.bkk(-1262931456), ComputeMetricBuilder.GetRate(current.GetProcessCounters().GetReadBytes(), previous.GetProcessCounters().GetReadBytes(), seconds), 0.5, ha.bkk(-1262931416));
        ComputeMetricBuilder.Add(list, ha.bkk(-1262931440), ComputeMetricBuilder.GetRate(current.GetProcessCounters().GetWriteBytes(), previous.GetProcessCounters().GetWriteBytes(), seconds), 0.5, ha.bkk(-1262931416));
        ComputeMetricBuilder.Add(list, ha.bkk(-1262931357), ComputeMetricBuilder.GetRate(current.GetBytesReceived(), previous.GetBytesReceived(), seconds), 0.5, ha.bkk(-1262931416));
        ComputeMetricBuilder.Add(list, ha.bkk(-1262931344), ComputeMetricBuilder.GetRate(current.GetBytesSent(), previous.GetBytesSent(), seconds), 0.5, ha.bkk(-1262931416));
        ComputeMetricBuilder.AddMemory(list, current);
        return list;
    }

    internal static List<ComputeMetric> Snapshot(ComputeSample sample)
    {
        List<ComputeMetric> list = new List<ComputeMetric>(8);
        ComputeMetricBuilder.AddMemory(list, sample);
        return list;
    }

    private static void AddMemory(List<ComputeMetric> metrics, ComputeSample sample)
    {
        string text = ha.bkk(-1262931391);
        var sampled = sample.GetMemory();
        long? bytes = sampled.HasValue ? sampled.GetValueOrDefault().GetUsedPhysicalBytes() : (long?)null;
        // Bytes are converted to MiB, so 536,870,912 becomes 512. A missing sample value stays
        // null, and its line is then skipped.
        double? megabytes = bytes.HasValue ? (double)bytes.GetValueOrDefault() / 1048576.0 : (double?)null;
        ComputeMetricBuilder.Add(metrics, text, megabytes, 16.0, ha.bkk(-1262931923));
        ComputeMetricBuilder.Add(metrics, ha.bkk(-1262931375), new double?((double)sample.GetProcessCounters().GetWorkingSet() / 1048576.0), 16.0, ha.bkk(-1262931923));
        if (sample.DriveFreeSpace == null)
        {
            return;
        }
        // One line is added per path entry, named with a fixed prefix plus the path without
        // trailing separators.
        foreach ((string path, long size) in sample.DriveFreeSpace)
        {
            ComputeMetricBuilder.Add(metrics, ha.bkk(-1262931028) + ComputeMetricBuilder.TrimPath(path), new double?((double)size / 1048576.0), 256.0, ha.bkk(-1262931923));
        }
    }

    private static void Add(List<ComputeMetric> metrics, string name, double? value, double threshold, string unit)
    {
        if (value != null)
        {
            metrics.Add(new ComputeMetric(name, value.Value, threshold, unit));
        }
    }

    private static (double?, double?) GetCpuUsage(LinuxCpuSnapshot? current, LinuxCpuSnapshot? previous)
    {
        if (current == null || previous == null)
        {
            return (null, null);
        }
        LinuxCpuSnapshot now = current.Value;
        LinuxCpuSnapshot before = previous.Value;
        // If either counter went backwards, or the first did not grow, no usage is reported. For
        // example, if the total grows by 1000 and the idle count by 250, busy is (1 − 0.25) × 100 = 75.
        if (now.GetTotal() <= before.GetTotal() || now.GetIdle() < before.GetIdle())
        {
            return (null, null);
        }
        double elapsed = now.GetTotal() - before.GetTotal();
        double busy = Math.Clamp((1.0 - (now.GetIdle() - before.GetIdle()) / elapsed) * 100.0, 0.0, 100.0);
        double? secondary;
        // The second value is the iowait growth as a share of the same elapsed span. It is null when
        // either side lacks it or it decreased.
        if (now.GetIoWait() == null || before.GetIoWait() == null || now.GetIoWait().GetValueOrDefault() < before.GetIoWait().GetValueOrDefault())
        {
            secondary = null;
        }
        else
        {
            ulong? nowValue = now.GetIoWait();
            ulong? beforeValue = before.GetIoWait();
            secondary = new double?(Math.Clamp((double)(nowValue.GetValueOrDefault() - beforeValue.GetValueOrDefault()) / elapsed * 100.0, 0.0, 100.0));
        }
        return (busy, secondary);
    }

    private static double? GetCpuPercent(TimeSpan? current, TimeSpan? previous, double seconds)
    {
        if (current == null || previous == null || current.GetValueOrDefault() < previous.GetValueOrDefault())
        {
            return null;
        }
        // For example, 4 seconds of time delta over 2 wall seconds on 4 processors gives 50.
        // Results are clamped to 0–100.
        return new double?(Math.Clamp((current.Value - previous.Value).TotalSeconds / seconds / (double)Environment.ProcessorCount * 100.0, 0.0, 100.0));
    }

    private static double? GetRate(long? current, long? previous, double seconds)
    {
        if (current == null || previous == null || current.GetValueOrDefault() < previous.GetValueOrDefault())
        {
            return null;
        }
        // For example, growth of 10,485,760 over 2 seconds gives 5 MiB per second. A decrease
        // returns null rather than a negative rate.
        return new double?((double)(current.Value - previous.Value) / seconds / 1048576.0);
    }

    internal static string TrimPath(string path)
    {
        // Single-character paths such as "/" are kept. Otherwise every trailing slash and
        // backslash is removed, so "C:\data\" becomes "C:\data".
        if (path.Length <= 1)
        {
            return path;
        }
        return path.TrimEnd(new char[]{'\\','/'});
    }
}
