/*
 * Teradata node recording a transform direction, a boolean flag and a routine kind as plain
 * values, plus one qualified-name child, Body. The three values are read and written only through
 * their Get/Set pairs and are not visited. Only Body takes part in the tree: it is parented to
 * this node when set and visited before the base children.
 */
using Parser.Base;
using Parser.Teradata;
internal sealed class RoutineTransformNode : AstNode
{
    private TransformDirection _direction;
    private bool _flag;
    private RoutineKind _routineKind;
    private QualifiedNameExpression _body;
    public RoutineTransformNode(TextRange range) : base(range)
    {
    }
    internal TransformDirection GetDirection()
    {
        return _direction;
    }
    internal void SetDirection(TransformDirection value)
    {
        _direction = value;
    }
    internal bool GetFlag()
    {
        return _flag;
    }
    internal void SetFlag(bool value)
    {
        _flag = value;
    }
    internal RoutineKind GetRoutineKind()
    {
        return _routineKind;
    }
    internal void SetRoutineKind(RoutineKind value)
    {
        _routineKind = value;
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
    public override string NodeName => StringResolver.GetString(-322543778);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Body != null)
            visitor.Visit(Body);
        base.AcceptChildren(ref visitor);
    }
}
