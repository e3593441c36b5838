/*
 * Statement node that acts as a type-creating declaration. It implements the create-type and
 * object-declaration interfaces, reports its object type as Type and exposes NameNode as its
 * declared name. Alongside its children it keeps a type kind and a three-state nullability flag,
 * both set through plain get and set methods and never seen by visitors. AcceptChildren visits the
 * name, definition, size, scale and collation, then each column definition in Attributes.
 */
#pragma warning disable nullable

internal sealed class AlterColumnStatement : global::Parser.TSQL.Base.Ast.Statement, global::Parser.Base.Interfaces.Ast.ICreateType, global::Parser.Base.Interfaces.Ast.IObjectDeclaration, global::Parser.Base.Interfaces.Ast.IStatement
{
    private global::Parser.TSQL.Base.TypeType typeType;
    /// <summary>
    /// Null, the initial value, means no nullability was recorded, while true and false are
    /// explicit, so collapsing this to a plain bool loses that distinction.
    /// </summary>
    private bool? nullable;
    private global::Parser.Base.OwnedList<global::TableColumnDefinition> _attributes;
    private global::FullyQualifiedNameNode _nameNode;
    private global::DataTypeSpec _definition;
    private global::SimpleName _size;
    private global::SimpleName _scale;
    private global::OnOffOptionNode _collation;

    public AlterColumnStatement(global::Parser.Base.TextRange textRange) : base(textRange) { }

    internal global::Parser.TSQL.Base.TypeType GetTypeKind() => typeType;
    internal void SetTypeKind(global::Parser.TSQL.Base.TypeType value) => typeType = value;

    internal bool? GetNullable() => nullable;
    internal void SetNullable(bool? value) => nullable = value;

    [global::Parser.Base.Child]
    internal global::FullyQualifiedNameNode NameNode
    {
        get => _nameNode;
        set { _nameNode = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::DataTypeSpec Definition
    {
        get => _definition;
        set { _definition = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::SimpleName Size
    {
        get => _size;
        set { _size = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::SimpleName Scale
    {
        get => _scale;
        set { _scale = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::OnOffOptionNode Collation
    {
        get => _collation;
        set { _collation = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::Parser.Base.OwnedList<global::TableColumnDefinition> Attributes
    {
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _attributes ??= new global::Parser.Base.OwnedList<global::TableColumnDefinition>(this);
    }

    /// <summary>
    /// DeclaredName returns the current NameNode instance, so it is null until NameNode is set and
    /// follows later reassignments.
    /// </summary>
    public global::Parser.Base.Interfaces.Ast.IFullName DeclaredName => NameNode;

    /// <summary>
    /// ObjectType is fixed: every instance reports Type, whatever GetTypeKind returns.
    /// </summary>
    public global::Meta.MetadataObjectType ObjectType => global::Meta.MetadataObjectType
    .@Type;
    public override string NodeName => global::StringResolver.GetString(-322514690);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (NameNode != null)
            visitor.Visit(NameNode);
        if (Definition != null)
            visitor.Visit(Definition);
        if (Size != null)
            visitor.Visit(Size);
        if (Scale != null)
            visitor.Visit(Scale);
        if (Collation != null)
            visitor.Visit(Collation);
        // Attributes are visited last, after all single children, skipping null entries.
        if (Attributes != null)
            foreach (var item in Attributes)
                if (item != null)
                    visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
