/*
 * Builds syntax tree nodes for restore, rename, SET assignments, column clause lists, conditional
 * blocks, table hints and grouping items. Each node holds typed single-child slots and lazily
 * created OwnedList collections. Every child setter stores the node and then calls SetParentNode
 * on it. Every list is constructed with its holder as owner, so parent links follow the nodes as
 * they are attached. AcceptChildren passes a visitor each non-null single child in a fixed order,
 * then each non-null list element, and then runs the base traversal. SetClauseNode alone converts
 * itself, picking one of three SetClauseItem shapes according to which of its slots are filled.
 */
using System;
using System.Linq;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.Base;


/// <summary>
/// Holds exactly two SimpleName children, left and right, and no value state, so its only behaviour
/// is ownership and traversal order.
/// </summary>
internal sealed class  PairedChildNode
:
      AstNode
{
      #region Fields
      
      /// <summary>
      /// Private slot written only by the LeftChild setter, so any node stored here has also been
      /// passed to SetParentNode with this pair.
      /// </summary>
      private SimpleName  leftChild;
      private SimpleName  rightChild;
      
      #endregion
      #region Constructor
      /// <summary>
      /// Stores only the source range; both children start null and are attached later through the
      /// setters.
      /// </summary>
      internal  PairedChildNode(TextRange range)
      :
            base(range)
      {
      }
      #endregion
      #region Properties
      
      #region Child Nodes
      [Child]
      internal SimpleName
      LeftChild
      {
            get
            {
                  return leftChild;
            }
            // A null value empties the slot without calling anything. A non-null value is stored
            // first and then re-parented to this node.
            set
            {
                  leftChild = value;
                  value?.SetParentNode(this);
            }
      }
      
      [Child]
      internal SimpleName
      RightChild
      {
            get
            {
                  return rightChild;
            }
            set
            {
                  rightChild = value;
                  value?.SetParentNode(this);
            }
      }
      
      
      #endregion
      #endregion
      /// <summary>
      /// The name is fetched from StringResolver by a fixed integer key instead of a literal, and
      /// every node class in this file passes its own key.
      /// </summary>
      public override string NodeName
      {
            get
            {
                  return StringResolver.GetString(-322553677);
            }
      }
      
      #region AcceptChildren support
      
      /// <summary>
      /// The left child is always visited before the right one, and an absent child is skipped
      /// rather than handed to the visitor as null. The base traversal runs only after both.
      /// </summary>
      public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
      {
            
            if (LeftChild != null)
                  visitor.Visit(LeftChild);
            if (RightChild != null)
                  visitor.Visit(RightChild);
            base.AcceptChildren(ref visitor);
      }
      #endregion
}

