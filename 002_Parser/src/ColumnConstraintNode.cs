/*
 * Describes a column constraint by its ColumnConstraintType plus two optional children, a
 * FullyQualifiedNameNode and a NotForReplicationClause. Each child is reparented to this node when
 * assigned. The type is a plain value, not a child, so AcceptChildren visits only the two nodes,
 * expression first, then the base class children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal class ColumnConstraintNode : AstNode
{
    private ColumnConstraintType _constraintType;
    private FullyQualifiedNameNode? _expression;
    private NotForReplicationClause? _reference;

    public ColumnConstraintNode(TextRange range) : base(range) { }

    internal ColumnConstraintType GetConstraintType() => _constraintType;
    internal void SetConstraintType(ColumnConstraintType value) { _constraintType = value; }

    [Child]
    internal FullyQualifiedNameNode? Expression
    {
        get => _expression;
        set
        {
            _expression = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NotForReplicationClause? Reference
    {
        get => _reference;
        set
        {
            _reference = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "ColumnType";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_expression is not null) visitor.Visit(_expression);
        if (_reference is not null) visitor.Visit(_reference);

        base.AcceptChildren(ref visitor);
    }
}
