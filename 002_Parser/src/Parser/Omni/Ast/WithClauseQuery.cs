/*
 * Node pairing a subquery with a query name, three flags (Not, Materialized, Value) and an
 * optional identifier array in Values. The node children are attached to this node as parent on
 * init.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class WithClauseQuery(TextRange textRange) : AstNode(textRange)
{
    [Child] public Subquery Query { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public FullName WithQueryName { get=>field; init{field = value; value?.SetParentNode(this);} }
    public bool Not { get;init; }
    public bool Materialized { get;init; }
    public bool Value { get;init; }
    [Child] public Identifier[] Values { get=>field; init{field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this);} }
    public override string NodeName { get; } = nameof(WithClauseQuery).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Visits the subquery before the name, then each non-null identifier in Values. The three
        // flags are never visited.
        if (Query is not null)
            visitor.Visit(Query);

        if (WithQueryName is not null)
            visitor.Visit(WithQueryName);

        if (Values is not null)
            foreach (var c in Values)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
