/*
 * Models a DELETE statement as a syntax node whose optional clauses are set once in an object
 * initializer. Each child-valued init accessor stores the value and points the child's parent link
 * back at this node, so the tree can be walked upward as well as down. AcceptChildren hands every
 * present child to the visitor in one fixed order, skipping nulls, and finishes with the base
 * class's children.
 */
using System.Collections.Immutable;
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Delete : Statement
{
    public Delete(TextRange textRange) 
        : base(textRange)
    {
    }

    [Child]
    public FromClause? From 
    {
        get;
        // Assigning null stores null and sets no parent; every single-child property below follows
        // the same pattern.
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public WhereClause? Where 
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public WithClause? With 
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public Top? Top 
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public NameWithDescendants? Table 
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public OutputClause? Output 
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public RowsetFunctionLimited? RowsetFunctionLimited 
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public OptionClause? Option 
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Defaults to an empty array rather than null; AcceptChildren still guards against an explicit
    /// null and skips null elements.
    /// </summary>
    public TableHintLimited[] Hints { get; set; } = [];
    
    [Child]
    public ReturningClause? Returning 
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public Identifier? AliasTableName 
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    /// <summary>
    /// A plain flag with no child node, so traversal never reaches it.
    /// </summary>
    public bool Only { get; init; }
    
    [Child]
    public TableReference[] UsingReferences 
    {
        get;
        // Every non-null element gets this node as its parent; null elements stay in the array but
        // are left unparented.
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var child in value)
                    child?.SetParentNode(this);
            }
        }
    } = [];
    
    public override string NodeName => "DELETE";

    /// <summary>
    /// The visitor is passed by ref, so a struct visitor's state changes persist across every
    /// nested Visit call. The order is fixed by these lines, not by where clauses sit in the source
    /// text: a DELETE with WHERE and OUTPUT always has Where visited before Output.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (From != null) visitor.Visit(From);
        if (Where != null) visitor.Visit(Where);
        if (With != null) visitor.Visit(With);
        if (Top != null) visitor.Visit(Top);
        if (Table != null) visitor.Visit(Table);
        if (Output != null) visitor.Visit(Output);
        if (RowsetFunctionLimited != null) visitor.Visit(RowsetFunctionLimited);
        if (Option != null) visitor.Visit(Option);
        if (Returning != null) visitor.Visit(Returning);
        if (AliasTableName != null) visitor.Visit(AliasTableName);
        if (Hints != null)
        {
            foreach (var child in Hints)
            {
                if (child != null) visitor.Visit(child);
            }
        }
        if (UsingReferences != null)
        {
            foreach (var child in UsingReferences)
            {
                if (child != null) visitor.Visit(child);
            }
        }
        // Runs last, so any children the base statement holds are visited after this node's own.
        base.AcceptChildren(ref visitor);
    }
}
