/*
 * Statement node holding one Identifier, ShowWhat, as its only child. A null ShowWhat leaves only
 * the base class's children to visit.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class SqlPlus(TextRange textRange) : Statement(textRange)
{
    [Child] public Identifier ShowWhat { get; init { field = value; SetParent(value); } }

    public override string NodeName => nameof(SqlPlus);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ShowWhat != null)
            visitor.Visit(ShowWhat);

        base.AcceptChildren(ref visitor);
    }
	
}
