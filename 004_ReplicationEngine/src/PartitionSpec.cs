/*
 * Turns a table name and an optional partitioning descriptor into a plain record of how that table
 * is split. The constructor keeps the descriptor's definition text, then matches the descriptor's
 * concrete type. It fills at most one nested spec with the partition column and its boundaries or
 * slice range, and sets Kind to match. Each nested spec copies its values only in its constructor.
 * After that, any property can be replaced through init or a with-expression.
 */
using Meta;
using Meta.Partitioning;
using Meta.Partitioning.Descriptors;
using System;

/// <summary>
/// Equality compares Name, Kind, Definition and the nested specs property by property, as for any
/// record.
/// </summary>
public sealed record class PartitionSpec {
  public PartitionSpec(Meta.QualifiedName tableName, IPartitioningDescriptor? partitioning) {
    Name=tableName;
    // With a null descriptor, Kind keeps its default value, Definition and every nested spec stay
    // null, and only Name is set.
    if(partitioning is null) return;
    Definition=partitioning.Definition;
    switch(partitioning) {
      case DatePartitioning date:
        Kind=PartitioningType.Date;
        Date=new DatePartitionSpec(date);
      break;
      case ExplicitIntegralPartitioning expl:
        Kind=PartitioningType.ExplicitNumeric;
        Integral=new IntegralPartitionSpec(expl);
      break;
      case ExplicitDecimalPartitioning expl:
        Kind=PartitioningType.ExplicitDecimal;
        Decimal=new DecimalPartitionSpec(expl);
      break;
      case SlicedNumericPartitioning expl:
        Kind=PartitioningType.SlicedNumeric;
        Sliced=new SlicedPartitionSpec(expl);
      break;
      case ExplicitStringPartitioning expl:
        Kind=PartitioningType.ExplicitString;
        StringSpec=new StringPartitionSpec(expl);
      break;
      // Any other descriptor type keeps its Definition but gets no nested spec, so callers should
      // check Kind before reading one.
      default:
        Kind=PartitioningType.None;
      break;
    }
  }
  public Meta.QualifiedName Name { get; init; }
  public PartitioningType Kind { get; init; }
  public string? Definition { get; init; }
  public SlicedPartitionSpec? Sliced { get; init; }
  public IntegralPartitionSpec? Integral { get; init; }
  public DecimalPartitionSpec? Decimal { get; init; }
  public StringPartitionSpec? StringSpec { get; init; }
  public DatePartitionSpec? Date { get; init; }

  public sealed record class IntegralPartitionSpec {
    public IntegralPartitionSpec(ExplicitIntegralPartitioning descriptor) {
      ColumnName=descriptor.ColumnName;
      Boundaries=descriptor.Boundaries;
    }
    public string? ColumnName { get; init; }
    public long[]? Boundaries { get; init; }
  }
  public sealed record class DatePartitionSpec {
    /// <summary>
    /// Unlike the other specs, this one accepts a null descriptor and then leaves both properties
    /// null.
    /// </summary>
    public DatePartitionSpec(DatePartitioning? descriptor) {
      ColumnName=descriptor?.ColumnName;
      Boundaries=descriptor?.Boundaries;
    }
    public string? ColumnName { get; init; }
    public DateTime[]? Boundaries { get; init; }
  }
  public sealed record class StringPartitionSpec {
    public StringPartitionSpec(ExplicitStringPartitioning descriptor) {
      ColumnName=descriptor.ColumnName;
      Boundaries=descriptor.Boundaries;
    }
    public string? ColumnName { get; init; }
    public string[]? Boundaries { get; init; }
  }
  public sealed record class DecimalPartitionSpec {
    public DecimalPartitionSpec(ExplicitDecimalPartitioning descriptor) {
      ColumnName=descriptor.ColumnName;
      Boundaries=descriptor.Boundaries;
    }
    public string? ColumnName { get; init; }
    public decimal[]? Boundaries { get; init; }
  }
  public sealed record class SlicedPartitionSpec {
    /// <summary>
    /// Copies the range bounds and slice width exactly as the descriptor gives them, with no
    /// ordering or sign rules applied here.
    /// </summary>
    public SlicedPartitionSpec(SlicedNumericPartitioning descriptor) {
      ColumnName=descriptor.ColumnName;
      From=descriptor.From;
      To=descriptor.To;
      Slice=descriptor.Slice;
    }
    public string? ColumnName { get; init; }
    public long From { get; init; }
    public long To { get; init; }
    public long Slice { get; init; }
  }
}
