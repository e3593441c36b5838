/*
 * One assignment: the target identifier and the value. It stands as a statement of its own in a
 * routine body and as one item of the SET list of an UPDATE.
 */
using Parser.Base;
using Parser.Teradata;

internal sealed class TeradataAssignment : Parser.Teradata.Ast.Statement
{
    private IdentifierNode _target;
    private Parser.Teradata.Ast.Expression _value;

    public TeradataAssignment(TextRange range) : base(range)
    {
    }

    [Child]
    internal IdentifierNode Target
    {
        get => _target;
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Parser.Teradata.Ast.Expression Value
    {
        get => _value;
        set
        {
            _value = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(TeradataAssignment);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);
        if (Value != null)
            visitor.Visit(Value);

        base.AcceptChildren(ref visitor);
    }
}
