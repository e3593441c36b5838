/*
 * ALTER SCHEMA name TRANSFER [class::]object: the destination schema in SourceNode and the moved
 * object's full name in TargetName (written from its callers: the binders and the Omni converter).
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class SchemaTransferStatement : Statement
{
    private SimpleName? _sourceNode;
    private FullyQualifiedNameNode? _targetName;

    public SchemaTransferStatement(TextRange textRange) : base(textRange) { }

    [Child]
    internal SimpleName? SourceNode { get => _sourceNode; set { _sourceNode = value; value?.SetParentNode(this); } }

    [Child]
    internal FullyQualifiedNameNode? TargetName { get => _targetName; set { _targetName = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(SchemaTransferStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_sourceNode is not null) visitor.Visit(_sourceNode);
        if (_targetName is not null) visitor.Visit(_targetName);

        base.AcceptChildren(ref visitor);
    }
}
