/*
 * Statement holding one optional SimpleName argument, visited before the base class's children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class ArgumentStatement : Statement
{
   private SimpleName _argument;

   public ArgumentStatement(
      TextRange textRange) : base(textRange)
   {
   }

   [Child] internal SimpleName Argument
   {
      get => _argument;
      // Makes this statement the assigned name's parent; a null assignment only empties the field.
      set
      {
         _argument = value;
         value?.SetParentNode(this);
      }
   }

   public override string NodeName => StringResolver.GetString(-322550225);

   public override void AcceptChildren<TVisitor>(
      ref TVisitor visitor)
   {
      if (Argument is not null)
      {
         visitor.Visit(Argument);
      }

      base.AcceptChildren<TVisitor>(ref visitor);
   }
}
