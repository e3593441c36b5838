/*
 * A Db2 procedure designator: PROCEDURE name with optional parameter types (Owner, Arguments), or SPECIFIC PROCEDURE name (Name).
 */
using Parser.Base;
using Parser.Db2;

internal sealed class ProcedureDesignatorNode : AstNode
{
    /// <summary>
    /// The designator kind lives in a plain field, not a child, so AcceptChildren never reaches it;
    /// read it with GetDesignatorType, and note it stays at the enum's default value until
    /// SetDesignatorType is called.
    /// </summary>
    private ProcedureDesignatorType _designatorType;
    private QualifiedName2 _owner;
    private QualifiedName2 _name;
    private OwnedList<DataTypeNode> _arguments;

    public ProcedureDesignatorNode(TextRange range) : base(range)
    {
    }

    internal ProcedureDesignatorType GetDesignatorType() => _designatorType;

    internal void SetDesignatorType(ProcedureDesignatorType value) => _designatorType = value;

    /// <summary>
    /// The setter stores the value and makes this node its parent; assigning null just clears the
    /// slot, with no parent call.
    /// </summary>
    [Child]
    internal QualifiedName2 Owner
    {
        get => _owner;
        set
        {
            _owner = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QualifiedName2 Name
    {
        get => _name;
        set
        {
            _name = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The list is created on first read, with this node as its owner, so the property never
    /// returns null.
    /// </summary>
    [Child]
    internal OwnedList<DataTypeNode> Arguments => _arguments ??= new OwnedList<DataTypeNode>(this);

    public override string NodeName => nameof(ProcedureDesignatorNode);

    /// <summary>
    /// Children are visited as Owner, Name, then each non-null argument in list order, and the base
    /// class's children last; null slots are skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Owner != null)
            visitor.Visit(Owner);
        if (Name != null)
            visitor.Visit(Name);
        // Going through the Arguments property rather than the field creates an empty list on a
        // node that had none, so a visit always leaves _arguments set.
        foreach (var item in Arguments)
            if (item != null)
                visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
