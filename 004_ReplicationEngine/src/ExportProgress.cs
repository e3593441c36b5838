/*
 * Carries the running progress of one export work item; read throughput, estimated total bytes and
 * percent done are recomputed from the stored counts each time they are read.
 */
#nullable enable

using Util.Helpers;

using Meta;

using Meta.FileStorage;

public class ExportProgress
{
  /// <summary>
  /// Total partitions
  /// </summary>
  public int Partitions { get; set; }

  /// <summary>
  /// Partition that has finished
  /// </summary>
  public int Partition { get; set; }
  /// <summary>
  /// Slice that has finished
  /// </summary>
  public int Slice { get; set; }
  /// <summary>
  /// Slices that belong to this file
  /// </summary>
  public int Slices { get; set; } = 1;

  /// <summary>
  /// Number of slices that were started
  /// </summary>
  public int SlicesStarted { get; set; }

  public long TimeTotalMs { get; set; }

  public double TimeTotalSec => TimeTotalMs / 1000d;

  public long RecordsTotal { get; set; }

  public long RecordsGroup { get; set; }

  public long RecordsProcessed { get; set; }

  /// <summary>
  /// Example: 50000 records processed in 2500 ms gives TimeTotalSec 2.5 and 20000 records per
  /// second.
  /// </summary>
  public long RecordsPerSecond => (long)MathSimple.Div(RecordsProcessed, TimeTotalSec);

  public long BytesPerRecord { get; set; }

  /// <summary>
  /// An estimate from the total record count times the per-record size, not a measured figure; 1000
  /// records at 200 bytes gives 200000.
  /// </summary>
  public long BytesTotal => RecordsTotal * BytesPerRecord;

  public long BytesProcessed { get; set; }

  public long BytesReadPerSecond => (long)MathSimple.Div(BytesProcessed, TimeTotalSec);

  public int Percentage => (int)MathSimple.Percentage(RecordsProcessed, RecordsTotal);

  public int WorkItemId { get; set; }

  public int? IdJobGroup { get; set; }

  public int IdRunTable { get; set; }

  public QualifiedName? SourceTableName { get; set; }

  public bool IsSlowMode { get; set; }
}
