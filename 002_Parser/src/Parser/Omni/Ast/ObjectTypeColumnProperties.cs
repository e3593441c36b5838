/*
 * Pairs a column identifier with a substitutable column clause as a Subclause. Both are set once
 * and linked to this node. They are visited column first, then the clause, then the base class's
 * children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ObjectTypeColumnProperties : Subclause
{
    private Identifier column;

    private SubstitutableColumnClause substitutableColumn;

    public ObjectTypeColumnProperties(TextRange textRange) : base(textRange) { }

    [Child]
    public Identifier Column
    {
        get => column;
        init
        {
            column = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public SubstitutableColumnClause SubstitutableColumn
    {
        get => substitutableColumn;
        init
        {
            substitutableColumn = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(ObjectTypeColumnProperties);

    /// <summary>
    /// Either part may be absent; a null part is skipped without affecting the other.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Column != null)
            visitor.Visit(Column);
        if (SubstitutableColumn != null)
            visitor.Visit(SubstitutableColumn);
        base.AcceptChildren(ref visitor);
    }
}
