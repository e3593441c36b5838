/*
 * Represents access to a collection element through one or more index expressions applied to a
 * base expression.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class CollectionItem(TextRange textRange) : Expression(textRange)
{
    [Child]
    public required Expression Expression { get; init {field = value; value?.SetParentNode(this); } }

    /// <summary>
    /// Required only means the initializer must assign it; a null array or null entries are still
    /// allowed and are skipped both when linking parents and when visiting.
    /// </summary>
    [Child]
    public required Expression[] Indexes { get; init {field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this); } }

    public override string NodeName => "CollectionItem";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
            visitor.Visit(Expression);
        if (Indexes is not null)
        {
            foreach (var c in Indexes)
                if (c is not null)
                    visitor.Visit(c);
        }

        base.AcceptChildren(ref visitor);
    }
}
