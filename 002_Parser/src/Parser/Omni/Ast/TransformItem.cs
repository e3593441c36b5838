/*
 * Node with one optional DataTypeDefinition child, TransformType. The child is parented when set
 * through init, and it is the only child AcceptChildren visits before the base class.
 */
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


public sealed class TransformItem : AstNode
{
    private DataTypeDefinition? transformType;

    public TransformItem(DataTypeDefinition transformType, TextRange textRange)
        : base(textRange)
    {
        this.TransformType = transformType;
    }

    [Child]
    public DataTypeDefinition? TransformType { get => transformType;
        init
        {
            this.transformType = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "TransformItem";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.TransformType != null)
        {
            visitor.Visit(this.TransformType);
        }
        base.AcceptChildren(ref visitor);
    }
}
