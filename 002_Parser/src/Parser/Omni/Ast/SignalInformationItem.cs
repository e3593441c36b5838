/*
 * One SIGNAL information item. Item records the item kind and Expression supplies its value. Only
 * Expression is a visited child.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class SignalInformationItem(TextRange textRange) : AstNode(textRange)
{
    [Child] public Expression Expression { get; init { field = value; SetParent(value); } }

    public SignalConditionInformationItem Item { get; init; }

    public override string NodeName => nameof(SignalInformationItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null)
            visitor.Visit(Expression);
            
        base.AcceptChildren(ref visitor);
    }
	
}
