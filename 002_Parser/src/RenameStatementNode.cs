/*
 * Holds a rename statement as a kind flag plus seven optional children: two qualified names, four
 * simple names and a qualified comment node. The kind is a plain field and is never visited.
 * Children are visited in declaration order, SourceName through Comment, each only when set, and
 * then the base statement's children follow.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Synapse;

internal sealed class RenameStatementNode(TextRange range) : Statement(range)
{
  /// <summary>
  /// Holds the enum's zero value until SetRenameKind runs. Nothing in this class checks which
  /// children go with which kind.
  /// </summary>
  private RenameType renameKind;

  private FullyQualifiedNameNode sourceName;

  private FullyQualifiedNameNode targetName;

  private SimpleName sourceNode;

  private SimpleName targetNode;

  private SimpleName schemaNode;

  private SimpleName databaseNode;

  private FullyQualifiedNameNode comment;

  internal RenameType GetRenameKind() => renameKind;

  internal void SetRenameKind(RenameType value) => renameKind = value;

  [Child]
  internal FullyQualifiedNameNode SourceName
  {
    get => sourceName;
    set
    {
      // Every setter here follows the same rule: store the value, then give a non-null value this
      // node as parent. Assigning null just clears the slot.
      sourceName = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal FullyQualifiedNameNode TargetName
  {
    get => targetName;
    set
    {
      targetName = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SimpleName SourceNode
  {
    get => sourceNode;
    set
    {
      sourceNode = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SimpleName TargetNode
  {
    get => targetNode;
    set
    {
      targetNode = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SimpleName SchemaNode
  {
    get => schemaNode;
    set
    {
      schemaNode = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal SimpleName DatabaseNode
  {
    get => databaseNode;
    set
    {
      databaseNode = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal FullyQualifiedNameNode Comment
  {
    get => comment;
    set
    {
      comment = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => StringResolver.GetString(-322488287);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (SourceName != null)
      visitor.Visit(SourceName);
    if (TargetName != null)
      visitor.Visit(TargetName);
    if (SourceNode != null)
      visitor.Visit(SourceNode);
    if (TargetNode != null)
      visitor.Visit(TargetNode);
    if (SchemaNode != null)
      visitor.Visit(SchemaNode);
    if (DatabaseNode != null)
      visitor.Visit(DatabaseNode);
    if (Comment != null)
      visitor.Visit(Comment);
    base.AcceptChildren(ref visitor);
  }
}
