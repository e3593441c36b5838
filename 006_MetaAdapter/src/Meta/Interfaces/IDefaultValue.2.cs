/*
 * Describes a column default that may be a literal and can be compared, cleared and cloned through
 * a formatter.
 */
using Util.Extensions;

namespace Meta.Interfaces;

public interface IDefaultValue
{
  DefaultValueType Type { get; set; }
  bool Empty { get; }

  bool IsLiteral { get; }
  string? LiteralString { get; set; }

  /// <summary>
  /// Returns false for any non-literal default, whatever its text.
  /// </summary>
  bool IsAnyOf(params string[] values) => IsLiteral && LiteralString.EqualsAnySimple(values);
  bool IsLiteralBoolTrue { get; }
  bool IsLiteralBoolFalse { get; }
  void Clear();
  IDefaultValue Clone(IUnderstandsDefaultValue formatter);
}
