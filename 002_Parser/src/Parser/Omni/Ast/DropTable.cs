/*
 * Drops one or more tables, with IF EXISTS, CASCADE and RESTRICT options set through initializers.
 * Only the names are children: the flags are plain values that traversal never sees. Each non-null
 * name is visited in array order before the base statement's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropTable : Statement
{
    private readonly bool _cascade;
    private readonly bool _ifExists;
    private readonly bool _restrict;
    private FullName[] _names;

    public DropTable(TextRange textRange) : base(textRange)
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
    /// Cascade and Restrict are independent flags. Nothing here rejects both being true, so a
    /// consumer must decide which one applies.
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

    public override string NodeName => nameof(DropTable);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Names != null)
            foreach (var child in Names)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
