/*
 * Node for one row of values. Each non-null expression in the array is attached to this node as
 * parent on init and visited in array order, and null slots are skipped.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ValuesItem(TextRange textRange) : AstNode(textRange)
{
    [Child] public Expression[] ValueExpressions { get=>field; init{field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this);} }
    public override string NodeName { get; } = nameof(ValuesItem).ToUpper();
    
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ValueExpressions is not null)
            foreach (var c in ValueExpressions)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
