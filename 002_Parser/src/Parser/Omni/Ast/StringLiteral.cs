using Parser.Base;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;

namespace Parser.Omni.Ast;public class StringLiteral:ConstantExpression,IStringLiteral{public StringLiteral(string valueText,TextRange textRange):base(valueText,textRange){}public override object Evaluate()=>this.LiteralValue();public string LiteralValue()=>this.ValueText[1..^1];public override string NodeName=>nameof(StringLiteral);}
