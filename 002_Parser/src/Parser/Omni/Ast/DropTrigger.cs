/*
 * Drops one or more triggers, optionally guarded by IF EXISTS. Initializing Names makes this node
 * the parent of every non-null name. AcceptChildren walks those names in order before deferring to
 * the base statement.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropTrigger : Statement
{
    private readonly bool _ifExists;
    private FullName[] _names;

    public DropTrigger(TextRange textRange) : base(textRange)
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

    /// <summary>
    /// Without an initializer, IfExists stays false.
    /// </summary>
    public bool IfExists
    {
        get => _ifExists;
        init => _ifExists = value;
    }

    public override string NodeName => nameof(DropTrigger);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Names != null)
            foreach (var child in Names)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
