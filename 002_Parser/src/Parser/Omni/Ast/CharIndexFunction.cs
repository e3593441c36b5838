/*
 * Holds the parsed arguments of a character-index function call: two expressions, each with an
 * optional collation, and an optional start location. Every child setter points the child back to
 * this node. The visitor sees the children that are present in argument order.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public sealed class CharIndexFunction(TextRange textRange) : SpecificFunction(textRange)
{
    [Child]
    public Expression Expression1 { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public Identifier Collation1 { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public Expression Expression2 { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public Identifier Collation2 { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public Expression StartLocation { get; init {field = value; value?.SetParentNode(this); } }

    public override string NodeName => "CharIndex";

    /// <summary>
    /// Absent children are skipped, so a call without collations or a start location visits only
    /// the two expressions. The base walk runs last, after all of this node's own children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression1 is not null)
            visitor.Visit(Expression1);
        if (Collation1 is not null)
            visitor.Visit(Collation1);
        if (Expression2 is not null)
            visitor.Visit(Expression2);
        if (Collation2 is not null)
            visitor.Visit(Collation2);
        if (StartLocation is not null)
            visitor.Visit(StartLocation);

        base.AcceptChildren(ref visitor);
    }
}
