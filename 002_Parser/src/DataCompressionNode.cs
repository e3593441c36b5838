/*
 * Represents a T-SQL data compression option made of a compression type and an owned list of
 * TwoOperandNode2 partition entries. The list is created on first read with this node as owner.
 * Traversal visits each non-null entry in list order and then the base children. The compression
 * type itself is not a node and is never visited.
 */
using AstNode = Parser.Base.AstNode;
using DataCompressionType = Parser.TSQL.Base.DataCompressionType;
using OwnedList = Parser.Base.OwnedList<TwoOperandNode2>;
using TextRange = Parser.Base.TextRange;
internal sealed class DataCompressionNode : AstNode
{
  private DataCompressionType _compressionType;
  
  private OwnedList _partitions;
  
  public DataCompressionNode(TextRange a)
      : base(a)
  {
  }
  
  internal DataCompressionType GetCompressionType()
  {
    return _compressionType;
  }
  
  internal void SetCompressionType(DataCompressionType a)
  {
    _compressionType = a;
  }
  
  [Parser.Base.Child]
  internal OwnedList Partitions
  {
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    get
    {
      return _partitions ??= new OwnedList(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322554124);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Partitions != null)
    {
      foreach (TwoOperandNode2 item in Partitions)
      {
        if (item != null)
        {
          visitor.Visit(item);
        }
      }
    }
    base.AcceptChildren(ref visitor);
  }
}
