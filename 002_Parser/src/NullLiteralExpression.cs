/*
 * DB2 expression node for a null literal that carries only a text range and converts to and from
 * the Omni null expression by copying that range.
 */
using Parser.Base;
using Db2Ast = Parser.Db2.Ast;
using OmniAst = Parser.Omni.Ast;

internal sealed class NullLiteralExpression : Db2Ast.Expression
{
   internal NullLiteralExpression(
      OmniAst.NullExpression expression) : this(expression.TextRange)
   {
   }

   public NullLiteralExpression(
      TextRange textRange) : base(textRange)
   {
   }

   /// <summary>
   /// Builds a new Omni node on each call; no instance is cached.
   /// </summary>
   internal OmniAst.NullExpression ToNullExpression()
      => new OmniAst.NullExpression(TextRange);

   public override OmniAst.Expression AsOmniExpression()
      => ToNullExpression();

   public override string NodeName => StringResolver.GetString(-322516891);
}
