/*
 * Pairs a name identifier with a value in a statement node; the value's type limits it to a string
 * literal rather than any expression. AcceptChildren visits the name before the value, skips
 * either one when it is unset, and then continues with the base class's children.
 */
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class AssignmentStatement4 : Statement
{
    private IdentifierNode? _name;
    private StringLiteral2? _value;

    public AssignmentStatement4(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal IdentifierNode? Name
    {
        get => _name;
        set
        {
            _name = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal StringLiteral2? Value
    {
        get => _value;
        set
        {
            _value = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322620869);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null) visitor.Visit(Name);
        if (Value != null) visitor.Visit(Value);

        base.AcceptChildren(ref visitor);
    }
}
