/*
 * Statement node with a Principal expression child and a ToCaller flag. Only Principal is visited,
 * and ToCaller, unlike most properties here, can be reassigned after construction.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class SetSessionPrincipal(TextRange textRange): Statement(textRange)
{
    public bool ToCaller { get; set; }

    [Child] public Expression Principal { get; init { field = value; SetParent(value); } }

    public override string NodeName => nameof(SetSessionPrincipal);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Principal != null)
            visitor.Visit(Principal);

        base.AcceptChildren(ref visitor);
    }

}
