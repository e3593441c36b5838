/// <summary>
/// Defines three nodes, each of which keeps a bool or enum setting in a plain field alongside one
/// or two child nodes. A setter links a non-null child back to its parent, and AcceptChildren
/// visits the non-null children in declaration order before the base call. WrapperStatement9 is a
/// statement with a single SimpleName child.
/// </summary>
internal sealed class AliasNode : Parser.Base.AstNode
{
    private bool hidden;

    private Parser.Db2.AliasForType aliasForType;

    private IdentifierExpression target;

    public AliasNode(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    internal bool IsHidden()
    {
        return hidden;
    }

    /// <summary>
    /// SetHidden only stores the flag; it does not remove Target from the visit.
    /// </summary>
    internal void SetHidden(bool value)
    {
        hidden = value;
    }

    internal Parser.Db2.AliasForType GetAliasForType()
    {
        return aliasForType;
    }

    internal void SetAliasForType(Parser.Db2.AliasForType value)
    {
        aliasForType = value;
    }

    [Parser.Base.Child]
    internal IdentifierExpression Target
    {
        get
        {
            return target;
        }
        set
        {
            target = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322511523);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}

/// <summary>
/// Pairs a QualifiedName2 primary with an ArgumentListNode2 secondary; the optional flag is a plain
/// field and is not visited.
/// </summary>
internal sealed class OptionalPairNode : Parser.Base.AstNode
{
    private bool optional;

    private QualifiedName2 primary;

    private ArgumentListNode2 secondary;

    public OptionalPairNode(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    internal bool IsOptional()
    {
        return optional;
    }

    internal void SetOptional(bool value)
    {
        optional = value;
    }

    [Parser.Base.Child]
    internal QualifiedName2 Primary
    {
        get
        {
            return primary;
        }
        set
        {
            primary = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal ArgumentListNode2 Secondary
    {
        get
        {
            return secondary;
        }
        set
        {
            secondary = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322511084);

    /// <summary>
    /// Primary is visited before Secondary; if only Secondary is set, it alone reaches the visitor.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Primary != null)
        {
            visitor.Visit(Primary);
        }

        if (Secondary != null)
        {
            visitor.Visit(Secondary);
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}

internal sealed class WrapperStatement9 : Parser.TSQL.Base.Ast.Statement
{
    private SimpleName child;

    public WrapperStatement9(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    [Parser.Base.Child]
    internal SimpleName Child
    {
        get
        {
            return child;
        }
        set
        {
            child = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322556330);

    /// <summary>
    /// With Child null the visit goes straight to the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Child != null)
        {
            visitor.Visit(Child);
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
