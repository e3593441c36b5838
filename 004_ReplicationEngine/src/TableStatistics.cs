/*
 * Holds size and distribution figures for one table, with nullable counts so an unknown value
 * stays distinct from zero, and derives per-record and per-run byte figures from them.
 */
#nullable disable
using System;

public sealed class TableStatistics
{
  private long? records;
  private long? recordsRun;
  private long? bytes;
  private string distributionPolicy;
  private string[] hashDistributionColumns;
  private string distributionDescription;
  /// <summary>
  /// Starts as an empty array rather than null, unlike HashDistributionColumns, so callers can
  /// enumerate it without a null check unless it is set to null.
  /// </summary>
  private string[] keys = Array.Empty<string>();

  public long? Records
  {
    get => records;
    set => records = value;
  }

  public long? RecordsRun
  {
    get => recordsRun;
    set => recordsRun = value;
  }

  public long? Bytes
  {
    get => bytes;
    set => bytes = value;
  }

  public double? BytesKB => (double?)Bytes / 1024;

  public double? BytesMB => (double?)Bytes / 1024 / 1024;

  public double? BytesGB => (double?)Bytes / 1024 / 1024 / 1024;

  public long BytesPerRecord => (long)Util.Helpers.MathSimple.Div((double?)Bytes, (double?)Records);

  public long? BytesRun
  {
    get
    {
      long? recordsRun = RecordsRun;
      long bytesPerRecord = BytesPerRecord;
      // Example: RecordsRun 500 with BytesPerRecord 200 gives 100000; when RecordsRun has no value
      // the result is null rather than 0.
      long? nullable = (long?)recordsRun.GetValueOrDefault() * bytesPerRecord;
      return !recordsRun.HasValue ? new long?() : new long?(nullable.GetValueOrDefault());
    }
  }

  public string DistributionPolicy
  {
    get => distributionPolicy;
    set => distributionPolicy = value;
  }

  public string[] HashDistributionColumns
  {
    get => hashDistributionColumns;
    set => hashDistributionColumns = value;
  }

  public string DistributionDescription
  {
    get => distributionDescription;
    set => distributionDescription = value;
  }

  public string[] Keys
  {
    get => keys;
    set => keys = value;
  }
}
