/*
 * Represents a REFERENCE partitioning clause as a tree node. It holds the constraint name and an
 * array of reference-partition descriptors. The children are parented on assignment.
 * AcceptChildren visits the constraint name first, then each non-null descriptor in array order,
 * then calls the base class.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>partitioning_clause ::= REFERENCE ( constraint )</c>
/// </summary>
public sealed class ReferencePartitioning(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public Identifier? ConstraintName
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public ReferencePartitionDesc[]? Descriptors
    {
        get;
        init
        {
            // Null descriptors stay in the array without a parent and are skipped during
            // traversal.
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(ReferencePartitioning);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ConstraintName != null) visitor.Visit(ConstraintName);
        if (Descriptors is not null)
            foreach (var c in Descriptors)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
