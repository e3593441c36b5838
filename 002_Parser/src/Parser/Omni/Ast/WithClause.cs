/*
 * Clause node that can hold an array of Cte nodes, an XmlNamespaces node and a PlsqlDeclarations
 * node, plus a Percent flag. The array entries and both single children are attached to this node
 * as parent on init.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class WithClause(TextRange textRange) : AstNode(textRange)
{
    [Child] public Cte[] Ctes { get=>field; init{field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this);} }
    [Child] public XmlNamespaces Namespaces { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public PlsqlDeclarations PlsqlDeclarations { get=>field; init{field = value; value?.SetParentNode(this);} }
    public bool Percent { get;init; }
    public override string NodeName { get; } = nameof(WithClause).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Namespaces and PlsqlDeclarations are visited first and the CTEs last, unlike their
        // declaration order. Null CTE entries are skipped.
        if (Namespaces is not null)
            visitor.Visit(Namespaces);

        if (PlsqlDeclarations is not null)
            visitor.Visit(PlsqlDeclarations);

        if (Ctes is not null)
            foreach (var c in Ctes)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
