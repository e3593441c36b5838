/*
 * Models a compound DML trigger as six optional child nodes: an event clause, the trigger block,
 * referencing, edition and ordering clauses, and a condition expression. Each is set once through
 * an init setter, which also links a non-null child back to this node. AcceptChildren hands the
 * non-null children to the visitor in the order the properties are declared, then calls the base
 * implementation.
 */
#nullable enable

using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// The class is not sealed, so a subclass inherits this visit order unless it overrides
/// AcceptChildren.
/// </summary>
public class CompoundDmlTrigger : AstNode
{
    private DmlEventClause         akit;
    private CompoundTriggerBlock   akiu;
    private ReferencingClause      akiv;
    private TriggerEditionClause   akiw;
    private TriggerOrderingClause  akix;
    private Expression             akiy;

    public CompoundDmlTrigger(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public DmlEventClause DmlEventClause
    {
        get => this.akit;
        init
        {
            this.akit = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public CompoundTriggerBlock Block
    {
        get => this.akiu;
        init
        {
            this.akiu = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public ReferencingClause ReferencingClause
    {
        get => this.akiv;
        init
        {
            this.akiv = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public TriggerEditionClause TriggerEditionClause
    {
        get => this.akiw;
        init
        {
            this.akiw = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public TriggerOrderingClause TriggerOrderingClause
    {
        get => this.akix;
        init
        {
            this.akix = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression Condition {
        get => this.akiy;
        init
        {
            this.akiy = value;
            value?.SetParentNode(this);
        }
    }


    public override string NodeName => "CompoundDmlTrigger";

    /// <summary>
    /// A null child is skipped rather than visited, and Condition always comes last, after every
    /// clause and the block.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.DmlEventClause != null) visitor.Visit(this.DmlEventClause);
        if (this.Block != null) visitor.Visit(this.Block);
        if (this.ReferencingClause != null) visitor.Visit(this.ReferencingClause);
        if (this.TriggerEditionClause != null) visitor.Visit(this.TriggerEditionClause);
        if (this.TriggerOrderingClause != null) visitor.Visit(this.TriggerOrderingClause);
        if (Condition != null) visitor.Visit(Condition);
        base.AcceptChildren(ref visitor);
    }
}
