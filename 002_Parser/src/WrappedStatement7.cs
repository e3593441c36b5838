/*
 * Statement holding one SimpleName child in Expression, visited before the base class's children
 * when set.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class WrappedStatement7 : Statement
{
   private SimpleName _expression;

   public WrappedStatement7(
      TextRange textRange) : base(textRange)
   {
   }

   [Child] internal SimpleName Expression
   {
      get => _expression;
      // Stores the name and makes this statement its parent; null just clears it.
      set
      {
         _expression = value;
         value?.SetParentNode(this);
      }
   }

   public override string NodeName => StringResolver.GetString(-322556605);

   public override void AcceptChildren<TVisitor>(
      ref TVisitor visitor)
   {
      if (Expression is not null)
      {
         visitor.Visit(Expression);
      }

      base.AcceptChildren<TVisitor>(ref visitor);
   }
}
