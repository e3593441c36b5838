/*
 * Describes a database object with its source definition and a translated one, and judges the
 * translated text by the marker comments it contains.
 */
using Util.Extensions;

namespace Meta.Interfaces;

public interface IDatabaseObject
{
  public const string ERROR = "-- SQLTRAN ERROR: ";
  public const string INCOMPATIBILITY = "-- SQLTRAN INCOMPATIBILITY: ";
  public const string FIX = "/* SQLTRAN FIX: ";
  public const string FABRIC_LIMITATION = "-- SQLTRAN FABRIC LIMITATION: ";

  QualifiedName Name { get; }
  public string Definition { get; }
  public string DefinitionMapped { get; set; }
  string ToReport();
  /// <summary>
  /// Valid text is non-empty and has no error or incompatibility marker; fixed and warning also
  /// require valid text plus the fix or limitation marker.
  /// </summary>
  bool DefinitionMappedValid => DefinitionMapped.HasContent() && !DefinitionMapped.ContainsSimple(ERROR) && !DefinitionMapped.ContainsSimple(INCOMPATIBILITY);
  bool DefinitionMappedFixed => DefinitionMappedValid && DefinitionMapped.ContainsSimple(FIX);
  bool DefinitionMappedWarning => DefinitionMappedValid && DefinitionMapped.ContainsSimple(FABRIC_LIMITATION);
}
