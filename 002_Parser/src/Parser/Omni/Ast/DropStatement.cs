/*
 * Drop statement whose object kind is held in What and whose targets are a list of qualified
 * names. Initializing Names makes this node the parent of each name. Traversal visits each
 * non-null name before the base statement's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropStatement : Statement
{
    private readonly DropWhat _what;
    private FullName[] _names;

    public DropStatement(TextRange textRange) : base(textRange)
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
    /// The constructor never sets What, so it keeps the enum's default value unless an initializer
    /// supplies one.
    /// </summary>
    public DropWhat What
    {
        get => _what;
        init => _what = value;
    }

    public override string NodeName => nameof(DropStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Names != null)
            foreach (var child in Names)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
