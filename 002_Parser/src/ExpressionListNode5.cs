/*
 * Holds a qualified name followed by a list of expressions as a tree node reported under the name
 * EntryListImportStatement. Traversal visits the name, then each non-null expression in order,
 * then the base class's children.
 */
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class ExpressionListNode5 : AstNode
{
    private OwnedList<Expression>? _expressions;
    private QualifiedNameExpression _primary;

    public ExpressionListNode5(TextRange range)
        : base(range)
    {
    }

    [Child]
    internal QualifiedNameExpression Primary
    {
        get => _primary;
        set
        {
            _primary = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Created on first read, with this node passed to the list as its owner.
    /// </summary>
    [Child]
    internal OwnedList<Expression> Expressions => _expressions ??= new(this);


    /// <inheritdoc/>
    public override string NodeName => "EntryListImportStatement";

    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Primary is not null)
            visitor.Visit(this.Primary);
        if (this.Expressions is not null)
            foreach (var nd in this.Expressions)
            {
                if (nd is not null)
                    visitor.Visit(nd);
            }
        base.AcceptChildren(ref visitor);
    }
}
