using Parser.Base;

namespace Parser.Omni.Ast;

public class DeprecatePragma : AstNode
{
    public DeprecatePragma(TextRange textRange) 
        : base(textRange)
    {
    }

    [Child]
    public Identifier? Name 
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public StringLiteral ? Description 
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "DEPRECATE";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null) visitor.Visit(Name);
        if (Description != null) visitor.Visit(Description);
        base.AcceptChildren(ref visitor);
    }
}
