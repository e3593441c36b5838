/*
 * Node for a service master key change statement. The action is a plain enum value held through
 * GetKeyAction and SetKeyAction, and up to four quoted strings are stored as children. Setters
 * attach non-null values to this node as parent.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed class AlterServiceMasterKeyStatement : Statement
{
  /// <summary>
  /// Not a child node, so visitors do not see it. It holds the enum default until SetKeyAction
  /// runs.
  /// </summary>
  private AlterServiceMasterKeyType _keyAction;
  private QuotedStringLiteral _keyOne;
  private QuotedStringLiteral _keyTwo;
  private QuotedStringLiteral _keyThree;
  private QuotedStringLiteral _keyFour;

  public AlterServiceMasterKeyStatement(TextRange range) : base(range)
  {
  }

  internal AlterServiceMasterKeyType GetKeyAction()
    => _keyAction;

  internal void SetKeyAction(AlterServiceMasterKeyType value)
    => _keyAction = value;

  [Child]
  internal QuotedStringLiteral KeyOne
  {
    get => _keyOne;
    set
    {
      _keyOne = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal QuotedStringLiteral KeyTwo
  {
    get => _keyTwo;
    set
    {
      _keyTwo = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal QuotedStringLiteral KeyThree
  {
    get => _keyThree;
    set
    {
      _keyThree = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal QuotedStringLiteral KeyFour
  {
    get => _keyFour;
    set
    {
      _keyFour = value;
      value?.SetParentNode(this);
    }
  }

  public override string NodeName => nameof(AlterServiceMasterKeyStatement);

  /// <summary>
  /// KeyOne through KeyFour are visited in order, skipping unset ones, before the base children.
  /// </summary>
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (KeyOne != null)
    {
      visitor.Visit(KeyOne);
    }

    if (KeyTwo != null)
    {
      visitor.Visit(KeyTwo);
    }

    if (KeyThree != null)
    {
      visitor.Visit(KeyThree);
    }

    if (KeyFour != null)
    {
      visitor.Visit(KeyFour);
    }

    base.AcceptChildren(ref visitor);
  }
}
