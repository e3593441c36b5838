/*
 * Represents one table reference in a FROM clause and converts it to the dialect-neutral Omni
 * model. The parser stores a reference kind through SetReferenceType and fills the child property
 * that kind names. ToOmniTableReference then reads the kind and builds an Omni.Ast.TableReference
 * from that child alone. Every child setter links the child back to this node, and AcceptChildren
 * visits the twelve child slots in a fixed order before the base walk.
 */
using System;
using System.Linq;
using Parser.Base;
using Parser.Base.Interfaces;
using Parser.Db2;
using Parser.Db2.Ast;
using Omni = Parser.Omni;

internal sealed class TableReferenceNode3 : AstNode
{
  private TableReferenceType _referenceType;

  public TableReferenceNode3(TextRange range) : base(range) { }

  /// <summary>
  /// Precondition: the child matching the stored kind is set, because each branch dereferences it
  /// with the null-forgiving operator and throws NullReferenceException if it is missing. Prefix,
  /// Pivot, Sampling, Hints, Wrapper, Partitions and NestedReference are never read here, so they
  /// do not appear in the result.
  /// </summary>
  public Omni.Ast.TableReference ToOmniTableReference()
  {
      TableReferenceType tableReferenceType = GetReferenceType();
      switch (tableReferenceType)
      {
          // The constraint spec supplies the table name, and the head of the name spec becomes the
          // alias; a missing name spec or head leaves Alias null.
          case TableReferenceType.SingleName:
              return new Omni.Ast.TableReference(TextRange)
              {
                  Type = Omni.TableReferenceType.TableNameAlias,
                  NameAlias = new Omni.Ast.TableNameAlias(SingleName!.TextRange)
                  {
                      Name = SingleName.ConstraintSpec!.ToOmniFullName(),
                      Alias = SingleName.NameSpec?.Head?.ToOmniIdentifier(),
                  }
              };

          // Same shape as SingleName, but First holds the name and the head of Second holds the
          // alias; both map to a TableNameAlias.
          case TableReferenceType.OnlyTable:
              return new Omni.Ast.TableReference(TextRange)
              {
                  Type = Omni.TableReferenceType.TableNameAlias,
                  NameAlias = new Omni.Ast.TableNameAlias(OnlyTable!.TextRange)
                  {
                      Name = OnlyTable.First!.ToOmniFullName(),
                      Alias = OnlyTable.Second?.Head?.ToOmniIdentifier()
                  }
              };

          // First must be a SubquerySelectStatement2 or the cast throws InvalidCastException. When
          // Third is present, its head becomes the alias identifier and the remaining names become
          // column aliases, so a Third with head t and rest [a, b] yields Identifier t and Columns
          // [a, b]. With no Third the derived table has no alias.
          case TableReferenceType.NestedTable:
              return new Omni.Ast.TableReference(TextRange)
              {
                  Type = Omni.TableReferenceType.DerivedTable,
                  DerivedTable = new Omni.Ast.DerivedTable(DerivedTable!.TextRange)
                  {
                      Type = Omni.DerivedTableType.Subquery,
                      Subquery = ((SubquerySelectStatement2)DerivedTable.First!).Query!.BuildSubquery(),
                      Alias = DerivedTable.Third is not null
                          ? new Omni.Ast.Alias(DerivedTable.Third.TextRange)
                          {
                              Identifier = DerivedTable.Third.Head?.ToOmniIdentifier(),
                              Columns = DerivedTable.Third.Rest.Select(a => a.ToOmniIdentifier()).ToArray()
                          }
                          : null
                  }
              };

          // Conversion of the join is handed entirely to TableJoinNode.ToOmniJoinedTable.
          case TableReferenceType.JoinedTable:
              return new Omni.Ast.TableReference(TextRange)
              {
                  Type = Omni.TableReferenceType.JoinedTable,
                  JoinedTable = JoinedTable!.ToOmniJoinedTable()
              };

          // First gives the function name, and each entry of Values becomes one call parameter in
          // source order; an empty Values list yields an empty Parameters array.
          case TableReferenceType.TableFunction:
              return new Omni.Ast.TableReference(TextRange)
              {
                  Type = Omni.TableReferenceType.Function,
                  Function = new Omni.Ast.FunctionTableReference(TableFunction!.TextRange)
                  {
                      Function = new Omni.Ast.StandardFunctionExpression(TableFunction.TextRange)
                      {
                          Name = TableFunction.First!.ToOmniFullName(),
                          Parameters = TableFunction.Values
                              .Select(p => new Omni.Ast.FunctionCallParameter(p.TextRange)
                              {
                                  Expression = p.AsOmniExpression()
                              }).ToArray()
                      }
                  }
              };

          // Any kind without a branch here throws NotImplementedException naming the kind, so
          // adding a value to TableReferenceType needs a matching branch in this switch.
          default:
              throw new NotImplementedException($"TableReferenceType: {_referenceType}");
      }
  }

  /// <summary>
  /// The kind is a plain field and is never checked against which child is set; the caller must
  /// keep the two consistent.
  /// </summary>
  internal TableReferenceType GetReferenceType()
  {
      return _referenceType;
  }

  internal void SetReferenceType(TableReferenceType value)
  {
      _referenceType = value;
  }

  /// <summary>
  /// Each child setter stores the value and records this node as the child's parent; assigning null
  /// only empties the slot.
  /// </summary>
  [Child]
  internal ConstraintNode4? Prefix
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal TableJoinNode? JoinedTable
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal TableReferenceNode3? NestedReference
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal OperandPairNode? Pivot
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal OptionalPairNode? Sampling
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal StatementWithContextNode? Hints
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal ExternalTableReference? Wrapper
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal TripleChildNode2? DerivedTable
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal ClausePair? Partitions
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal ColumnConstraintDefinition? SingleName
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal PairedClauseNode2? OnlyTable
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal ValueListNode2? TableFunction
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  public override string NodeName => "TABLE_REFERENCE";

  /// <summary>
  /// Non-null children are visited in declaration order and the base walk runs last. The visitor is
  /// passed by ref, so a struct visitor's state carries across every call.
  /// </summary>
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
      if (Prefix is not null)
      {
          visitor.Visit(Prefix);
      }

      if (JoinedTable is not null)
      {
          visitor.Visit(JoinedTable);
      }

      if (NestedReference is not null)
      {
          visitor.Visit(NestedReference);
      }

      if (Pivot is not null)
      {
          visitor.Visit(Pivot);
      }

      if (Sampling is not null)
      {
          visitor.Visit(Sampling);
      }

      if (Hints is not null)
      {
          visitor.Visit(Hints);
      }

      if (Wrapper is not null)
      {
          visitor.Visit(Wrapper);
      }

      if (DerivedTable is not null)
      {
          visitor.Visit(DerivedTable);
      }

      if (Partitions is not null)
      {
          visitor.Visit(Partitions);
      }

      if (SingleName is not null)
      {
          visitor.Visit(SingleName);
      }

      if (OnlyTable is not null)
      {
          visitor.Visit(OnlyTable);
      }

      if (TableFunction is not null)
      {
          visitor.Visit(TableFunction);
      }

      base.AcceptChildren(ref visitor);
  }
}
