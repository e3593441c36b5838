/// <summary>
/// Holds one column's settings: a name, selection and user-defined flags, and the properties the
/// column should have on the target side. Nullable target values may be left unset. All properties
/// are init-only except TargetArrayDataTypeName, which can still be assigned after construction.
/// </summary>
public sealed class ColumnDefinition2
{
  public string Name { get; init; }
  public bool IsSelected { get; init; }
  public bool IsUserDefined { get; init; }

  public string? TargetName { get; init; }
  public string? TargetDatatypeName { get; init; }
  public int? TargetPrecision { get; init; }
  public int? TargetScale { get; init; }
  public bool TargetNotNull { get; init; }
  public string? TargetDefault { get; init; }
  public bool TargetIncrementing { get; init; }
  public string? TargetComment { get; init; }
  public string? TargetCollation { get; init; }
  public string? TargetCharacterSet { get; init; }
  public bool? TargetCaseSpecific { get; init; }
  public Meta.QualifiedName? TargetUserTypeName { get; init; }
  public string? TargetComputeExpression { get; init; }

  public string? TargetArrayDataTypeName { get; set; }
}
