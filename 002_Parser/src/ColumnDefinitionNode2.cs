/*
 * Models a column definition as plain flags and kinds read through Get/Set pairs, a row of single
 * child nodes, and an owned list of constraint nodes. The static Create overloads build a column
 * at TextRange.Empty from a name, a data type and constraints, and the two-argument form passes an
 * empty constraint array. Every child setter makes this node the parent of a non-null value, so
 * nodes from Create sit in the tree like parsed ones. AcceptChildren walks the single children in
 * a fixed order and the Options list last.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class ColumnDefinitionNode2(TextRange range) : AstNode(range)
{
  /// <summary>
  /// The fields from here through isSparse are flags, not children, so visitors never reach them.
  /// Each one stays false or at the enum's zero value until its setter runs.
  /// </summary>
  private NullabilityType nullability;

  private bool isIdentity;

  private GenerateAsType generateAsType;

  private GeneratedAtType generatedAtType;

  private bool isRowStart;

  private bool isRowEnd;

  private bool isHidden;

  private bool isMasked;

  private bool isPersisted;

  private bool isSparse;

  /// <summary>
  /// This field is reached only through Options, which creates it on first use.
  /// </summary>
  private OwnedList<ColumnConstraintNode> options;

  private QuotedStringLiteral defaultValue;

  private SimpleName name;

  private DataTypeReference dataType;

  private SqlExpression collation;

  /// <summary>
  /// This field is typed as SimpleName, like MaskFunction and SequenceName, so it holds a name node
  /// rather than a general expression.
  /// </summary>
  private SimpleName computedExpression;

  private FlaggedNode constraints;

  private FramePair extra;

  private FullyQualifiedNameNode defaultConstraint;

  private QuotedStringLiteral identityOptions;

  private SimpleName maskFunction;

  private SimpleName sequenceName;

  internal NullabilityType GetNullability() => nullability;

  internal void SetNullability(NullabilityType value) => nullability = value;

  internal bool GetIsIdentity() => isIdentity;

  internal void SetIsIdentity(bool value) => isIdentity = value;

  internal GenerateAsType GetGenerateAsType() => generateAsType;

  internal void SetGenerateAsType(GenerateAsType value) => generateAsType = value;

  internal GeneratedAtType GetGeneratedAtType() => generatedAtType;

  internal void SetGeneratedAtType(GeneratedAtType value) => generatedAtType = value;

  internal bool GetIsRowStart() => isRowStart;

  internal void SetIsRowStart(bool value) => isRowStart = value;

  internal bool GetIsRowEnd() => isRowEnd;

  internal void SetIsRowEnd(bool value) => isRowEnd = value;

  internal bool GetIsHidden() => isHidden;

  internal void SetIsHidden(bool value) => isHidden = value;

  internal bool GetIsMasked() => isMasked;

  internal void SetIsMasked(bool value) => isMasked = value;

  internal bool GetIsPersisted() => isPersisted;

  internal void SetIsPersisted(bool value) => isPersisted = value;

  internal bool GetIsSparse() => isSparse;

  internal void SetIsSparse(bool value) => isSparse = value;

  [Child]
  internal QuotedStringLiteral DefaultValue
  {
    get => defaultValue;
    set
    {
      defaultValue = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SimpleName Name
  {
    get => name;
    set
    {
      name = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal DataTypeReference DataType
  {
    get => dataType;
    set
    {
      dataType = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SqlExpression Collation
  {
    get => collation;
    set
    {
      collation = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SimpleName ComputedExpression
  {
    get => computedExpression;
    set
    {
      computedExpression = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal FlaggedNode Constraints
  {
    get => constraints;
    set
    {
      constraints = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal FramePair Extra
  {
    get => extra;
    set
    {
      extra = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal FullyQualifiedNameNode DefaultConstraint
  {
    get => defaultConstraint;
    set
    {
      defaultConstraint = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal QuotedStringLiteral IdentityOptions
  {
    get => identityOptions;
    set
    {
      identityOptions = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SimpleName MaskFunction
  {
    get => maskFunction;
    set
    {
      maskFunction = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SimpleName SequenceName
  {
    get => sequenceName;
    set
    {
      sequenceName = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal OwnedList<ColumnConstraintNode> Options
  {
    // The first read creates the list owned by this node. Create can therefore call AddRange
    // straight away, and the visit loop never sees null.
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    get => options ?? (options = new OwnedList<ColumnConstraintNode>(this));
  }

  /// <summary>
  /// Builds a column with no constraints by forwarding an empty array to the three-argument
  /// overload, so Options ends up created but empty.
  /// </summary>
  internal static ColumnDefinitionNode2 Create(string columnName, DataTypeReference dataType)
  {
    return Create(columnName, dataType, Array.Empty<ColumnConstraintNode>());
  }

  /// <summary>
  /// Wraps columnName in a SimpleName and places the node at TextRange.Empty, since it comes from
  /// no source text. The object initializer runs the property setters, so Name and DataType get
  /// this node as parent. The constraints are then appended in the order the sequence yields them.
  /// </summary>
  internal static ColumnDefinitionNode2 Create(string columnName, DataTypeReference dataType, IEnumerable<ColumnConstraintNode> constraints)
  {
    ColumnDefinitionNode2 node = new ColumnDefinitionNode2(TextRange.Empty)
    {
      Name = SimpleName.Create(columnName),
      DataType = dataType
    };
    node.Options.AddRange(constraints);
    return node;
  }

  /// <summary>
  /// Works like the string overload but reuses a ready SimpleName, which the Name setter passes to
  /// SetParentNode with the new node.
  /// </summary>
  internal static ColumnDefinitionNode2 Create(SimpleName column, DataTypeReference dataType, IEnumerable<ColumnConstraintNode> constraints)
  {
    ColumnDefinitionNode2 node = new ColumnDefinitionNode2(TextRange.Empty)
    {
      Name = column,
      DataType = dataType
    };
    node.Options.AddRange(constraints);
    return node;
  }

  public override string NodeName => StringResolver.GetString(-322511035);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    // The visit order is fixed: DefaultValue comes first, then Name, DataType and the other single
    // children in the order below, each skipped when null.
    if (DefaultValue != null)
      visitor.Visit(DefaultValue);
    if (Name != null)
      visitor.Visit(Name);
    if (DataType != null)
      visitor.Visit(DataType);
    if (Collation != null)
      visitor.Visit(Collation);
    if (ComputedExpression != null)
      visitor.Visit(ComputedExpression);
    if (Constraints != null)
      visitor.Visit(Constraints);
    if (Extra != null)
      visitor.Visit(Extra);
    if (DefaultConstraint != null)
      visitor.Visit(DefaultConstraint);
    if (IdentityOptions != null)
      visitor.Visit(IdentityOptions);
    if (MaskFunction != null)
      visitor.Visit(MaskFunction);
    if (SequenceName != null)
      visitor.Visit(SequenceName);
    // Options comes last among this node's own children. The lazy getter means this loop always
    // runs, over an empty list when no constraint was added.
    if (Options != null)
      foreach (ColumnConstraintNode node in Options)
      {
        if (node != null)
          visitor.Visit(node);
      }
    base.AcceptChildren(ref visitor);
  }
}