/// <summary>
/// Restore statement node made of one RestoreType value, six single children and three owned lists.
/// Only the members marked Child are reached by traversal; the restore type stays outside it.
/// </summary>
internal sealed class  RestoreStatement
:
      Statement
{
      #region Fields
      
      /// <summary>
      /// Plain enum value, not a node, so AcceptChildren never visits it. It holds
      /// default(RestoreType) until SetRestoreType is called.
      /// </summary>
      private RestoreType  restoreType;
      /// <summary>
      /// Left null by the constructor and created on the first read of Options. The same holds for
      /// the two lists below through FileSpecs and FileGroups.
      /// </summary>
      private OwnedList<BackupDeviceNode> options;
      private OwnedList<RestoreOptionsNode> fileSpecs;
      private OwnedList<FileOrFilegroupSpec> fileGroups;
      private SimpleName  databaseName;
      private SimpleName  backupName;
      private QuotedStringLiteral  fromClause;
      private QuotedStringLiteral  toClause;
      private QuotedStringLiteral  withClause;
      private QuotedStringLiteral  stopAtClause;
      
      #endregion
      #region Constructor
      public  RestoreStatement(TextRange range)
      :
            base(range)
      {
      }
      #endregion
      #region Properties
      /// <summary>
      /// Exposed as a method pair rather than a Child property, so the value is readable by callers
      /// but invisible to visitors. AggressiveInlining asks the JIT to inline this one-field read.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
      internal RestoreType
      GetRestoreType()
      {
            return restoreType;
      }
      
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
      internal void
      SetRestoreType(RestoreType value)
      {
            restoreType = value;
      }
      
      
      #region Child Nodes
      [Child]
      internal SimpleName
      DatabaseName
      {
            get
            {
                  return databaseName;
            }
            set
            {
                  databaseName = value;
                  value?.SetParentNode(this);
            }
      }
      
      [Child]
      internal SimpleName
      BackupName
      {
            get
            {
                  return backupName;
            }
            set
            {
                  backupName = value;
                  value?.SetParentNode(this);
            }
      }
      
      /// <summary>
      /// Each of the four clause slots holds a QuotedStringLiteral node, so a visitor reaching them
      /// sees literal nodes, not nested clause structures.
      /// </summary>
      [Child]
      internal QuotedStringLiteral
      FromClause
      {
            get
            {
                  return fromClause;
            }
            set
            {
                  fromClause = value;
                  value?.SetParentNode(this);
            }
      }
      
      [Child]
      internal QuotedStringLiteral
      ToClause
      {
            get
            {
                  return toClause;
            }
            set
            {
                  toClause = value;
                  value?.SetParentNode(this);
            }
      }
      
      [Child]
      internal QuotedStringLiteral
      WithClause
      {
            get
            {
                  return withClause;
            }
            set
            {
                  withClause = value;
                  value?.SetParentNode(this);
            }
      }
      
      [Child]
      internal QuotedStringLiteral
      StopAtClause
      {
            get
            {
                  return stopAtClause;
            }
            set
            {
                  stopAtClause = value;
                  value?.SetParentNode(this);
            }
      }
      
      /// <summary>
      /// There is no setter, so callers fill the returned list instead of replacing it. The first
      /// read allocates an empty list owned by this node, and later reads return that same
      /// instance.
      /// </summary>
      [Child]
      internal OwnedList<BackupDeviceNode>
      Options
      {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get => options ?? (options = new OwnedList<BackupDeviceNode>(this));
      }
      
      [Child]
      internal OwnedList<RestoreOptionsNode>
      FileSpecs
      {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get => fileSpecs ?? (fileSpecs = new OwnedList<RestoreOptionsNode>(this));
      }
      
      [Child]
      internal OwnedList<FileOrFilegroupSpec>
      FileGroups
      {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get => fileGroups ?? (fileGroups = new OwnedList<FileOrFilegroupSpec>(this));
      }
      
      
      #endregion
      #endregion
      public override string NodeName
      {
            get
            {
                  return StringResolver.GetString(-322562739);
            }
      }
      
      #region AcceptChildren support
      
      /// <summary>
      /// Visit order is database name, backup name, from, to, with and stop-at, then every element
      /// of Options, FileSpecs and FileGroups, then the base children. Reading the list properties
      /// here creates any list not yet allocated, so after one traversal all three lists exist,
      /// even if empty.
      /// </summary>
      public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
      {
            
            if (DatabaseName != null)
                  visitor.Visit(DatabaseName);
            if (BackupName != null)
                  visitor.Visit(BackupName);
            if (FromClause != null)
                  visitor.Visit(FromClause);
            if (ToClause != null)
                  visitor.Visit(ToClause);
            if (WithClause != null)
                  visitor.Visit(WithClause);
            if (StopAtClause != null)
                  visitor.Visit(StopAtClause);
                  // Null entries inside a list are skipped one by one, so a list holding a null
                  // element still traverses without passing null to the visitor.
                  if (Options != null)
                        foreach (var c in Options)
                              if (c != null)
                                    visitor.Visit(c);
                  if (FileSpecs != null)
                        foreach (var c in FileSpecs)
                              if (c != null)
                                    visitor.Visit(c);
                  if (FileGroups != null)
                        foreach (var c in FileGroups)
                              if (c != null)
                                    visitor.Visit(c);
            base.AcceptChildren(ref visitor);
      }
      #endregion
}

