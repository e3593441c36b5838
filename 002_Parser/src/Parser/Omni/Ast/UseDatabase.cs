/*
 * Statement node holding one identifier, which is attached to this node when set. Traversal visits
 * it, when present, and then hands the visitor to the base statement.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class UseDatabase(TextRange textRange) : Statement(textRange)
{
    [Child]public Identifier Name { get=>field; init{field = value; value?.SetParentNode(this);} }
    public override string NodeName { get; } = nameof(UseDatabase).ToUpper();
    
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name is not null)
            visitor.Visit(Name);

        base.AcceptChildren(ref visitor);
    }
}
