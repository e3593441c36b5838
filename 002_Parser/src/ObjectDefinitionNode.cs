/*
 * A Teradata LOGGING statement: the kind of object, its name and body, the logged items and attributes, and the REPLACE and VOLATILE flags.
 */
using Parser.Base;
using Parser.Teradata;

internal sealed class ObjectDefinitionNode : Parser.Teradata.Ast.Statement
{
    /// <summary>
    /// The object kind and the REPLACE and VOLATILE flags are plain state behind accessor pairs,
    /// not children, so AcceptChildren never visits them.
    /// </summary>
    private ObjectKind _objectKind;
    private bool _isReplace;
    private bool _isVolatile;
    /// <summary>
    /// Name and Body share a type but are separate slots. Each setter makes its value a child of
    /// this node.
    /// </summary>
    private QualifiedNameExpression _name;
    private QualifiedNameExpression _body;
    private OwnedList<QualifiedNameExpression> _items;
    private OwnedList<LoggingNode> _attributes;

    public ObjectDefinitionNode(TextRange range) : base(range)
    {
    }

    internal ObjectKind GetObjectKind() => _objectKind;

    internal void SetObjectKind(ObjectKind value) => _objectKind = value;

    internal bool GetIsReplace() => _isReplace;

    internal void SetIsReplace(bool value) => _isReplace = value;

    internal bool GetIsVolatile() => _isVolatile;

    internal void SetIsVolatile(bool value) => _isVolatile = value;

    [Child]
    internal QualifiedNameExpression Name
    {
        get => _name;
        set
        {
            _name = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QualifiedNameExpression Body
    {
        get => _body;
        set
        {
            _body = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Items and Attributes are created empty on first read, with this node as owner.
    /// </summary>
    [Child]
    internal OwnedList<QualifiedNameExpression> Items => _items ??= new OwnedList<QualifiedNameExpression>(this);

    [Child]
    internal OwnedList<LoggingNode> Attributes => _attributes ??= new OwnedList<LoggingNode>(this);

    public override string NodeName => nameof(ObjectDefinitionNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
            visitor.Visit(Name);
        if (Body != null)
            visitor.Visit(Body);
        // Reading Items and Attributes through the properties here creates empty lists when none
        // exist, so visiting allocates them. Null entries are skipped. Children are visited as
        // name, body, items, attributes, then the base class's children.
        foreach (var item in Items)
            if (item != null)
                visitor.Visit(item);
        foreach (var item in Attributes)
            if (item != null)
                visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
