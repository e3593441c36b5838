/*
 * Holds a MergeNotMatchedType, a column list of FullName nodes and a list of value expressions,
 * all linked to this node on assignment.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class MergeNotMatched(TextRange textRange) : AstNode(textRange)
{
    public MergeNotMatchedType Type { get; init; }

    [Child] public FullName[] Columns
    {
        get;
        init
        {
            field = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child] public Expression[] Values
    {
        get;
        init
        {
            field = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => NodeNameProvider.GetString(-322540468);

    /// <summary>
    /// All columns are visited before any value, so a visitor does not see each column next to its
    /// value. Nothing here checks that the two arrays have the same length, and null entries in
    /// either are skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Columns != null)
            foreach (var c in Columns)
                if (c != null) visitor.Visit(c);

        if (Values != null)
            foreach (var n in Values)
                if (n != null) visitor.Visit(n);
        base.AcceptChildren(ref visitor);
    }
}
