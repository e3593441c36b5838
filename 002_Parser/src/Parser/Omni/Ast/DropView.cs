/*
 * Drops one or more views, with IF EXISTS, CASCADE and RESTRICT options. It has the same layout as
 * the table drop: the flags are plain values and the names are the only children. The names are
 * linked to this node when Names is initialized and visited in order before the base statement.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropView : Statement
{
    private readonly bool _cascade;
    private readonly bool _ifExists;
    private readonly bool _restrict;
    private FullName[] _names;

    public DropView(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public FullName[]? Names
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

    public bool IfExists
    {
        get => _ifExists;
        init => _ifExists = value;
    }

    /// <summary>
    /// Cascade and Restrict may both be true at once; nothing here enforces that only one is given.
    /// </summary>
    public bool Cascade
    {
        get => _cascade;
        init => _cascade = value;
    }

    public bool Restrict
    {
        get => _restrict;
        init => _restrict = value;
    }

    public override string NodeName => nameof(DropView);

    /// <summary>
    /// Null entries in Names are skipped rather than passed to the visitor.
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
