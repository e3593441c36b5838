/*
 * Wraps a single SimpleName operand; visiting reaches the operand, if set, and then the base
 * class's children.
 */
using Parser.Base;

internal sealed class UnaryNode : AstNode
{
   private SimpleName _operand;

   public UnaryNode(
      TextRange textRange) : base(textRange)
   {
   }

   [Child] internal SimpleName Operand
   {
      get => _operand;
      // Makes this node the assigned name's parent; null clears the operand.
      set
      {
         _operand = value;
         value?.SetParentNode(this);
      }
   }

   public override string NodeName => StringResolver.GetString(-322555805);

   public override void AcceptChildren<TVisitor>(
      ref TVisitor visitor)
   {
      if (Operand is not null)
      {
         visitor.Visit(Operand);
      }

      base.AcceptChildren<TVisitor>(ref visitor);
   }
}
