/*
 * Abstract statement base that adds an optional WithClause child, visited before Statement's own
 * children. It does not override NodeName.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public abstract class WithCteStatement(TextRange textRange) : Statement(textRange)
{
    [Child] public WithClause With { get=>field; init{field = value; value?.SetParentNode(this);} }
    
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (With is not null)
            visitor.Visit(With);

        base.AcceptChildren(ref visitor);
    }
}
