/*
 * One merge action of a given MergeMatchedType with an optional list of SET items. The items are
 * linked on assignment and visited in array order, while Type is never visited.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class MergeMatched(TextRange textRange) : AstNode(textRange)
{
    public MergeMatchedType Type { get; init; }

    [Child] public SetClauseItem[] SetItems
    {
        get;
        init
        {
            field = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => NodeNameProvider.GetString(-322540511);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // A null or empty SetItems array goes straight to the base walk.
        if (SetItems != null)
            foreach (var c in SetItems)
                if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}
