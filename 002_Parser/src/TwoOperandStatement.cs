/*
 * A Teradata statement on two object names (CREATE ... AS another object).
 */
using Parser.Base;
using Parser.Teradata;

/// <summary>
/// Holds two qualified names, Left and Right, as children of this statement; each setter stores the
/// name and, if it is not null, sets this statement as its parent. AcceptChildren visits Left
/// before Right, skipping a null one, and then the base node.
/// </summary>
internal sealed class TwoOperandStatement : Parser.Teradata.Ast.Statement
{
    private QualifiedNameExpression _left;
    private QualifiedNameExpression _right;

    public TwoOperandStatement(TextRange range) : base(range)
    {
    }

    [Child]
    internal QualifiedNameExpression Left
    {
        get => _left;
        set
        {
            _left = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QualifiedNameExpression Right
    {
        get => _right;
        set
        {
            _right = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(TwoOperandStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null)
            visitor.Visit(Left);
        if (Right != null)
            visitor.Visit(Right);

        base.AcceptChildren(ref visitor);
    }
}
