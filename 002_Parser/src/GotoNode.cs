/*
 * A jump statement holding one label identifier, which is visited before the base statement's
 * children. BuildGoto turns it into the shared Goto form, keeping this node's TextRange and
 * converting the label with ToOmniIdentifier.
 */
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;
using Goto = Parser.Omni.Ast.Goto;

internal sealed class GotoNode(TextRange range) : Statement(range)
{
  private IdentifierExpression label;

  internal Goto BuildGoto()
  {
    return new Goto(TextRange){LabelName = Label.ToOmniIdentifier()};
  }

  [Child]
  internal IdentifierExpression Label
  {
    get => label;
    set
    {
      label = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => StringResolver.GetString(-322513134);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Label != null)
      visitor.Visit(Label);
    base.AcceptChildren(ref visitor);
  }
}
