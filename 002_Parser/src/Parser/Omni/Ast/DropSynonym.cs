/*
 * Drops one or more synonyms named by Identifier nodes rather than FullName nodes. Initializing
 * Names links each non-null identifier to this node, and traversal visits them in order before the
 * base children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropSynonym : Statement
{
    private Identifier[] _names;

    public DropSynonym(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public Identifier[]? Names
    {
        get => _names;
        init
        {
            _names = value!;
            if (value != null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(DropSynonym);

    /// <summary>
    /// Null entries in Names are skipped, so a partly filled array is tolerated.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Names != null)
            foreach (var child in Names)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
