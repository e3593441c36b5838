/*
 * Teradata statement node made of an optional QualifiedNameExpression header and an ordered list
 * of ThreePartNode clauses. Visitors see the header first, then each non-null clause in list
 * order.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class TeradataBlockStatement2 : Statement
{
    /// <summary>
    /// Created on the first read of Clauses, with this node as owner, so clauses appended to it
    /// belong to this statement.
    /// </summary>
    private OwnedList<ThreePartNode>? _clauses;
    private QualifiedNameExpression? _header;

    public TeradataBlockStatement2(TextRange range) : base(range)
    {
    }

    [Child]
    internal QualifiedNameExpression? Header
    {
        get => _header;
        set { _header = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<ThreePartNode> Clauses
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)] get => _clauses ??= new OwnedList<ThreePartNode>(this);
    }


    public override string NodeName => "Semantic Default Node";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Header != null)
        {
            visitor.Visit(Header);
        }

        if (Clauses != null)
        {
            foreach (ThreePartNode child in Clauses)
            {
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
