/*
 * A Teradata COMMENT statement: the object it comments on.
 */
using Parser.Base;
using Parser.Teradata;

/// <summary>
/// Its only child is the qualified name; setting it parents the name to this statement, and null
/// clears it.
/// </summary>
internal sealed class TeradataBodyStatement : Parser.Teradata.Ast.Statement
{
    private QualifiedNameExpression _body;

    public TeradataBodyStatement(TextRange range) : base(range)
    {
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

    public override string NodeName => nameof(TeradataBodyStatement);

    /// <summary>
    /// The body is visited only when set, and before the base walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Body != null)
            visitor.Visit(Body);

        base.AcceptChildren(ref visitor);
    }
}
