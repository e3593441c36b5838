/*
 * Statement node holding two optional simple-name children, First and Second. Each setter makes
 * this statement the parent of the assigned name. AcceptChildren visits First and then Second,
 * skipping any that are unset, and then the children handled by the base class.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class PairStatement2 : Statement
{
    private SimpleName? _first;
    private SimpleName? _second;

    public PairStatement2(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    internal SimpleName? First
    {
        get => _first;
        set
        {
            _first = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName? Second
    {
        get => _second;
        set
        {
            _second = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => StringResolver.GetString(-322550093);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First is not null)
        {
            visitor.Visit(First);
        }

        if (Second is not null)
        {
            visitor.Visit(Second);
        }

        base.AcceptChildren(ref visitor);
    }
}
