/*
 * The source of CREATE LOGIN: FROM CERTIFICATE name (ThenBody), FROM ASYMMETRIC KEY name
 * (ElseBody), or FROM WINDOWS with its options (Clauses).
 */
using Parser.Base;

/// <summary>
/// ThenBody, ElseBody and Clauses are independent slots, so this node does not enforce which source
/// form is present; a consumer tells the forms apart by which slot is non-null.
/// </summary>
internal sealed class PairedBodyNode : AstNode
{
    private SimpleName _thenBody;
    private SimpleName _elseBody;
    /// <summary>
    /// Stays null until Clauses is first read, when the getter creates the list with this node
    /// passed in; AcceptChildren reads this field, not the property, so visiting never creates an
    /// empty list.
    /// </summary>
    private OwnedList<WindowsLoginOptionNode> _clauses;

    public PairedBodyNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName ThenBody
    {
        get => _thenBody;
        set { _thenBody = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName ElseBody
    {
        get => _elseBody;
        set { _elseBody = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<WindowsLoginOptionNode> Clauses => _clauses ??= new OwnedList<WindowsLoginOptionNode>(this);

    public override string NodeName => nameof(PairedBodyNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ThenBody != null) visitor.Visit(ThenBody);
        if (ElseBody != null) visitor.Visit(ElseBody);
        if (_clauses != null)
            foreach (var item in _clauses)
                if (item != null) visitor.Visit(item);
        // The base call runs after this node's own children, so whatever it visits comes after
        // ThenBody, ElseBody and the clauses.
        base.AcceptChildren(ref visitor);
    }
}
