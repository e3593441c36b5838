/*
 * Represents a Teradata array statement. It holds an array keyword, six independent flags, a
 * qualified target name, a DataTypeNode2 detail, an optional value expression, and three lazily
 * created owned lists of column definitions, flagged pairs and constraint definitions. Every
 * single-child setter and every list ties its child to this statement. AcceptChildren visits the
 * single children in the order Target, Detail, Value, then each list in turn while skipping null
 * entries, and finishes with the base statement's children.
 */
using ArrayKeyword = Parser.Teradata.ArrayKeyword;
using Expression = Parser.Teradata.Ast.Expression;
using Statement = Parser.Teradata.Ast.Statement;
using TextRange = Parser.Base.TextRange;
internal sealed class ArrayStatement : Statement
{
  private ArrayKeyword _keyword;
  
  /// <summary>
  /// Each flag defaults to false and is set on its own; the class enforces no relation between
  /// flags such as constant and nullable.
  /// </summary>
  private bool _isDeclared;
  
  private bool _isConstant;
  
  private bool _isNullable;
  
  private bool _isIndexed;
  
  private bool _isUnique;
  
  private bool _isDefault;
  
  /// <summary>
  /// The backing fields for the three lists stay null until their property is first read.
  /// </summary>
  private Parser.Base.OwnedList<ColumnDefinitionNode3> _columns;
  
  /// <summary>
  /// Watch the element types: Constraints holds FlaggedPairNode entries, while Modifiers holds
  /// ConstraintDefinition entries.
  /// </summary>
  private Parser.Base.OwnedList<FlaggedPairNode> _constraints;
  
  private Parser.Base.OwnedList<ConstraintDefinition> _modifiers;
  
  private QualifiedNameExpression _target;
  
  private DataTypeNode2 _detail;
  
  private Expression _value;
  
  public ArrayStatement(TextRange a)
      : base(a)
  {
  }
  
  internal ArrayKeyword GetKeyword()
  {
    return _keyword;
  }
  
  internal void SetKeyword(ArrayKeyword a)
  {
    _keyword = a;
  }
  
  internal bool IsDeclared()
  {
    return _isDeclared;
  }
  
  internal void SetDeclared(bool a)
  {
    _isDeclared = a;
  }
  
  internal bool IsConstant()
  {
    return _isConstant;
  }
  
  internal void SetConstant(bool a)
  {
    _isConstant = a;
  }
  
  internal bool IsNullable()
  {
    return _isNullable;
  }
  
  internal void SetNullable(bool a)
  {
    _isNullable = a;
  }
  
  internal bool IsIndexed()
  {
    return _isIndexed;
  }
  
  internal void SetIndexed(bool a)
  {
    _isIndexed = a;
  }
  
  internal bool IsUnique()
  {
    return _isUnique;
  }
  
  internal void SetUnique(bool a)
  {
    _isUnique = a;
  }
  
  internal bool IsDefault()
  {
    return _isDefault;
  }
  
  internal void SetDefault(bool a)
  {
    _isDefault = a;
  }
  
  [Parser.Base.Child]
  internal QualifiedNameExpression Target
  {
    get
    {
      return _target;
    }
    set
    {
      _target = value;
      // Each single-child setter stores the value first and then reparents it, so a null value
      // only clears the slot.
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal DataTypeNode2 Detail
  {
    get
    {
      return _detail;
    }
    set
    {
      _detail = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal Expression Value
  {
    get
    {
      return _value;
    }
    set
    {
      _value = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal Parser.Base.OwnedList<ColumnDefinitionNode3> Columns
  {
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    get
    {
      // Created on first read with this statement as owner, so the property never returns null.
      return _columns ??= new Parser.Base.OwnedList<ColumnDefinitionNode3>(this);
    }
  }
  
  [Parser.Base.Child]
  internal Parser.Base.OwnedList<FlaggedPairNode> Constraints
  {
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    get
    {
      return _constraints ??= new Parser.Base.OwnedList<FlaggedPairNode>(this);
    }
  }
  
  [Parser.Base.Child]
  internal Parser.Base.OwnedList<ConstraintDefinition> Modifiers
  {
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    get
    {
      return _modifiers ??= new Parser.Base.OwnedList<ConstraintDefinition>(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322514690);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Target != null)
    {
      visitor.Visit(Target);
    }
    if (Detail != null)
    {
      visitor.Visit(Detail);
    }
    if (Value != null)
    {
      visitor.Visit(Value);
    }
    // Each list check runs the lazy getter, so visiting allocates any of the three lists that was
    // not created yet.
    if (Columns != null)
    {
      foreach (ColumnDefinitionNode3 item in Columns)
      {
        if (item != null)
        {
          visitor.Visit(item);
        }
      }
    }
    if (Constraints != null)
    {
      foreach (FlaggedPairNode item2 in Constraints)
      {
        if (item2 != null)
        {
          visitor.Visit(item2);
        }
      }
    }
    if (Modifiers != null)
    {
      // Modifiers are visited last among the children, after columns and constraints, matching the
      // property order.
      foreach (ConstraintDefinition item3 in Modifiers)
      {
        if (item3 != null)
        {
          visitor.Visit(item3);
        }
      }
    }
    base.AcceptChildren(ref visitor);
  }
}
