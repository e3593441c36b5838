/*
 * Clause node holding an array of value rows, an optional variable name and a ValuesClauseType.
 * The rows and the variable are attached to this node as parent.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

using static ValuesClauseType;

public sealed class ValuesClause(TextRange textRange) : AstNode(textRange)
{
    [Child] public ValuesItem[] Items { get=>field; init{field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this);} }
    [Child] public FullName Variable { get=>field; init{field = value; value?.SetParentNode(this);} }
    public ValuesClauseType Type { get;init; }
    public override string NodeName { get; } = nameof(ValuesClause).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The variable is visited before the rows even though it is declared after them. Null rows
        // are skipped.
        if (Variable is not null)
            visitor.Visit(Variable);

        if (Items is not null)
            foreach (var c in Items)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
