/*
 * Represents a column definition with seven optional child slots: a quoted-string name, a
 * numeric-literal data type, quoted-string default, length, scale and comment slots, and a generic
 * collation node. Each setter stores the value and makes it a child of this node. AcceptChildren
 * visits the set slots in the fixed order Name, DataType, Default, Length, Scale, Collation,
 * Comment, then the base children, so every visitor sees the name first.
 */
using AstNode = Parser.Base.AstNode;
using TextRange = Parser.Base.TextRange;
internal sealed class ColumnDefinitionNode6 : AstNode
{
  private QuotedStringLiteral _name;
  
  /// <summary>
  /// The slot types differ: DataType holds a NumericLiteral, Collation holds a GenericNode, and
  /// every other slot holds a QuotedStringLiteral.
  /// </summary>
  private NumericLiteral _dataType;
  
  private QuotedStringLiteral _default;
  
  private QuotedStringLiteral _length;
  
  private QuotedStringLiteral _scale;
  
  private GenericNode _collation;
  
  private QuotedStringLiteral _comment;
  
  public ColumnDefinitionNode6(TextRange a)
      : base(a)
  {
  }
  
  [Parser.Base.Child]
  internal QuotedStringLiteral Name
  {
    get
    {
      return _name;
    }
    set
    {
      _name = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal NumericLiteral DataType
  {
    get
    {
      return _dataType;
    }
    set
    {
      _dataType = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal QuotedStringLiteral Default
  {
    get
    {
      return _default;
    }
    set
    {
      _default = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal QuotedStringLiteral Length
  {
    get
    {
      return _length;
    }
    set
    {
      _length = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal QuotedStringLiteral Scale
  {
    get
    {
      return _scale;
    }
    set
    {
      _scale = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal GenericNode Collation
  {
    get
    {
      return _collation;
    }
    set
    {
      _collation = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal QuotedStringLiteral Comment
  {
    get
    {
      return _comment;
    }
    set
    {
      _comment = value;
      value?.SetParentNode(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322558472);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Name != null)
    {
      visitor.Visit(Name);
    }
    if (DataType != null)
    {
      visitor.Visit(DataType);
    }
    if (Default != null)
    {
      visitor.Visit(Default);
    }
    if (Length != null)
    {
      visitor.Visit(Length);
    }
    if (Scale != null)
    {
      visitor.Visit(Scale);
    }
    // Missing slots are skipped, so a definition with only a name visits one child before the
    // base.
    if (Collation != null)
    {
      visitor.Visit(Collation);
    }
    if (Comment != null)
    {
      visitor.Visit(Comment);
    }
    base.AcceptChildren(ref visitor);
  }
}
