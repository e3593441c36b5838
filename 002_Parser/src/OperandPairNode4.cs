/*
 * Pairs an IdentifierNode on the left with any NamedNodeBase on the right; both are optional
 * children, visited left then right, before the base class.
 */
using Parser.Base;

internal sealed class OperandPairNode4 : AstNode
{
   private IdentifierNode _left;
   private NamedNodeBase _right;

   public OperandPairNode4(
      TextRange textRange) : base(textRange)
   {
   }

   [Child] internal IdentifierNode Left
   {
      get => _left;
      set
      {
         _left = value;
         value?.SetParentNode(this);
      }
   }

   /// <summary>
   /// Typed as the base class, so any NamedNodeBase subtype can be assigned; the setter makes this
   /// pair its parent.
   /// </summary>
   [Child] internal NamedNodeBase Right
   {
      get => _right;
      set
      {
         _right = value;
         value?.SetParentNode(this);
      }
   }

   public override string NodeName => StringResolver.GetString(-322620489);

   public override void AcceptChildren<TVisitor>(
      ref TVisitor visitor)
   {
      if (Left is not null)
      {
         visitor.Visit(Left);
      }

      if (Right is not null)
      {
         visitor.Visit(Right);
      }

      base.AcceptChildren<TVisitor>(ref visitor);
   }
}
