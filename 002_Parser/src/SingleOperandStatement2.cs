/*
 * Statement holding one simple-name operand. The setter makes this statement its parent, and
 * traversal visits the operand, when set, before the base children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class SingleOperandStatement2 : Statement
{
  private SimpleName _operand;

  public SingleOperandStatement2(TextRange range) : base(range)
  {
  }

  [Child]
  internal SimpleName Operand
  {
    get => _operand;
    set
    {
      _operand = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => nameof(SingleOperandStatement2);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Operand != null)
    {
      visitor.Visit(Operand);
    }

    base.AcceptChildren(ref visitor);
  }
}
