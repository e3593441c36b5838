/*
 * A childless node that carries only its text range and a fixed node name.
 */
using Parser.Base;

internal sealed class EmptyNode4 : AstNode
{
   public EmptyNode4(TextRange range) : base(range)
   {
   }

   public override string NodeName => StringResolver.GetString(-322556505);
}
