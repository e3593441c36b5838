/*
 * Stores an enabled flag and three optional children: an identifier ObjectName, a StringLiteral2
 * ForClause and an Expression. The flag is a plain field that the visitor never reaches. The
 * children take this statement as their parent when set and are visited in the order ObjectName,
 * ForClause, Expression before the base children.
 */
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class ConditionalStatement3 : Statement
{
    private bool _isEnabled;
    private IdentifierNode? _objectName;
    private StringLiteral2? _forClause;
    private Expression? _expression;

    public ConditionalStatement3(TextRange textRange) : base(textRange) { }

    /// <summary>
    /// GetIsEnabled returns false until SetIsEnabled is called, because a bool field starts as
    /// false.
    /// </summary>
    internal bool GetIsEnabled() => _isEnabled;
    internal void SetIsEnabled(bool value) => _isEnabled = value;

    [Child]
    internal IdentifierNode? ObjectName
    {
        get => _objectName;
        set
        {
            _objectName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal StringLiteral2? ForClause
    {
        get => _forClause;
        set
        {
            _forClause = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Expression? Expression
    {
        get => _expression;
        set
        {
            _expression = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322515229);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ObjectName != null)
            visitor.Visit(ObjectName);

        if (ForClause != null)
            visitor.Visit(ForClause);

        if (Expression != null)
            visitor.Visit(Expression);

        base.AcceptChildren(ref visitor);
    }
}