/// <summary>
/// Statement node from the Parser.Teradata.Ast hierarchy that carries a boolean flag, one
/// QualifiedNameExpression target and an ordered list of ListHolderNode items.
/// </summary>
internal sealed class  OptionedStatement
:
      Parser.Teradata.Ast.Statement
{
      #region Fields
      
      /// <summary>
      /// Plain flag outside traversal. It reads false until SetEnabled(true) is called, and no
      /// other member here changes it.
      /// </summary>
      private bool enabled;
      private OwnedList<ListHolderNode> items;
      private QualifiedNameExpression  target;
      
      #endregion
      #region Constructor
      public  OptionedStatement(TextRange range)
      :
            base(range)
      {
      }
      #endregion
      #region Properties
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
      internal bool
      IsEnabled()
      {
            return enabled;
      }
      
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
      internal void
      SetEnabled(bool value)
      {
            enabled = value;
      }
      
      
      #region Child Nodes
      [Child]
      internal QualifiedNameExpression
      Target
      {
            get
            {
                  return target;
            }
            // Same attach rule as the other slots: the new target is stored, then re-parented to
            // this statement if it is non-null.
            set
            {
                  target = value;
                  value?.SetParentNode(this);
            }
      }
      
      /// <summary>
      /// Created empty on first read with this statement as owner. Items keep insertion order,
      /// which is also the order the visitor receives them.
      /// </summary>
      [Child]
      internal OwnedList<ListHolderNode>
      Items
      {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get => items ?? (items = new OwnedList<ListHolderNode>(this));
      }
      
      
      #endregion
      #endregion
      public override string NodeName
      {
            get
            {
                  return StringResolver.GetString(-322620681);
            }
      }
      
      #region AcceptChildren support
      
      /// <summary>
      /// The target is visited before any item. Each item is offered once in list order, null
      /// entries are skipped, and the base traversal comes last.
      /// </summary>
      public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
      {
            
            if (Target != null)
                  visitor.Visit(Target);
                  if (Items != null)
                        foreach (var c in Items)
                              if (c != null)
                                    visitor.Visit(c);
            base.AcceptChildren(ref visitor);
      }
      #endregion
}

/// <summary>
/// Rename node with a RenameType value taken from Parser.TSQL.FabricWarehouse and seven single
/// children: three FullyQualifiedNameNode slots and four SimpleName clause slots. It has no list
/// children, so its own traversal reaches at most seven nodes.
/// </summary>
internal sealed class  RenameStatement2
:
      Statement
{
      #region Fields
      
      /// <summary>
      /// Enum value kept out of traversal and reached only through GetRenameKind and SetRenameKind.
      /// It holds the enum's default until set.
      /// </summary>
      private Parser.TSQL.FabricWarehouse.RenameType  renameKind;
      private FullyQualifiedNameNode  oldName;
      private FullyQualifiedNameNode  newName;
      private SimpleName  objectTypeClause;
      private SimpleName  schemaClause;
      private SimpleName  tableClause;
      private SimpleName  columnClause;
      private FullyQualifiedNameNode  targetName;
      
      #endregion
      #region Constructor
      public  RenameStatement2(TextRange range)
      :
            base(range)
      {
      }
      #endregion
      #region Properties
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
      internal Parser.TSQL.FabricWarehouse.RenameType
      GetRenameKind()
      {
            return renameKind;
      }
      
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
      internal void
      SetRenameKind(Parser.TSQL.FabricWarehouse.RenameType value)
      {
            renameKind = value;
      }
      
      #region Child Nodes
      /// <summary>
      /// Old and new names are separate FullyQualifiedNameNode instances, and each is re-parented
      /// to this statement on assignment.
      /// </summary>
      [Child]
      internal FullyQualifiedNameNode
      OldName
      {
            get
            {
                  return oldName;
            }
            set
            {
                  oldName = value;
                  value?.SetParentNode(this);
            }
      }
      
      [Child]
      internal FullyQualifiedNameNode
      NewName
      {
            get
            {
                  return newName;
            }
            set
            {
                  newName = value;
                  value?.SetParentNode(this);
            }
      }
      
      [Child]
      internal SimpleName
      ObjectTypeClause
      {
            get
            {
                  return objectTypeClause;
            }
            set
            {
                  objectTypeClause = value;
                  value?.SetParentNode(this);
            }
      }
      
      [Child]
      internal SimpleName
      SchemaClause
      {
            get
            {
                  return schemaClause;
            }
            set
            {
                  schemaClause = value;
                  value?.SetParentNode(this);
            }
      }
      
      [Child]
      internal SimpleName
      TableClause
      {
            get
            {
                  return tableClause;
            }
            set
            {
                  tableClause = value;
                  value?.SetParentNode(this);
            }
      }
      
      [Child]
      internal SimpleName
      ColumnClause
      {
            get
            {
                  return columnClause;
            }
            set
            {
                  columnClause = value;
                  value?.SetParentNode(this);
            }
      }
      
      /// <summary>
      /// A third fully qualified name slot, independent of OldName and NewName. Filling it does not
      /// change or clear either of them.
      /// </summary>
      [Child]
      internal FullyQualifiedNameNode
      TargetName
      {
            get
            {
                  return targetName;
            }
            set
            {
                  targetName = value;
                  value?.SetParentNode(this);
            }
      }
      
      
      #endregion
      #endregion
      public override string NodeName
      {
            get
            {
                  return StringResolver.GetString(-322488287);
            }
      }
      
      #region AcceptChildren support
      
      /// <summary>
      /// Fixed visit order: old name, new name, object type, schema, table, column, target name,
      /// then the base children. Unfilled slots are skipped, so a node with only OldName and
      /// NewName yields two visits.
      /// </summary>
      public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
      {
            
            if (OldName != null)
                  visitor.Visit(OldName);
            if (NewName != null)
                  visitor.Visit(NewName);
            if (ObjectTypeClause != null)
                  visitor.Visit(ObjectTypeClause);
            if (SchemaClause != null)
                  visitor.Visit(SchemaClause);
            if (TableClause != null)
                  visitor.Visit(TableClause);
            if (ColumnClause != null)
                  visitor.Visit(ColumnClause);
            if (TargetName != null)
                  visitor.Visit(TargetName);
            base.AcceptChildren(ref visitor);
      }
      #endregion
}

