/*
 * Defines more syntax tree nodes that the parser fills and visitors walk: a distribution statement
 * with two column groups and up to three indexes, single-expression and empty statements, a column
 * type and precision change, and a clustering table option. Child setters point each assigned
 * node's parent at the owner, list properties allocate an owned empty list on first read, and
 * AcceptChildren visits set children in a fixed order before calling the base class. Flags and
 * enum-typed settings are held through Get/Set pairs and are never traversed.
 */
using Parser.Base;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using System.Collections.Concurrent;
using System.Collections.Immutable;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Text;

/// <seealso cref="Parser.Teradata.Ast.Statement" />
sealed class DistributionStatement : Parser.Teradata.Ast.Statement
{
   /// <summary>
   /// The distribution kind and the two flags are plain values read and written through Get/Set
   /// pairs. Only the column groups and index nodes are visited.
   /// </summary>
   private Parser.Teradata.Distribution distribution;
   private bool is_row_distributed;
   private bool is_no_primary_index;
   private QualifiedNameExpression primary_columns;
   private QualifiedNameExpression secondary_columns;
   private NamedNodeBase first_index;
   private NamedNodeBase second_index;
   private NamedNodeBase third_index;

   #region Constructor

   public DistributionStatement(TextRange range) : base(range)
   {
   }

   #endregion

   #region Public Properties

   internal Parser.Teradata.Distribution GetDistribution()
   {
      return distribution;
   }

   internal void SetDistribution(Parser.Teradata.Distribution value)
   {
      distribution = value;
   }

   internal bool GetIsRowDistributed()
   {
      return is_row_distributed;
   }

   internal void SetIsRowDistributed(bool value)
   {
      is_row_distributed = value;
   }

   internal bool GetIsNoPrimaryIndex()
   {
      return is_no_primary_index;
   }

   internal void SetIsNoPrimaryIndex(bool value)
   {
      is_no_primary_index = value;
   }

