/*
 * Pairs an optional partition Identifier with an optional StringLiteral of parameters. Both are
 * linked to this item when set, and a visitor sees Partition first, then Parameters, skipping
 * whichever is null.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class LocalXmlIndexClauseItem(TextRange textRange) : AstNode(textRange)
{
    [Child] public Identifier Partition
    {
        get;
        init
        {
            field = value;
            // A null value is stored as given and links nothing.
            value?.SetParentNode(this);
        }
    }

    [Child] public StringLiteral Parameters
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => NodeNameProvider.GetString(-322540095);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Partition != null)
            visitor.Visit(Partition);
        if (Parameters != null)
            visitor.Visit(Parameters);
        base.AcceptChildren(ref visitor);
    }
}
