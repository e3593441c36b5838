/*
 * Teradata interval expression. The start and end interval fields and a precision flag are plain
 * values set through paired Get/Set methods, and the magnitude string is the only child node.
 * Visitors reach only Magnitude; the fields must be read through their getters.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class IntervalExpression2 : Expression
{
  private IntervalType _startField;
  private IntervalType _endField;
  /// <summary>
  /// False until SetHasPrecision(true) is called.
  /// </summary>
  private bool _hasPrecision;
  private StringLiteral2 _magnitude;

  public IntervalExpression2(TextRange range) : base(range)
  {
  }

  #region Properties

  internal IntervalType GetStartField()
    => _startField;

  internal void SetStartField(IntervalType value)
    => _startField = value;

  internal IntervalType GetEndField()
    => _endField;

  internal void SetEndField(IntervalType value)
    => _endField = value;

  internal bool GetHasPrecision()
    => _hasPrecision;

  internal void SetHasPrecision(bool value)
    => _hasPrecision = value;

  [Child]
  internal StringLiteral2 Magnitude
  {
    get => _magnitude;
    set
    {
      _magnitude = value;
      value?.SetParentNode(this);
    }
  }

  #endregion

  public override string NodeName => nameof(IntervalExpression2);

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Magnitude != null)
    {
      visitor.Visit(Magnitude);
    }

    base.AcceptChildren(ref visitor);
  }
}
