/*
 * Teradata statement node with a boolean flag, two qualified-name children called Condition and
 * Body, and an optional identifier child called Alternative. The flag is plain state outside the
 * tree, read and written through GetFlag and SetFlag. Setting a child parents it to this node.
 * AcceptChildren visits Condition, Body and Alternative in that order, skipping nulls, before the
 * base class's children.
 */
using Parser.Base;
internal sealed class ConditionalStatement2 : Parser.Teradata.Ast.Statement
{
    private bool _flag;
    private QualifiedNameExpression _condition;
    private QualifiedNameExpression _body;
    private IdentifierNode _alternative;
    public ConditionalStatement2(TextRange range) : base(range)
    {
    }
    internal bool GetFlag()
    {
        return _flag;
    }
    internal void SetFlag(bool value)
    {
        _flag = value;
    }
    [Child]
    internal QualifiedNameExpression Condition
    {
        get => _condition; 
        set
        {
            _condition = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QualifiedNameExpression Body
    {
        get => _body; 
        set
        {
            _body = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal IdentifierNode Alternative
    {
        get => _alternative; 
        set
        {
            _alternative = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName => StringResolver.GetString(-322620667);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Condition != null)
            visitor.Visit(Condition);
        if (Body != null)
            visitor.Visit(Body);
        if (Alternative != null)
            visitor.Visit(Alternative);
        base.AcceptChildren(ref visitor);
    }
}
