/*
 * A Db2 variable target: its name, its kind, and an optional value.
 */
using Parser.Base;
using Parser.Db2;

/// <summary>
/// Holds the variable's name and optional value as children, each made a child of this node when
/// set non-null, and its kind as a plain field. AcceptChildren visits Name, then Value, then the
/// base node.
/// </summary>
internal sealed class VariableDeclarationNode : AstNode
{
    /// <summary>
    /// Not a child node: it is reached only through GetVariableType and SetVariableType and is
    /// never visited by AcceptChildren.
    /// </summary>
    private VariableType _variableType;
    private QualifiedName2 _name;
    private Parser.Db2.Ast.Expression _value;

    public VariableDeclarationNode(TextRange range) : base(range)
    {
    }

    internal VariableType GetVariableType() => _variableType;

    internal void SetVariableType(VariableType value) => _variableType = value;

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

    [Child]
    internal Parser.Db2.Ast.Expression Value
    {
        get => _value;
        set
        {
            _value = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(VariableDeclarationNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
            visitor.Visit(Name);
        if (Value != null)
            visitor.Visit(Value);

        base.AcceptChildren(ref visitor);
    }
}
