/*
 * A table function source with its alias (STRING_SPLIT, a full-text table, IDENTITY): the AnnotationNode of the node that holds it.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class AssignmentNode3 : AstNode
{
    public AssignmentNode3(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(AssignmentNode3);

    // The call's two required arguments, the optional third one and the alias, in source order.
    private SqlExpression _first;
    private SqlExpression _second;
    private SqlExpression _third;
    private SimpleName _fourth;

    [Child]
    internal SqlExpression First
    {
        get => _first;
        set
        {
            _first = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Second
    {
        get => _second;
        set
        {
            _second = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Third
    {
        get => _third;
        set
        {
            _third = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Fourth
    {
        get => _fourth;
        set
        {
            _fourth = value;
            value?.SetParentNode(this);
        }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null) visitor.Visit(First);
        if (Second != null) visitor.Visit(Second);
        if (Third != null) visitor.Visit(Third);
        if (Fourth != null) visitor.Visit(Fourth);
        base.AcceptChildren(ref visitor);
    }
}
