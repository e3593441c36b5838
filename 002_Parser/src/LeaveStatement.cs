/*
 * Db2 LEAVE statement with one label child, convertible to the common-form Leave node.
 */
using Parser.Base;
using Parser.Db2.Ast;
using Omni = Parser.Omni;

internal sealed class LeaveStatement : Statement
{
  private IdentifierExpression _label;

  public LeaveStatement(TextRange range) : base(range)
  {
  }

  /// <summary>
  /// Label must be set, since it is dereferenced to build the common-form identifier.
  /// </summary>
  internal Omni.Ast.Leave ToOmniLeave()
    => new(TextRange)
    {
      Label = Label.ToOmniIdentifier()
    };

  #region Properties

  [Child]
  internal IdentifierExpression Label
  {
    get => _label;
    set
    {
      _label = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => nameof(LeaveStatement);

  #endregion

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Label != null)
    {
      visitor.Visit(Label);
    }

    base.AcceptChildren(ref visitor);
  }
}
