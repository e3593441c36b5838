/*
 * Statement node holding two simple names, First and Second, as tree children. Each setter makes
 * this node the parent of the name it receives. AcceptChildren visits First before Second,
 * skipping either when unset, and then hands off to the base class.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class CompoundStatement7 : Statement
{
    public CompoundStatement7(TextRange textRange) : base(textRange)
    {

    }
    private SimpleName first;
    private SimpleName second;

    [Child]
    internal SimpleName First
    {
        get
        {
            return this.first;
        }
        set
        {
            this.first = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Second
    {
        get
        {
            return this.second;
        }
        set
        {
            this.second = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "SemanticJoinCondition";

    public override
    void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {

        if (this.First != null)
        {

            visitor.Visit(this.First);

        }

        if (this.Second != null)
        {

            visitor.Visit(this.Second);

        }

        base.AcceptChildren(ref visitor);
    }
}
