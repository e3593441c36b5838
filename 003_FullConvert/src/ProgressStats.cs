/*
 * Holds mutable progress figures for one table copy run. Partition and slice counters and totals
 * are stored, while rates, byte total and percentage are derived from them on each read.
 */
#nullable disable

using Meta;
using Util.Helpers;

public class ProgressStats
{
    private int _Partitions;
    private int _Partition;
    private int _Slice;
    /// <summary>
    /// Starts at 1 rather than 0, so Slices reads 1 until a caller sets it.
    /// </summary>
    private int _Slices = 1;
    private int _SlicesStarted;
    private long _TimeTotalMs;
    private long _RecordsTotal;
    private long _RecordsGroup;
    private long _RecordsProcessed;
    private long _BytesPerRecord;
    private long _BytesProcessed;
    private int _WorkItemId;
    
    private int? _IdJobGroup;

    private int _IdRunTable;
    private QualifiedName _SourceTableName;
    private bool _IsSlowMode;

    public int Partitions { get => _Partitions; set => _Partitions = value; }

    public int Partition { get => _Partition; set => _Partition = value; }

    public int Slice { get => _Slice; set => _Slice = value; }

    public int Slices { get => _Slices; set => _Slices = value; }

    public int SlicesStarted { get => _SlicesStarted; set => _SlicesStarted = value; }

    public long TimeTotalMs { get => _TimeTotalMs; set => _TimeTotalMs = value; }

    /// <summary>
    /// Converts milliseconds to seconds as a double, so TimeTotalMs 2500 gives 2.5; the per-second
    /// rates below divide by this value through MathSimple.Div.
    /// </summary>
    public double TimeTotalSec => TimeTotalMs / 1000d;

    /// <summary>
    /// 복제 총 대상 행수 
    /// </summary>
    public long RecordsTotal { get => _RecordsTotal; set => _RecordsTotal = value; }

    public long RecordsGroup { get => _RecordsGroup; set => _RecordsGroup = value; }

    public long RecordsProcessed { get => _RecordsProcessed; set => _RecordsProcessed = value; }
    
    public long RecordsPerSecond => (long)MathSimple.Div(RecordsProcessed, TimeTotalSec);

    public long BytesPerRecord { get => _BytesPerRecord; set => _BytesPerRecord = value; }

    /// <summary>
    /// Derived rather than stored: RecordsTotal 1000 times BytesPerRecord 200 gives 200000, and it
    /// stays 0 until both are set.
    /// </summary>
    public long BytesTotal => RecordsTotal * BytesPerRecord;

    public long BytesProcessed { get => _BytesProcessed; set => _BytesProcessed = value; }

    public long BytesReadPerSecond => (long)MathSimple.Div(BytesProcessed, TimeTotalSec);

    /// <summary>
    /// Computed from RecordsProcessed against RecordsTotal by MathSimple.Percentage, and the cast
    /// to int drops any fraction.
    /// </summary>
    public int Percentage => (int)MathSimple.Percentage(RecordsProcessed, RecordsTotal);

    public int WorkItemId { get => _WorkItemId; set => _WorkItemId = value; }

    public int? IdJobGroup { get => _IdJobGroup; set => _IdJobGroup = value; }

    public int IdRunTable { get => _IdRunTable; set => _IdRunTable = value; }

    public QualifiedName SourceTableName { get => _SourceTableName; set => _SourceTableName = value; }

    public bool IsSlowMode { get => _IsSlowMode; set => _IsSlowMode = value; }
}
