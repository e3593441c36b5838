/*
 * Represents a Teradata query logging option. It holds an option name and a sub-keyword as enum
 * values, and one NamedNodeBase child as its value. Only the value is a child node, so visitors
 * reach it and then the base children, while the two enums are read through their getters.
 */
using AstNode = Parser.Base.AstNode;
using QueryLoggingOptionName = Parser.Teradata.QueryLoggingOptionName;
using SubKeyword = Parser.Teradata.SubKeyword;
using TextRange = Parser.Base.TextRange;
internal sealed class QueryLoggingNode : AstNode
{
  private QueryLoggingOptionName _optionName;
  
  private SubKeyword _subKeyword;
  
  private NamedNodeBase _value;
  
  public QueryLoggingNode(TextRange a)
      : base(a)
  {
  }
  
  internal QueryLoggingOptionName GetOptionName()
  {
    return _optionName;
  }
  
  internal void SetOptionName(QueryLoggingOptionName a)
  {
    _optionName = a;
  }
  
  internal SubKeyword GetSubKeyword()
  {
    return _subKeyword;
  }
  
  internal void SetSubKeyword(SubKeyword a)
  {
    _subKeyword = a;
  }
  
  [Parser.Base.Child]
  internal NamedNodeBase Value
  {
    get
    {
      return _value;
    }
    set
    {
      _value = value;
      // Setting a value reparents it to this option node; null leaves the option without a value.
      value?.SetParentNode(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322619565);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Value != null)
    {
      visitor.Visit(Value);
    }
    base.AcceptChildren(ref visitor);
  }
}
