/*
 * Represents an index declared inline on a column, with an optional qualified name, a clustered
 * flag and the indexed column expressions.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public sealed class ColumnIndex(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public FullName? Name { get; init {field = value; value?.SetParentNode(this); } }

    public bool Clustered { get; init; }

    /// <summary>
    /// Each non-null column is linked to this index and visited after the name; Clustered is a
    /// plain flag and is never visited.
    /// </summary>
    [Child]
    public DescendableExpression[]? Columns { get; init {field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this); } }

    public override string NodeName => "ColumnIndex";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name is not null)
            visitor.Visit(Name);
        if (Columns is not null)
        {
            foreach (var c in Columns)
                if (c is not null)
                    visitor.Visit(c);
        }

        base.AcceptChildren(ref visitor);
    }
}