/// <summary>
/// SET assignment node that can hold a single target with one expression, a target list with an
/// expression list, or a target list with a subselect. ToOmniSetClauseItem picks the shape from
/// which slots are filled; the two boolean flags play no part in that choice.
/// </summary>
internal sealed class  SetClauseNode
:
      AstNode
{
      #region Fields
      
      /// <summary>
      /// Both flags are read and written only through their accessor pairs. Neither
      /// ToOmniSetClauseItem nor AcceptChildren reads them, so setting a flag alone changes no
      /// conversion result.
      /// </summary>
      private bool isAssignmentList;
      private bool isSubSelect;
      /// <summary>
      /// The target list and expression list are converted separately, each in its own list order.
      /// As a result, the i-th target name and the i-th expression end up at the same index of
      /// their arrays.
      /// </summary>
      private OwnedList<QualifiedName2> targetList;
      private OwnedList<Parser.Db2.Ast.Expression> expressionList;
      private QualifiedName2  singleTarget;
      private Parser.Db2.Ast.Expression  singleExpression;
      private FullSelectNode  subSelect;
      
      #endregion
      #region Constructor
      public  SetClauseNode(TextRange range)
      :
            base(range)
      {
      }
      #endregion
      #region Properties
      /// <summary>
      /// Shapes are chosen by precedence. A non-null SingleTarget wins outright and yields
      /// ColumnExpression, ignoring SubSelect and both lists. Otherwise a non-null SubSelect yields
      /// ColumnListSubSelect, and otherwise ColumnListExpressions is used. Every shape uses the
      /// Assignment operator and this node's TextRange.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
      internal Parser.Omni.Ast.SetClauseItem
      ToOmniSetClauseItem()
      {
            #pragma warning disable CS8603
            // The single target and single expression are each wrapped in a one-element array, so
            // all three shapes expose TargetNames, and the two expression shapes expose
            // Expressions, as arrays. For SET a = 1 the result is TargetNames [a] and Expressions
            // [1].
            if (SingleTarget != null)
                  return (new Parser.Omni.Ast.SetClauseItem(TextRange) { Type = Parser.Omni.SetAssignItemType.ColumnExpression, OperatorType = Parser.Omni.AssignmentOperatorType.Assignment, TargetNames = new[] { SingleTarget.ToOmniFullName() }, Expressions = new[] { SingleExpression.AsOmniExpression() } });
            #pragma warning restore CS8603
            // The target names come from TargetList and the subquery from
            // SubSelect.BuildSubquery(); Expressions is not assigned here. For SET (a, b) =
            // (SELECT ...) the result is TargetNames [a, b] plus the built subquery.
            if (SubSelect != null)
                  return (new Parser.Omni.Ast.SetClauseItem(TextRange) { Type = Parser.Omni.SetAssignItemType.ColumnListSubSelect, OperatorType = Parser.Omni.AssignmentOperatorType.Assignment, TargetNames = TargetList.Select(name => name.ToOmniFullName()).ToArray(), SubSelect = SubSelect.BuildSubquery() });
            // This fallback also covers a node with no slots filled. Reading TargetList and
            // ExpressionList creates empty lists, which gives empty TargetNames and Expressions
            // arrays. For SET (a, b) = (1, 2) the result is TargetNames [a, b] and Expressions [1,
            // 2].
            return (new Parser.Omni.Ast.SetClauseItem(TextRange) { Type = Parser.Omni.SetAssignItemType.ColumnListExpressions, OperatorType = Parser.Omni.AssignmentOperatorType.Assignment, TargetNames = TargetList.Select(name => name.ToOmniFullName()).ToArray(), Expressions = ExpressionList.Select(expression => expression.AsOmniExpression()).ToArray() });
      }
      
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
      internal bool
      GetIsAssignmentList()
      {
            return isAssignmentList;
      }
      
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
      internal void
      SetIsAssignmentList(bool value)
      {
            isAssignmentList = value;
      }
      
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
      internal bool
      GetIsSubSelect()
      {
            return isSubSelect;
      }
      
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
      internal void
      SetIsSubSelect(bool value)
      {
            isSubSelect = value;
      }
      
      
      #region Child Nodes
      [Child]
      internal QualifiedName2
      SingleTarget
      {
            get
            {
                  return singleTarget;
            }
            set
            {
                  singleTarget = value;
                  value?.SetParentNode(this);
            }
      }
      
      [Child]
      internal Parser.Db2.Ast.Expression
      SingleExpression
      {
            get
            {
                  return singleExpression;
            }
            set
            {
                  singleExpression = value;
                  value?.SetParentNode(this);
            }
      }
      
      [Child]
      internal FullSelectNode
      SubSelect
      {
            get
            {
                  return subSelect;
            }
            set
            {
                  subSelect = value;
                  value?.SetParentNode(this);
            }
      }
      
      /// <summary>
      /// There is no setter, so targets are appended to the returned list. Its order is the order
      /// of TargetNames in the converted item.
      /// </summary>
      [Child]
      internal OwnedList<QualifiedName2>
      TargetList
      {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get => targetList ?? (targetList = new OwnedList<QualifiedName2>(this));
      }
      
      [Child]
      internal OwnedList<Parser.Db2.Ast.Expression>
      ExpressionList
      {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get => expressionList ?? (expressionList = new OwnedList<Parser.Db2.Ast.Expression>(this));
      }
      
      
      #endregion
      #endregion
      public override string NodeName
      {
            get
            {
                  return StringResolver.GetString(-322518174);
            }
      }
      
      #region AcceptChildren support
      
      /// <summary>
      /// Single target, single expression and subselect are visited before the lists. In a
      /// list-form node, therefore, every target is visited before any expression, not in
      /// target-expression pairs.
      /// </summary>
      public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
      {
            
            if (SingleTarget != null)
                  visitor.Visit(SingleTarget);
            if (SingleExpression != null)
                  visitor.Visit(SingleExpression);
            if (SubSelect != null)
                  visitor.Visit(SubSelect);
                  if (TargetList != null)
                        foreach (var c in TargetList)
                              if (c != null)
                                    visitor.Visit(c);
                  if (ExpressionList != null)
                        foreach (var c in ExpressionList)
                              if (c != null)
                                    visitor.Visit(c);
            base.AcceptChildren(ref visitor);
      }
      #endregion
}

