/*
 * Holds binding results: SemanticError pairs a message with a source range, and TypeContextInfo
 * records what a name resolved as a type refers to. Every TypeContextInfo constructor tags its
 * base with ContextType.TypeKind. Type kind, precision and scale are fixed at construction, and
 * data type changes only through SetType. Size limit, user type name, index type and nested info
 * stay settable, and GetName adds an enclosing package to an unqualified name.
 */
using Meta;
using Parser.Base;
using Parser.Base.Interfaces;
using Parser.Omni;

namespace Parser.Base.Binding;

/// <summary>
/// A mutable struct, so the setters change only the copy they are called on; a copy read from a
/// list or returned by value must be stored back for a change to stick.
/// </summary>
public struct SemanticError
{
  private TextRange _range;
  private string _message;

  public SemanticError(string errorMessage, TextRange textRange)
  {
    this._range = textRange;
    this._message = errorMessage;
  }

  internal readonly TextRange GetTextRange()
  {
    return this._range;
  }

  internal void SetTextRange(TextRange value)
  {
    this._range = value;
  }

  internal readonly string GetErrorMessage()
  {
    return this._message;
  }

  internal void SetErrorMessage(string value)
  {
    this._message = value;
  }
}

public class TypeContextInfo : ContextInfo
{
  private TypeType? _typeType;
  private OmniType? _type;
  private int? _precision;
  private int? _scale;
  private int? _sizeLimit;
  private FullyQualifiedName? _userTypeName;
  private IndexByType? _indexedBy;
  private TypeContextInfo? _nestedType;

  /// <summary>
  /// When construct is omitted the base receives null.
  /// </summary>
  public TypeContextInfo(INameNode node, ResolvedKind resolvedAs, TypeType? typeType, AstNode construct = null!)
    : base(node, resolvedAs, ContextType.TypeKind, construct)
  {
    this.SetTypeType(typeType);
  }

  public TypeContextInfo(INameNode node, ResolvedKind resolvedAs, TypeType? typeType, IndexByType? indexType, AstNode construct = null!)
    : base(node, resolvedAs, ContextType.TypeKind, construct)
  {
    this.SetTypeType(typeType);
    this.IndexedByType = indexType;
  }

  public TypeContextInfo(FullyQualifiedName name, ResolvedKind resolvedAs, TypeType? typeType, AstNode construct = null!)
    : base(name, resolvedAs, ContextType.TypeKind, construct)
  {
    this.SetTypeType(typeType);
  }

  public TypeContextInfo(FullyQualifiedName name, ResolvedKind resolvedAs, TypeType? typeType, OmniType? dataType, AstNode construct = null!)
    : base(name, resolvedAs, ContextType.TypeKind, construct)
  {
    this.SetTypeType(typeType);
    this.SetDataType(dataType);
  }

  public TypeContextInfo(FullyQualifiedName name, ResolvedKind resolvedAs, TypeType? typeType, OmniType? dataType, int? precision, int? scale, AstNode construct = null!)
    : base(name, resolvedAs, ContextType.TypeKind, construct)
  {
    this.SetTypeType(typeType);
    this.SetDataType(dataType);
    this.SetPrecision(precision);
    this.SetScale(scale);
  }

  public TypeType? TypeType => _typeType;

  private void SetTypeType(TypeType? value)
    => _typeType = value;

  public OmniType? DataType => _type;

  private void SetDataType(OmniType? value)
    => _type = value;

  public int? Precision => _precision;

  private void SetPrecision(int? value)
    => _precision = value;

  public int? Scale => _scale;

  private void SetScale(int? value)
    => _scale = value;

  public int? SizeLimit { get => _sizeLimit; set => _sizeLimit = value; }

  public FullyQualifiedName? UserTypeName { get => _userTypeName; set => _userTypeName = value; }

  public IndexByType? IndexedByType { get => _indexedBy; set => _indexedBy = value; }

  public TypeContextInfo? NestedTypeInfo { get => _nestedType; set => _nestedType = value; }

  /// <summary>
  /// Returns null for null metadata, otherwise a Builtin-resolved record carrying the metadata's
  /// type, precision and scale. The name comes from the given name, if any. Failing that, for
  /// NamedSuffixCastType it is a non-empty user-defined name. Otherwise it is the enum's own text,
  /// so NamedSuffixCastType with no user name is named "NamedSuffixCastType". SizeLimit and
  /// UserTypeName are left unset.
  /// </summary>
  public static TypeContextInfo? BuildFromMetadataType(
    MetaDataType? metaDataType,
    FullyQualifiedName? name = null,
    TypeType typeType = Parser.Omni.TypeType.BaseTypeDerivation)
  {
    if (metaDataType == null) return null;
    if (metaDataType.Type == OmniType.NamedSuffixCastType && name == null && !metaDataType.UserDefinedName.IsNullOrEmpty())
    {
      name = metaDataType.UserDefinedName;
    }
    var resolvedName = name ?? new FullyQualifiedName(metaDataType.Type.ToString() ?? string.Empty);
    return new TypeContextInfo(
      resolvedName,
      ResolvedKind.Builtin,
      typeType,
      metaDataType.Type,
      metaDataType.Precision,
      metaDataType.Scale
    );
  }

  /// <summary>
  /// A call without sizeLimit clears any earlier limit to null. The items are taken from the nested
  /// info, or become empty when info is null.
  /// </summary>
  public void SetTypeNestedInfo(TypeContextInfo? info, int? sizeLimit = null)
  {
    this.NestedTypeInfo = info;
    this.SizeLimit = sizeLimit;
    this.SetItems(info?.Items ?? []);
  }

  public void SetType(OmniType type)
    => this.SetDataType(type);

  /// <summary>
  /// Only an unqualified name whose end reference sits in a named package is changed: type t
  /// reached in package p returns as p.t.
  /// </summary>
  public FullyQualifiedName GetName()
  {
    if (!this.Name.HasParent() && this.EndReference?.Parent is { Type: ContextType.Package } parent && parent.Name != null)
    {
      return new FullyQualifiedName(parent.Name.Name, this.Name.Name);
    }

    return this.Name;
  }
}
