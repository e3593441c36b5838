/*
 * Represents an ILM clause: an optional policy name and the policy clause itself, both linked back
 * to this node on init. AcceptChildren visits the name before the policy, then the base children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// ILM Table Clause
/// </summary>
public sealed class IlmClause : AstNode
{
    public IlmClause(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Identifier? PolicyName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public IlmPolicyClause? IlmPolicy
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(IlmClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (PolicyName is not null) visitor.Visit(PolicyName);
        if (IlmPolicy is not null) visitor.Visit(IlmPolicy);

        base.AcceptChildren(ref visitor);
    }
}
