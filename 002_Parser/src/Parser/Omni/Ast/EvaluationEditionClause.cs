/*
 * Holds a single edition identifier. Initializing Edition links it to this node, and traversal
 * visits it, when present, before the base children; note that the clause derives from Statement,
 * not Subclause.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class EvaluationEditionClause : Statement
{
    private Identifier _edition;

    public EvaluationEditionClause(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public Identifier Edition
    {
        get => _edition;
        init
        {
            _edition = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(EvaluationEditionClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Edition != null) visitor.Visit(Edition);
        base.AcceptChildren(ref visitor);
    }
}
