/*
 * Expression node for a window function, identified by a WindowFunctionType. Its only child is the
 * OverClause, which is visited, when present, before the base expression's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class WindowFunction(TextRange textRange) : Expression(textRange)
{
    public WindowFunctionType Type { get;init; }
    [Child] public OverClause Over { get=>field; init{field = value; value?.SetParentNode(this);} }
    public override string NodeName { get; } = nameof(WindowFunction).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Over is not null)
            visitor.Visit(Over);

        base.AcceptChildren(ref visitor);
    }
}
