/*
 * Records the options of a statistics collection statement: sample and summary flags, a using
 * kind, and a threshold made of a flag, a unit and a value expression. Every option except the
 * value is a plain field set through a setter method. The only child a visitor reaches is
 * ThresholdValue.
 */
using Parser.Base;
using Parser.Base.Interfaces;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class CollectStatisticsNode2 : AstNode
{
  private bool _sample;
  private bool _summary;
  private CollectStatisticsUsingKind _usingKind;
  private CollectStatisticsThresholdUnit _thresholdUnit;
  private bool _threshold;

  public CollectStatisticsNode2(TextRange range) : base(range) { }

  internal bool GetSample()
  {
      return _sample;
  }

  internal void SetSample(bool value)
  {
      _sample = value;
  }

  internal bool GetSummary()
  {
      return _summary;
  }

  internal void SetSummary(bool value)
  {
      _summary = value;
  }

  internal CollectStatisticsUsingKind GetUsingKind()
  {
      return _usingKind;
  }

  internal void SetUsingKind(CollectStatisticsUsingKind value)
  {
      _usingKind = value;
  }

  internal CollectStatisticsThresholdUnit GetThresholdUnit()
  {
      return _thresholdUnit;
  }

  internal void SetThresholdUnit(CollectStatisticsThresholdUnit value)
  {
      _thresholdUnit = value;
  }

  /// <summary>
  /// This flag is stored apart from ThresholdValue and the unit; no code here checks that a set
  /// flag comes with a value, or that a value comes with the flag.
  /// </summary>
  internal bool GetThreshold()
  {
      return _threshold;
  }

  internal void SetThreshold(bool value)
  {
      _threshold = value;
  }

  [Child]
  internal Expression? ThresholdValue
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  public override string NodeName => "COLLECT_STATS_STATEMENT";

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
      if (ThresholdValue is not null)
      {
          visitor.Visit(ThresholdValue);
      }

      base.AcceptChildren(ref visitor);
  }
}
