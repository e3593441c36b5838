/*
 * Describes one conflict-target entry through four optional children: an index column name, a
 * collation, an operator class and an index expression. Each init setter links its non-null value
 * back to this node.
 */
#nullable enable

using Parser.Base;

namespace Parser.Omni.Ast;

 public sealed class ConflictTargetValue : AstNode
{
    private FullName akjj;

    private Identifier akjk;

    private Identifier akjl;

    private Expression akjm;

    public ConflictTargetValue(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public FullName IndexColumName
    {
        get => this.akjj;
        init
        {
            this.akjj = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier Collation
    {
        get => this.akjk;
        init
        {
            this.akjk = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier Opclass
    {
        get => this.akjl;
        init
        {
            this.akjl = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression IndexExpression
    {
        get => this.akjm;
        init
        {
            this.akjm = value;
            value?.SetParentNode(this);
        }
    }


    public override string NodeName => "ConflictTargetValue";

    /// <summary>
    /// Visits the column name, the collation, the operator class and then the index expression,
    /// skipping any that are null, so the expression is always visited last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (IndexColumName != null) visitor.Visit(IndexColumName);
        if (Collation != null) visitor.Visit(Collation);
        if (Opclass != null) visitor.Visit(Opclass);
        if (IndexExpression != null) visitor.Visit(IndexExpression);
        base.AcceptChildren(ref visitor);
    }
}
