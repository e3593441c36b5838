/*
 * Groups the optional parts of an XML index clause: a LocalXmlIndexClause, a ParallelClause and an
 * XMLIndexParametersClause. Each part is linked when set and visited in that fixed order. Unlike
 * most nodes here, the class is not sealed, so a derived node can add children. A derived override
 * must call this one to keep these three visited.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class XmlIndexClause : AstNode
{
    public XmlIndexClause(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public LocalXmlIndexClause? LocalXmlIndexClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public ParallelClause? ParallelClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public XMLIndexParametersClause? XMLIndexParametersClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => nameof(XmlIndexClause);

    /// <summary>
    /// The visitor sees the local, parallel and parameters clauses in this property order. The node
    /// stores no record of their order in the source, and absent parts are skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LocalXmlIndexClause is not null)
        {
            visitor.Visit(LocalXmlIndexClause);
        }

        if (ParallelClause is not null)
        {
            visitor.Visit(ParallelClause);
        }

        if (XMLIndexParametersClause is not null)
        {
            visitor.Visit(XMLIndexParametersClause);
        }
        
        base.AcceptChildren(ref visitor);
    }
}
