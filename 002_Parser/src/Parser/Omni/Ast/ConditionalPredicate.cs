/*
 * An expression node that pairs a predicate kind with one column expression. Only the column is a
 * child, so only it gets a parent link and is visited.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ConditionalPredicate : Expression {
    private readonly ConditionalPredicateType akjh;
    private Expression akji;

    public ConditionalPredicate(TextRange textRange) : base(textRange) { }

    [Child]
    public Expression ColumnName {
        get => akji;
        init {
            akji = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The kind is stored in a readonly field, so it is fixed once the initializer has run.
    /// </summary>
    public ConditionalPredicateType Type {
        get => akjh;
        init => akjh = value;
    }

    public override string NodeName => "ConditionalPredicate";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (ColumnName != null) visitor.Visit(ColumnName);
        base.AcceptChildren(ref visitor);
    }
}
