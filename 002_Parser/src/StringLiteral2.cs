/*
 * Represents a string literal node whose evaluated value is its text without the first and last
 * character.
 */
using IEvaluatable = Parser.Base.Interfaces.IEvaluatable;
using ILiteral = Parser.Base.Interfaces.Ast.ILiteral;
using IStringLiteral = Parser.Base.Interfaces.Ast.IStringLiteral;
using OmniExpression = Parser.Omni.Ast.Expression;
using OmniStringLiteral = Parser.Omni.Ast.StringLiteral;
using TextRange = Parser.Base.TextRange;
internal sealed class StringLiteral2 : NamedExpression2, IStringLiteral, ILiteral, IEvaluatable
{
  internal StringLiteral2(string value, TextRange location)
      : base(value, location)
  {
  }
  
  /// <inheritdoc/>
  public override OmniExpression AsOmniExpression()
  {
    // The Omni literal keeps the full text, delimiters included, and the same source range.
    return new OmniStringLiteral(GetText(), TextRange);
  }
  
  public override object Evaluate()
  {
    return LiteralValue();
  }
  
  public string LiteralValue()
  {
    // For the text 'abc' this gives abc; text shorter than two characters makes Substring throw.
    return GetText().Substring(1, GetText().Length - 2);
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322518706);
}
