/*
 * A RAISERROR statement: message, severity and state (each a value or a variable), substitution arguments, options, and the old-style form with its message id.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Models a RAISERROR statement. Severity and state can each be held as an expression or as a
/// separate identifier variable, alongside the message, the substitution arguments, an option
/// array, and an old-style flag with its numeric id. The child properties make this node their
/// parent, and AcceptChildren visits all non-null children.
/// </summary>
public sealed class RaisError(TextRange textRange) : Statement(textRange)
{
    [Child] public Expression? Message { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public Expression? Severity { get; init { field = value; value?.SetParentNode(this); } }

    /// <summary>
    /// SeverityVar and StateVar are separate properties from Severity and State, and AcceptChildren
    /// visits each pair one after the other whenever they are non-null.
    /// </summary>
    [Child] public Identifier? SeverityVar { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public Expression? State { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public Identifier? StateVar { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public Expression[]? Arguments { get; init { field = value; if (value != null) foreach (var item in value) item?.SetParentNode(this); } }

    /// <summary>
    /// Options is a plain array, not a child property. Its values get no parent and are never
    /// visited.
    /// </summary>
    public RaisErrorOption[] Options { get; init; }

    /// <summary>
    /// OldStyle is a flag only and is not visited. The old-style message id is held separately in
    /// OldStyleId.
    /// </summary>
    public bool OldStyle { get; init; }

    [Child] public IntegerLiteral? OldStyleId { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(RaisError);

    /// <summary>
    /// The visit order is message, severity, severity variable, state, state variable, each
    /// argument, then OldStyleId, followed by the base AcceptChildren.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Message is not null)
            visitor.Visit(Message);
        if (Severity is not null)
            visitor.Visit(Severity);
        if (SeverityVar is not null)
            visitor.Visit(SeverityVar);
        if (State is not null)
            visitor.Visit(State);
        if (StateVar is not null)
            visitor.Visit(StateVar);
        if (Arguments is not null)
            foreach (var item in Arguments)
                if (item is not null)
                    visitor.Visit(item);
        if (OldStyleId is not null)
            visitor.Visit(OldStyleId);

        base.AcceptChildren(ref visitor);
    }
}
