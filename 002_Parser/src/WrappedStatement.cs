/*
 * A statement that wraps one named object, as DROP XML SCHEMA COLLECTION name does (written from
 * the T-SQL DROP dispatch; the binders have nothing to bind in it).
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class WrappedStatement : Statement
{
    private FullyQualifiedNameNode? _name;

    public WrappedStatement(TextRange textRange) : base(textRange) { }

    [Child]
    internal FullyQualifiedNameNode? Name { get => _name; set { _name = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(WrappedStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_name is not null) visitor.Visit(_name);

        base.AcceptChildren(ref visitor);
    }
}
