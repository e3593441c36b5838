/*
 * Represents an XML index parameters clause holding one identifier, Param. The setter attaches the
 * identifier to this node. AcceptChildren visits the identifier, when present, before the base
 * class's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class XMLIndexParametersClause : AstNode
{
    public XMLIndexParametersClause(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Identifier Param
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(XMLIndexParametersClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Param is not null)
        {
            visitor.Visit(Param);
        }

        base.AcceptChildren(ref visitor);
    }
}
