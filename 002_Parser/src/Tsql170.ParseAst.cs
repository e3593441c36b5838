/*
 * Defines a syntax-tree node for one CASE_N item, holding its item kind and an optional clause
 * expression that is linked to this node as its parent.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class CaseNItem : AstNode
{
    private CaseNItemType _caseNItemType;
    private Expression _clause;

    public CaseNItem(TextRange r) : base(r) { }

    internal CaseNItemType GetCaseNItemType() => _caseNItemType;
    internal void SetCaseNItemType(CaseNItemType value) => _caseNItemType = value;

    [Child]
    internal Expression Clause
    {
        get => _clause;
        // Assigning a clause sets its parent to this node. Assigning null only clears the field.
        set
        {
            _clause = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "CaseN Item";

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // A null clause is skipped. Otherwise the clause is visited before the children that the
        // base class walks.
        if (Clause != null)
            visitor.Visit(Clause);
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
