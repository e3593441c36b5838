/*
 * One function entry inside DROP FUNCTION, holding its qualified name and its parameter
 * declarations. Both are parented to this item when assigned, so each parameter's parent is the
 * item and not the enclosing DropFunction. Name is visited first, then each non-null parameter in
 * order, then the base children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropFunctionItem : Statement
{
    public DropFunctionItem(TextRange textRange) 
        : base(textRange)
    {
    }

    [Child]
    public FullName? Name 
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public ParameterDeclaration[] Parameters
    {
        get;
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var child in value)
                    child?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => "DROP FUNCTION ITEM";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null) visitor.Visit(Name);
        if (Parameters != null)
        {
            foreach (var child in Parameters)
            {
                if (child != null) visitor.Visit(child);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
