/*
 * Drops one or more users, identified by Identifier nodes, with an IF EXISTS flag. The identifiers
 * become children of this node when Names is initialized. They are visited in order, with nulls
 * skipped, before the base statement's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropUser : Statement
{
    private readonly bool _ifExists;
    private Identifier[] _names;

    public DropUser(TextRange textRange) : base(textRange)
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

    public bool IfExists
    {
        get => _ifExists;
        init => _ifExists = value;
    }

    public override string NodeName => nameof(DropUser);

    /// <summary>
    /// The visitor is passed by reference, so changes a struct visitor makes while visiting the
    /// names carry over into the base call.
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
