/*
 * Expression node with no fields or children; it defines only its node name.
 */
using Parser.Base;

internal sealed class PlaceholderExpression : Parser.Db2.Ast.Expression
{
    public PlaceholderExpression(TextRange textRange)
        : base(textRange)
    {
    }
    
    public override string NodeName => StringResolver.GetString(-322515638);
}