/// <summary>
/// Node with four single children (two SimpleName slots, one DataTypeReference and one
/// SqlExpression) and two lists, one of AlterColumnNode and one of ColumnConstraintNode. It has no
/// value state of its own.
/// </summary>
internal sealed class  ClauseListNode2
:
      AstNode
{
      #region Fields
      
      private OwnedList<AlterColumnNode> headerItems;
      private OwnedList<ColumnConstraintNode> bodyItems;
      private SimpleName  nameNode;
      private DataTypeReference  schemaNode;
      private SimpleName  aliasNode;
      private SqlExpression  optionsNode;
      
      #endregion
      #region Constructor
      public  ClauseListNode2(TextRange range)
      :
            base(range)
      {
      }
      #endregion
      #region Properties
      
      #region Child Nodes
      [Child]
      internal SimpleName
      NameNode
      {
            get
            {
                  return nameNode;
            }
            set
            {
                  nameNode = value;
                  value?.SetParentNode(this);
            }
      }
      
      /// <summary>
      /// This slot takes a DataTypeReference, unlike its SimpleName neighbours, and is re-parented
      /// to this node in the same way.
      /// </summary>
      [Child]
      internal DataTypeReference
      SchemaNode
      {
            get
            {
                  return schemaNode;
            }
            set
            {
                  schemaNode = value;
                  value?.SetParentNode(this);
            }
      }
      
      [Child]
      internal SimpleName
      AliasNode
      {
            get
            {
                  return aliasNode;
            }
            set
            {
                  aliasNode = value;
                  value?.SetParentNode(this);
            }
      }
      
      [Child]
      internal SqlExpression
      OptionsNode
      {
            get
            {
                  return optionsNode;
            }
            set
            {
                  optionsNode = value;
                  value?.SetParentNode(this);
            }
      }
      
      /// <summary>
      /// Both lists are created empty on first read with this node as owner, and they have no
      /// setters. The first holds AlterColumnNode entries and the second ColumnConstraintNode
      /// entries.
      /// </summary>
      [Child]
      internal OwnedList<AlterColumnNode>
      HeaderItems
      {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get => headerItems ?? (headerItems = new OwnedList<AlterColumnNode>(this));
      }
      
      [Child]
      internal OwnedList<ColumnConstraintNode>
      BodyItems
      {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get => bodyItems ?? (bodyItems = new OwnedList<ColumnConstraintNode>(this));
      }
      
      
      #endregion
      #endregion
      public override string NodeName
      {
            get
            {
                  return StringResolver.GetString(-322552483);
            }
      }
      
      #region AcceptChildren support
      
      /// <summary>
      /// The four single children are visited first in declaration order. Then come all HeaderItems
      /// elements, then all BodyItems elements, and finally the base traversal.
      /// </summary>
      public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
      {
            
            if (NameNode != null)
                  visitor.Visit(NameNode);
            if (SchemaNode != null)
                  visitor.Visit(SchemaNode);
            if (AliasNode != null)
                  visitor.Visit(AliasNode);
            if (OptionsNode != null)
                  visitor.Visit(OptionsNode);
                  if (HeaderItems != null)
                        foreach (var c in HeaderItems)
                              if (c != null)
                                    visitor.Visit(c);
                  if (BodyItems != null)
                        foreach (var c in BodyItems)
                              if (c != null)
                                    visitor.Visit(c);
            base.AcceptChildren(ref visitor);
      }
      #endregion
}

