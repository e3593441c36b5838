/*
 * Holds one Db2 routine parameter declaration: a name, a data type, an optional default
 * expression, and an in/out direction kept outside the child tree. Each child setter links the new
 * node back to this one as its parent. AcceptChildren visits name, type and default in that order.
 * ToOmniParameterDeclaration turns the node into the dialect-neutral parameter declaration by
 * converting each child and mapping the direction.
 */
#pragma warning disable nullable

internal sealed class ArgumentDefinition : global::Parser.Base.AstNode
{
    private global::Parser.Db2.ParameterDeclarationType _parameterType;
    private global::IdentifierExpression _name;
    private global::DataTypeNode _dataType;
    private global::Parser.Db2.Ast.Expression _defaultExpression;

    public ArgumentDefinition(global::Parser.Base.TextRange textRange) : base(textRange) { }

    internal global::Parser.Omni.Ast.ParameterDeclaration ToOmniParameterDeclaration()
    {
        var omni = new global::Parser.Omni.Ast.ParameterDeclaration(TextRange)
        {
            // Name must be set before conversion because it is dereferenced without a null check,
            // while a missing DataType or DefaultExpression just leaves the matching property
            // null.
            Name = Name.ToOmniIdentifier(),
            DataType = DataType?.ToDefinition(),
            DefaultExpression = DefaultExpression?.AsOmniExpression()
        };

        // Any direction outside In, Out and InOut falls back to In rather than failing, so an
        // unrecognized value still yields a usable declaration.
        omni.Type = GetDeclarationType() switch
        {
            global::Parser.Db2.ParameterDeclarationType.In => global::Parser.Omni.ParameterDeclarationType.In,
            global::Parser.Db2.ParameterDeclarationType.Out => global::Parser.Omni.ParameterDeclarationType.Out,
            global::Parser.Db2.ParameterDeclarationType.InOut => global::Parser.Omni.ParameterDeclarationType.InOut,
            _ => global::Parser.Omni.ParameterDeclarationType.In
        };

        return omni;
    }

    /// <summary>
    /// The direction is a plain field, not a child, so visitors never reach it and only
    /// SetDeclarationType changes it.
    /// </summary>
    internal global::Parser.Db2.ParameterDeclarationType GetDeclarationType() => _parameterType;
    internal void SetDeclarationType(global::Parser.Db2.ParameterDeclarationType value) => _parameterType = value;

    [global::Parser.Base.Child]
    internal global::IdentifierExpression Name
    {
        get => _name;
        set { _name = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::DataTypeNode DataType
    {
        get => _dataType;
        set { _dataType = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::Parser.Db2.Ast.Expression DefaultExpression
    {
        get => _defaultExpression;
        set { _defaultExpression = value; value?.SetParentNode(this); }
    }

    public override string NodeName => global::StringResolver.GetString(-322516248);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
            visitor.Visit(Name);
        if (DataType != null)
            visitor.Visit(DataType);
        if (DefaultExpression != null)
            visitor.Visit(DefaultExpression);
        base.AcceptChildren(ref visitor);
    }
}
