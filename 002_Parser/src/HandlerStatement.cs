/*
 * A DECLARE ... HANDLER statement of a Teradata stored-procedure body: the handler kind
 * (CONTINUE, EXIT or UNDO), the kinds of the conditions it handles, and the statement it runs
 * (Body, its one child), which the binder binds.
 */
using Parser.Base;
using Parser.Teradata;

internal sealed class HandlerStatement : Parser.Teradata.Ast.Statement
{
    private HandlerKind _kind;
    private Parser.Teradata.Ast.Statement? _body;

    public HandlerStatement(TextRange textRange) : base(textRange)
    {
    }

    internal HandlerKind GetKind() => _kind;

    internal void SetKind(HandlerKind value) => _kind = value;

    /// <summary>The condition kinds in the order written.</summary>
    internal List<HandlerConditionKind> Conditions { get; } = [];

    [Child]
    internal Parser.Teradata.Ast.Statement? Body
    {
        get => _body;
        set { _body = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(HandlerStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Body is not null)
            visitor.Visit(Body);
        base.AcceptChildren(ref visitor);
    }
}
