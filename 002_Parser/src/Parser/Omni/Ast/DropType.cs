/*
 * Drops one or more types, with an IF EXISTS flag. The flag is data only. The qualified names are
 * the sole children: they are linked on initialization and visited in array order, skipping nulls,
 * ahead of the base statement's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropType : Statement
{
    private readonly bool _ifExists;
    private FullName[] _names;

    public DropType(TextRange textRange) : base(textRange)
    {
    }

    public bool IfExists
    {
        get => _ifExists;
        init => _ifExists = value;
    }

    /// <summary>
    /// Names stays null when no initializer sets it, and AcceptChildren then visits nothing of its
    /// own.
    /// </summary>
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

    public override string NodeName => nameof(DropType);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Names != null)
            foreach (var child in Names)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
