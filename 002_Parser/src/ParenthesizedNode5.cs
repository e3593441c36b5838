/*
 * Typed node wrapping one optional SqlExpression in Inner8, visited before the base class's
 * children.
 */
using Parser.Base;

internal sealed class ParenthesizedNode5 : TypedNodeBase
{
   private SqlExpression _inner;

   public ParenthesizedNode5(
      TextRange textRange) : base(textRange)
   {
   }

   [Child] internal SqlExpression Inner8
   {
      get => _inner;
      // Stores the inner expression and makes this node its parent; null clears it.
      set
      {
         _inner = value;
         value?.SetParentNode(this);
      }
   }

   public override string NodeName => StringResolver.GetString(-322538407);

   public override void AcceptChildren<TVisitor>(
      ref TVisitor visitor)
   {
      if (Inner8 is not null)
      {
         visitor.Visit(Inner8);
      }

      base.AcceptChildren<TVisitor>(ref visitor);
   }
}