/// <summary>
/// Pairs one Parser.Teradata.Ast.Expression condition with an ordered list of
/// Parser.Teradata.Ast.Statement nodes. No flag or kind value is stored beside them.
/// </summary>
internal sealed class  BlockStatementNode
:
      AstNode
{
      #region Fields
      
      /// <summary>
      /// Created only on first read of Statements. The list's insertion order is the order in which
      /// the visitor receives the statements.
      /// </summary>
      private OwnedList<Parser.Teradata.Ast.Statement> statements;
      private Parser.Teradata.Ast.Expression  condition;
      
      #endregion
      #region Constructor
      public  BlockStatementNode(TextRange range)
      :
            base(range)
      {
      }
      #endregion
      #region Properties
      
      #region Child Nodes
      [Child]
      internal Parser.Teradata.Ast.Expression
      Condition
      {
            get
            {
                  return condition;
            }
            set
            {
                  condition = value;
                  value?.SetParentNode(this);
            }
      }
      
      [Child]
      internal OwnedList<Parser.Teradata.Ast.Statement>
      Statements
      {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get => statements ?? (statements = new OwnedList<Parser.Teradata.Ast.Statement>(this));
      }
      
      
      #endregion
      #endregion
      public override string NodeName
      {
            get
            {
                  return StringResolver.GetString(-322536470);
            }
      }
      
      #region AcceptChildren support
      
      /// <summary>
      /// The condition, when present, is visited before any statement in the list. A block with no
      /// condition still visits its statements.
      /// </summary>
      public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
      {
            
            if (Condition != null)
                  visitor.Visit(Condition);
                  if (Statements != null)
                        foreach (var c in Statements)
                              if (c != null)
                                    visitor.Visit(c);
            base.AcceptChildren(ref visitor);
      }
      #endregion
}


