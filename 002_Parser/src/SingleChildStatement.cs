/*
 * A statement that wraps one FullyQualifiedNameNode, which is linked to the statement when
 * assigned. If set, it is visited before the base statement's children.
 */
using Parser.Base;

internal sealed class SingleChildStatement : Parser.TSQL.Base.Ast.Statement
{
   private FullyQualifiedNameNode _inner;

   public SingleChildStatement(TextRange range) : base(range)
   {
   }

   [Child]
   internal FullyQualifiedNameNode Inner
   {
      get => _inner;
      set
      {
         // Assigning null empties the slot without calling SetParentNode.
         _inner = value;
         value?.SetParentNode(this);
      }
   }

   public override string NodeName => StringResolver.GetString(-322556192);

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if (Inner != null)
         visitor.Visit(Inner);
      base.AcceptChildren(ref visitor);
   }
}
