/*
 * Represents a Synapse database option made of an option type enum, a numeric option value and two
 * quoted-string arguments. Each setter makes its value a child of this node. AcceptChildren visits
 * OptionValue, FirstArgument and SecondArgument in that order, skipping unset ones, and then the
 * base children.
 */
using AstNode = Parser.Base.AstNode;
using SynapseDatabaseOptionType = Parser.TSQL.Synapse.SynapseDatabaseOptionType;
using TextRange = Parser.Base.TextRange;
internal sealed class SynapseDatabaseOptionNode : AstNode
{
  /// <summary>
  /// The option type is not a child, so visitors can learn it only through GetOptionType.
  /// </summary>
  private SynapseDatabaseOptionType _optionType;
  
  private NumericLiteral _optionValue;
  
  private QuotedStringLiteral _firstArgument;
  
  private QuotedStringLiteral _secondArgument;
  
  public SynapseDatabaseOptionNode(TextRange a)
      : base(a)
  {
  }
  
  internal SynapseDatabaseOptionType GetOptionType()
  {
    return _optionType;
  }
  
  internal void SetOptionType(SynapseDatabaseOptionType a)
  {
    _optionType = a;
  }
  
  [Parser.Base.Child]
  internal NumericLiteral OptionValue
  {
    get
    {
      return _optionValue;
    }
    set
    {
      _optionValue = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal QuotedStringLiteral FirstArgument
  {
    get
    {
      return _firstArgument;
    }
    set
    {
      _firstArgument = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal QuotedStringLiteral SecondArgument
  {
    get
    {
      return _secondArgument;
    }
    set
    {
      _secondArgument = value;
      value?.SetParentNode(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322484747);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (OptionValue != null)
    {
      visitor.Visit(OptionValue);
    }
    if (FirstArgument != null)
    {
      visitor.Visit(FirstArgument);
    }
    // The checks are independent, so SecondArgument is still visited when FirstArgument is null.
    if (SecondArgument != null)
    {
      visitor.Visit(SecondArgument);
    }
    base.AcceptChildren(ref visitor);
  }
}
