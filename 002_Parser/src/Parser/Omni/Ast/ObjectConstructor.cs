/*
 * Represents construction of a value from a type name and an argument list. The type name and each
 * non-null argument are linked to this node and visited in that order.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public sealed class ObjectConstructor : Expression
{
    private FullName typeName;

    private Expression[] parameters;

    public ObjectConstructor(TextRange textRange) : base(textRange) { }

    [Child]
    public FullName TypeName
    {
        get => typeName;
        init
        {
            typeName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression[] Parameters
    {
        get => parameters;
        init
        {
            parameters = value;
            if (value != null)
            {
                foreach (Expression i in value)
                    i?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => nameof(ObjectConstructor);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TypeName != null)
            visitor.Visit(TypeName);
        if (Parameters != null)
        {
            // Arguments are visited in array order. Null entries are skipped rather than passed to
            // the visitor.
            foreach (Expression child in Parameters)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
