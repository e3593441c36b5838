/*
 * Db2 node holding a qualified name, a UdfCardinalityNode and a list of Db2 expressions. The
 * setters make this node the parent of what they store, and the list is created on first read with
 * this node as owner. AcceptChildren visits the name, the cardinality node, every non-null
 * expression in list order, and then the base traversal.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ValueListNode2 : AstNode
{
    private OwnedList<Parser.Db2.Ast.Expression> _values;
    private QualifiedName2 _first;
    private UdfCardinalityNode _second;

    public ValueListNode2(TextRange textRange) : base(textRange) { }

    [Child]
    internal QualifiedName2 First
    {
        get => _first;
        set
        {
            _first = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal UdfCardinalityNode Second
    {
        get => _second;
        set
        {
            _second = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Reading Values never yields null, so callers can add to it without creating it first.
    /// </summary>
    [Child]
    internal OwnedList<Parser.Db2.Ast.Expression> Values
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _values ??= new OwnedList<Parser.Db2.Ast.Expression>(this);
    }

    public override string NodeName => StringResolver.GetString(-322518894);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null)
        {
            visitor.Visit(First);
        }
        if (Second != null)
        {
            visitor.Visit(Second);
        }
        if (Values != null)
        {
            foreach (Parser.Db2.Ast.Expression value in Values)
            {
                if (value != null)
                {
                    visitor.Visit(value);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
