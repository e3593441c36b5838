/*
 * Statement with no children of its own, only a text range and a node name.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class EmptyStatement6 : Statement
{
   public EmptyStatement6(
      TextRange textRange) : base(textRange)
   {
   }

   public override string NodeName => StringResolver.GetString(-322550122);
}