   [Child]
   internal QualifiedNameExpression PrimaryColumns
   {
      get => primary_columns;
      set
      {
         // A non-null value is re-parented to this statement; assigning null clears the slot and
         // leaves the previous node's parent link as it was.
         primary_columns = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal QualifiedNameExpression SecondaryColumns
   {
      get => secondary_columns;
      set
      {
         secondary_columns = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal NamedNodeBase FirstIndex
   {
      get => first_index;
      set
      {
         first_index = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal NamedNodeBase SecondIndex
   {
      get => second_index;
      set
      {
         second_index = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal NamedNodeBase ThirdIndex
   {
      get => third_index;
      set
      {
         third_index = value;
         value?.SetParentNode(this);
      }
   }

   #endregion

   #region Overrides

   public override string NodeName => StringResolver.GetString(-322620561);

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      // Visits the primary columns, then the secondary columns, then the first, second and third
      // index, each only when set, and finally anything the base class traverses.
      if( PrimaryColumns != null ) {
         visitor.Visit(PrimaryColumns);
      }
      if( SecondaryColumns != null ) {
         visitor.Visit(SecondaryColumns);
      }
      if( FirstIndex != null ) {
         visitor.Visit(FirstIndex);
      }
      if( SecondIndex != null ) {
         visitor.Visit(SecondIndex);
      }
      if( ThirdIndex != null ) {
         visitor.Visit(ThirdIndex);
      }

      base.AcceptChildren(ref visitor);
   }
   #endregion
}

/// <seealso cref="Parser.TSQL.Base.Ast.Statement" />
sealed class SingleExpressionStatement3 : Parser.TSQL.Base.Ast.Statement
{
   /// <summary>
   /// The statement's single child, visited only when set.
   /// </summary>
   private SimpleName expression;

   #region Constructor

   public SingleExpressionStatement3(TextRange range) : base(range)
   {
   }

   #endregion

   #region Public Properties

   [Child]
   internal SimpleName Expression
   {
      get => expression;
      set
      {
         expression = value;
         value?.SetParentNode(this);
      }
   }

   #endregion

   #region Overrides

   /// <summary>
   /// The display name is looked up through StringResolver on every read.
   /// </summary>
   public override string NodeName => StringResolver.GetString(-322552106);

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if( Expression != null ) {
         visitor.Visit(Expression);
      }

      base.AcceptChildren(ref visitor);
   }
   #endregion
}

/// <seealso cref="Parser.TSQL.Base.Ast.Statement" />
sealed class EmptyStatement3 : Parser.TSQL.Base.Ast.Statement
{
   #region Constructor

   /// <summary>
   /// Has no children and does not override AcceptChildren, so traversal reaches only what the base
   /// statement provides.
   /// </summary>
   public EmptyStatement3(TextRange range) : base(range)
   {
   }

   #endregion

   #region Overrides

   public override string NodeName => StringResolver.GetString(-322556311);

   #endregion
}

/// <seealso cref="Parser.Base.AstNode"/>
sealed class AlterColumnPrecisionNode : AstNode
{
   /// <summary>
   /// The change type is a plain value. The column, type, precision, scale and collation nodes are
   /// single children, and the three lists are created on first read.
   /// </summary>
   private AlterColumnPrecisionType change_type;
   private OwnedList<AlterColumnNode2> constraints;
   private OwnedList<AlterColumnNode> column_options;
   private OwnedList<ColumnConstraintNode> defaults;
   private QuotedStringLiteral column_node;
   private SimpleName old_type_node;
   private SimpleName new_type_node;
   private NumericLiteral precision_node;
   private NumericLiteral scale_node;
   private SimpleName collation_node;

   #region Constructor

   public AlterColumnPrecisionNode(TextRange range) : base(range)
   {
   }

   #endregion

   #region Public Properties

   internal AlterColumnPrecisionType GetChangeType()
   {
      return change_type;
   }

   internal void SetChangeType(AlterColumnPrecisionType value)
   {
      change_type = value;
   }

   [Child]
   internal QuotedStringLiteral ColumnNode
   {
      get => column_node;
      set
      {
         // Each single-child setter re-parents a non-null value to this node; assigning null
         // leaves the old child's parent link unchanged.
         column_node = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SimpleName OldTypeNode
   {
      get => old_type_node;
      set
      {
         old_type_node = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SimpleName NewTypeNode
   {
      get => new_type_node;
      set
      {
         new_type_node = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal NumericLiteral PrecisionNode
   {
      get => precision_node;
      set
      {
         precision_node = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal NumericLiteral ScaleNode
   {
      get => scale_node;
      set
      {
         scale_node = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SimpleName CollationNode
   {
      get => collation_node;
      set
      {
         collation_node = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal OwnedList<AlterColumnNode2> Constraints
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => constraints ??= new(this);
   }

   [Child]
   internal OwnedList<AlterColumnNode> ColumnOptions
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => column_options ??= new(this);
   }

   [Child]
   internal OwnedList<ColumnConstraintNode> Defaults
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => defaults ??= new(this);
   }

   #endregion

   #region Overrides

   public override string NodeName => StringResolver.GetString(-322552519);

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      // Visits the single children first: the column, the old and new type, precision, scale and
      // collation. After them come the constraints, column options and defaults lists, in that
      // order.
      if( ColumnNode != null ) {
         visitor.Visit(ColumnNode);
      }
      if( OldTypeNode != null ) {
         visitor.Visit(OldTypeNode);
      }
      if( NewTypeNode != null ) {
         visitor.Visit(NewTypeNode);
      }
      if( PrecisionNode != null ) {
         visitor.Visit(PrecisionNode);
      }
      if( ScaleNode != null ) {
         visitor.Visit(ScaleNode);
      }
      if( CollationNode != null ) {
         visitor.Visit(CollationNode);
      }
      // Reading each list property allocates it, so these checks always pass, and one traversal
      // leaves all three lists created even when they are empty.
      if(Constraints != null) {
         foreach(var item in Constraints) {
            if( item != null ) {
               visitor.Visit(item);
            }
         }
      }
      if(ColumnOptions != null) {
         foreach(var item in ColumnOptions) {
            if( item != null ) {
               visitor.Visit(item);
            }
         }
      }
      if(Defaults != null) {
         foreach(var item in Defaults) {
            if( item != null ) {
               visitor.Visit(item);
            }
         }
      }

      base.AcceptChildren(ref visitor);
   }
   #endregion
}

/// <summary>
/// Represents a primary key table option
/// </summary>
/// <seealso cref="Parser.Base.AstNode"/>
sealed class ClusteringOptionsNode : AstNode
{
   /// <summary>
   /// The clustering type is a plain value; the columns and options lists are the traversed
   /// children and are allocated on first read.
   /// </summary>
   private ClusteringTableOptionType type;
   private OwnedList<SimpleName> columns;
   private OwnedList<ConstraintEntry> options;

   #region Constructor

   public ClusteringOptionsNode(TextRange range) : base(range)
   {
   }

   #endregion

   #region Public Properties

   /// <summary>
   /// Gets the clustering Type.
   /// </summary>
   internal ClusteringTableOptionType GetClusteringType()
   {
      return type;
   }

   /// <summary>
   /// Sets the clustering type.
   /// </summary>
   /// <param name="value">The value.</param>
   internal void SetClusteringType(ClusteringTableOptionType value)
   {
      type = value;
   }

   [Child]
   internal OwnedList<SimpleName> Columns
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => columns ??= new(this);
   }

   [Child]
   internal OwnedList<ConstraintEntry> Options
   {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => options ??= new(this);
   }

   #endregion

   #region Overrides

   public override string NodeName => "Clustering Table Option";

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      // Visits every non-null column before any option, keeping list order within each, and then
      // calls the base class.
      if(Columns != null) {
         foreach(var item in Columns) {
            if( item != null ) {
               visitor.Visit(item);
            }
         }
      }
      if(Options != null) {
         foreach(var item in Options) {
            if( item != null ) {
               visitor.Visit(item);
            }
         }
      }

      base.AcceptChildren(ref visitor);
   }
   #endregion
}
