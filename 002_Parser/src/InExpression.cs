/*
 * Represents a DB2 IN test: a pattern kind, an optional subquery target and a lazily created list
 * of value expressions, each parented to this node. Evaluate handles only a single value, and
 * AcceptChildren visits the target before the values.
 */
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;
internal sealed class InExpression : Expression
{
    private InPatternType _patternType;
    private OwnedList<Expression> _values;
    private FullSelectNode _target;
    public InExpression(TextRange range) : base(range)
    {
    }
    internal InPatternType GetPatternType()
    {
        return _patternType;
    }
    internal void SetPatternType(InPatternType value)
    {
        _patternType = value;
    }
    [Child]
    internal FullSelectNode Target
    {
        get => _target; 
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OwnedList<Expression> Values => _values ??= new(this);
    /// <summary>
    /// More than one value throws System.Exception instead of evaluating. With exactly one value,
    /// the result is whatever Values[0].Evaluate returns; for example, a one-item list holding a
    /// constant evaluates to that constant's result.
    /// </summary>
    public override object Evaluate()
    {
        if (Values.Count > 1)
            throw new System.Exception("The IN operator doesn't match simple evaluation to testing all elements");
        if (Values.Count == 0)
            throw new System.Exception("The IN operator has no values to evaluate");
        return Values[0].Evaluate();
    }
    public override string NodeName => "IN Pattern";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);
        if (Values != null)
        {
            foreach (var child in Values)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
