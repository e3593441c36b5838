using Parser.Base;
namespace Parser.Omni.Ast{public sealed class StarExpression:Expression{public StarExpression(TextRange textRange):base(textRange){}public override string NodeName=>nameof(StarExpression);}}
