/*
 * Gathers a constraint name, an index predicate, target values, update set items and a where
 * condition, plus an IsOnConflict flag and a ConflictScope value. Most parts have public setters,
 * so a later pass can rewrite them. Every non-null node part is linked to this node and visited.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OnConflict : AstNode
{
    /// <summary>
    /// IsOnConflict is a plain flag, mutable like the child parts, and takes no part in the visit.
    /// </summary>
    private bool isOnConflict;

    /// <summary>
    /// Readonly, unlike the other fields, so ConflictScope can only be given in an object
    /// initializer.
    /// </summary>
    private readonly OnConflictType conflictScope;

    private FullName constraintName;

    private Expression indexPredicate;

    private ConflictTargetValue[] values;

    private UpdateSetItems[] setItems;

    private Expression whereCondition;

    public OnConflict(TextRange textRange) : base(textRange) { }

    [Child]
    public FullName ConstraintName
    {
        get => constraintName;
        set
        {
            constraintName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression IndexPredicate
    {
        get => indexPredicate;
        set
        {
            indexPredicate = value;
            value?.SetParentNode(this);
        }
    }

    public bool IsOnConflict
    {
        get => isOnConflict;
        set => isOnConflict = value;
    }

    [Child]
    public ConflictTargetValue[] Values
    {
        get => values;
        // Replacing the array links every non-null new element. A null array or null elements link
        // nothing.
        set
        {
            values = value;
            if (value != null)
            {
                foreach (ConflictTargetValue i in value)
                    i?.SetParentNode(this);
            }
        }
    }

    public OnConflictType ConflictScope
    {
        get => conflictScope;
        init => conflictScope = value;
    }

    [Child]
    public UpdateSetItems[] SetItems
    {
        get => setItems;
        set
        {
            setItems = value;
            if (value != null)
            {
                foreach (UpdateSetItems i in value)
                    i?.SetParentNode(this);
            }
        }
    }

    [Child]
    public Expression WhereCondition
    {
        get => whereCondition;
        set
        {
            whereCondition = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(OnConflict);

    /// <summary>
    /// The visit order differs from the declaration order. Constraint name, index predicate and
    /// where condition come first, then each target value, then each set item, then the base
    /// class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ConstraintName != null)
            visitor.Visit(ConstraintName);
        if (IndexPredicate != null)
            visitor.Visit(IndexPredicate);
        if (WhereCondition != null)
            visitor.Visit(WhereCondition);
        if (Values != null)
        {
            foreach (ConflictTargetValue child in Values)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }

        if (SetItems != null)
        {
            foreach (UpdateSetItems child in SetItems)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
