/*
 * Lists the values passed to an XQuery by XmlExistsFunction, XmlQueryFunction and XmlTableOptions,
 * as AliasedExpression items. It derives from Expression rather than AstNode.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlPassingClause : Expression
{
    public XmlPassingClause(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// ByValue is a flag kept outside the child list, so it never reaches a visitor.
    /// </summary>
    public bool ByValue { get; init; }
    
    [Child]
    public AliasedExpression[]? Items
    {
        get;
        init
        {
            field = value;
            if (value is not null)
            {
                foreach (var item in value)
                {
                    item?.SetParentNode(this);
                }
            }
        }
    }

    public override string NodeName => nameof(XmlPassingClause);

    /// <summary>
    /// Items are visited in array order, skipping null entries. A null or empty array means only
    /// the base class's children are visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items is not null)
        {
            foreach (var child in Items)
            {
                if (child is not null)
                {
                    visitor.Visit(child);
                }
            }
        }
        
        base.AcceptChildren(ref visitor);
    }
}
