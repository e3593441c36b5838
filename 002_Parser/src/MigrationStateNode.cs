/*
 * Pairs a target expression with a MigrationStateType value. Only the target is a child node. The
 * state is a plain field set and read through its two methods, and the visitor sees only the
 * target before the base class's children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class MigrationStateNode : AstNode
{
    [Child]
    internal SqlExpression Target
    {
        get => target;
        set
        {
            target = value;
            value?.SetParentNode(this);
        }
    }
    
    private SqlExpression target;

    private MigrationStateType migrationState;

    public MigrationStateNode(TextRange range)
        : base(range)
    {
    }

    internal MigrationStateType GetMigrationState()
    {
        return migrationState;
    }

    internal void SetMigrationState(MigrationStateType value)
    {
        migrationState = value;
    }

    public override string NodeName => StringResolver.GetString(-322441251);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);
        base.AcceptChildren(ref visitor);
    }
}
