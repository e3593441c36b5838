/*
 * Numeric literal that keeps its source text and parses it on demand.
 */
using System;
using System.Globalization;
using Parser.Base;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;

internal sealed class NumericLiteral : NamedNode, IIntegerLiteral, ILiteral, IEvaluatable
{
  internal NumericLiteral(string value, TextRange textRange) : base(value, textRange)
  {
  }

  public override object Evaluate()
    => AsInt32();

  /// <summary>
  /// Convert.ToDecimal parses with the invariant culture and throws FormatException on text it cannot
  /// read.
  /// </summary>
  public decimal AsDecimal()
    => Convert.ToDecimal(GetName(), CultureInfo.InvariantCulture);

  /// <summary>
  /// The decimal-to-int cast drops the fraction, so "7.9" yields 7, and it throws OverflowException
  /// beyond int's range. Evaluate returns this int.
  /// </summary>
  public int AsInt32()
    => (int)AsDecimal();

  public long AsInt64()
    => (long)AsDecimal();

  internal static NumericLiteral FromValue(int value)
    => new($"{value}", TextRange.Empty);

  internal static NumericLiteral FromValue(long value)
    => new($"{value}", TextRange.Empty);

  public override string NodeName => nameof(NumericLiteral);
}