/// <summary>
/// Leaf node carrying only a TableHintLimitedType value. It declares no Child members and does not
/// override AcceptChildren, so traversal is whatever the base class provides.
/// </summary>
internal sealed class  TableHintNode
:
      AstNode
{
      #region Fields
      
      /// <summary>
      /// Holds default(TableHintLimitedType) until SetHintType is called. It is a plain value and
      /// never a visited node.
      /// </summary>
      private Parser.TSQL.Base.TableHintLimitedType  hintType;
      
      #endregion
      #region Constructor
      public  TableHintNode(TextRange range)
      :
            base(range)
      {
      }
      #endregion
      #region Properties
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
      internal Parser.TSQL.Base.TableHintLimitedType
      GetHintType()
      {
            return hintType;
      }
      
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
      internal void
      SetHintType(Parser.TSQL.Base.TableHintLimitedType value)
      {
            hintType = value;
      }
      
      
      #endregion
      public override string NodeName
      {
            get
            {
                  return StringResolver.GetString(-322544440);
            }
      }
}

/// <summary>
/// Grouping item holding a kind value, one primary expression and two lists: plain expressions and
/// ExpressionListNode7 entries. The kind is never consulted in this class, so which slots are
/// filled for a given kind is left to the code that builds the node.
/// </summary>
internal sealed class  GroupByClauseNode
:
      AstNode
{
      #region Fields
      
      /// <summary>
      /// Enum value reached only through GetGroupByKind and SetGroupByKind, and outside traversal.
      /// </summary>
      private Parser.Teradata.GroupByClauseItemKind  groupByKind;
      private OwnedList<Parser.Teradata.Ast.Expression> simpleExpressions;
      private OwnedList<ExpressionListNode7> groupingSets;
      private Parser.Teradata.Ast.Expression  primaryExpression;
      
      #endregion
      #region Constructor
      public  GroupByClauseNode(TextRange range)
      :
            base(range)
      {
      }
      #endregion
      #region Properties
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
      internal Parser.Teradata.GroupByClauseItemKind
      GetGroupByKind()
      {
            return groupByKind;
      }
      
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
      internal void
      SetGroupByKind(Parser.Teradata.GroupByClauseItemKind value)
      {
            groupByKind = value;
      }
      
      
      #region Child Nodes
      [Child]
      internal Parser.Teradata.Ast.Expression
      PrimaryExpression
      {
            get
            {
                  return primaryExpression;
            }
            set
            {
                  primaryExpression = value;
                  value?.SetParentNode(this);
            }
      }
      
      /// <summary>
      /// Created empty on first read with this node as owner. Callers append to it, and its order
      /// is kept for traversal.
      /// </summary>
      [Child]
      internal OwnedList<Parser.Teradata.Ast.Expression>
      SimpleExpressions
      {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get => simpleExpressions ?? (simpleExpressions = new OwnedList<Parser.Teradata.Ast.Expression>(this));
      }
      
      [Child]
      internal OwnedList<ExpressionListNode7>
      GroupingSets
      {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get => groupingSets ?? (groupingSets = new OwnedList<ExpressionListNode7>(this));
      }
      
      
      #endregion
      #endregion
      public override string NodeName
      {
            get
            {
                  return StringResolver.GetString(-322513037);
            }
      }
      
      #region AcceptChildren support
      
      /// <summary>
      /// The primary expression is visited first, then each simple expression, then each
      /// grouping-set entry, and finally the base children. Reading the two list properties here
      /// allocates them if they were never touched.
      /// </summary>
      public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
      {
            
            if (PrimaryExpression != null)
                  visitor.Visit(PrimaryExpression);
                  if (SimpleExpressions != null)
                        foreach (var c in SimpleExpressions)
                              if (c != null)
                                    visitor.Visit(c);
                  if (GroupingSets != null)
                        foreach (var c in GroupingSets)
                              if (c != null)
                                    visitor.Visit(c);
            base.AcceptChildren(ref visitor);
      }
      #endregion
}
