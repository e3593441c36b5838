/*
 * Represents a Db2 CCSID node that carries only a CcsidType value, read and written through a
 * plain getter and setter, and has no child nodes to visit.
 */
using AstNode = Parser.Base.AstNode;
using CcsidType = Parser.Db2.CcsidType;
using TextRange = Parser.Base.TextRange;
internal sealed class CcsidNode : AstNode
{
  private CcsidType _ccsidType;
  
  public CcsidNode(TextRange a)
      : base(a)
  {
  }
  
  internal CcsidType GetCcsidType()
  {
    return _ccsidType;
  }
  
  internal void SetCcsidType(CcsidType a)
  {
    _ccsidType = a;
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322510890);
}
