/*
 * Statement node with an optional table name. The name's init attaches it to this node as parent,
 * and traversal visits the name before the base statement's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class UpdateStatisticsStatement(TextRange textRange) : Statement(textRange)
{
    [Child]public FullName Table { get=>field; init{field = value; value?.SetParentNode(this);} }
    public override string NodeName { get; } = nameof(UpdateStatisticsStatement).ToUpper();
    
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Table is not null)
            visitor.Visit(Table);

        base.AcceptChildren(ref visitor);
    }
}
