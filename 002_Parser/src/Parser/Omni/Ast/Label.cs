/*
 * Statement node that names a label through one Identifier child. The visitor receives that
 * identifier when it is present, and then the Statement base walk follows.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Label(Parser.Base.TextRange textRange) : Statement(textRange)
{
    [Child]
    public Identifier? Name { get; init => SetNode(ref field, value); }

    public override string NodeName => nameof(Label);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name is not null)
            visitor.Visit(Name);

        base.AcceptChildren(ref visitor);
    }
}
