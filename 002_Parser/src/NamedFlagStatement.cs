/*
 * A statement that names one object and carries one flag, as DROP AVAILABILITY GROUP name does
 * (written from the T-SQL DROP dispatch and the binders, which bind NameNode as a name).
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class NamedFlagStatement : Statement
{
    private bool _flag;
    private SimpleName? _nameNode;

    public NamedFlagStatement(TextRange textRange) : base(textRange) { }

    internal bool GetFlag() => _flag;
    internal void SetFlag(bool value) { _flag = value; }

    [Child]
    internal SimpleName? NameNode { get => _nameNode; set { _nameNode = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(NamedFlagStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_nameNode is not null) visitor.Visit(_nameNode);

        base.AcceptChildren(ref visitor);
    }
}
