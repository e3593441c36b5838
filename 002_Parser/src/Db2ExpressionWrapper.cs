/*
 * Represents a node holding one Db2 expression as its operand. The setter makes the operand a
 * child of this node, and visitors reach it, when set, before the base children.
 */
using AstNode = Parser.Base.AstNode;
using Expression = Parser.Db2.Ast.Expression;
using TextRange = Parser.Base.TextRange;
internal sealed class Db2ExpressionWrapper : AstNode
{
  private Expression _operand;
  
  public Db2ExpressionWrapper(TextRange a)
      : base(a)
  {
  }
  
  [Parser.Base.Child]
  internal Expression Operand
  {
    get
    {
      return _operand;
    }
    set
    {
      _operand = value;
      value?.SetParentNode(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322516038);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Operand != null)
    {
      visitor.Visit(Operand);
    }
    base.AcceptChildren(ref visitor);
  }
}
