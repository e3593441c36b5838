/*
 * Clause node holding an array of XMLAttributesClauseItem children. Each non-null entry is
 * attached to this node as parent on init and visited in array order, and null entries are
 * skipped.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XMLAttributesClause(TextRange textRange) : AstNode(textRange)
{
    [Child] public XMLAttributesClauseItem[] Items { get=>field; init{field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this);} }
    public override string NodeName { get; } = nameof(XMLAttributesClause).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items is not null)
            foreach (var c in Items)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
