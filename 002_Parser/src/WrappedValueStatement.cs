/*
 * Statement with a single optional SimpleName in Value, visited before the base class's children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class WrappedValueStatement : Statement
{
   private SimpleName _value;

   public WrappedValueStatement(
      TextRange textRange) : base(textRange)
   {
   }

   [Child] internal SimpleName Value
   {
      get => _value;
      // Inside this setter, value is the keyword parameter, not the Value property; the new name
      // is stored and reparented.
      set
      {
         _value = value;
         value?.SetParentNode(this);
      }
   }

   public override string NodeName => StringResolver.GetString(-322556727);

   public override void AcceptChildren<TVisitor>(
      ref TVisitor visitor)
   {
      if (Value is not null)
      {
         visitor.Visit(Value);
      }

      base.AcceptChildren<TVisitor>(ref visitor);
   }
}
