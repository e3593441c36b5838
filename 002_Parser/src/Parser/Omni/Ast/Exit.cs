/*
 * Statement with an optional label and an optional condition. Both properties are internal, so
 * only code in this assembly can set or read them. Each is linked to this node when initialized
 * and visited label first, then condition.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Exit : Statement
{
    private Identifier _label;
    private Expression _when;

    public Exit(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal Identifier Label
    {
        get => _label;
        init
        {
            _label = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Condition is backed by the _when field.
    /// </summary>
    [Child]
    internal Expression Condition
    {
        get => _when;
        init
        {
            _when = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(Exit);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Label != null) visitor.Visit(Label);
        if (Condition != null) visitor.Visit(Condition);
        base.AcceptChildren(ref visitor);
    }
}
