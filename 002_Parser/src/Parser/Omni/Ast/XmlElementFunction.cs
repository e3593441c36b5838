/*
 * Models an XML element constructor. The name is given either as a computed expression
 * (EvalNameValue) or as an identifier (NameValue), followed by attribute clauses and content
 * expressions. Scalar children and both arrays are linked to this node when assigned.
 * AcceptChildren walks them in declaration order, arrays element by element, then calls the base
 * class.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlElementFunction : BaseFunctionExpression
{
    public XmlElementFunction(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// Nothing here makes EvalNameValue and NameValue exclusive. When both are set, both are
    /// visited, the computed name first.
    /// </summary>
    [Child]
    public Expression EvalNameValue
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier NameValue
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Attribute clauses are kept as an array; null entries are skipped both when linking and when
    /// visiting.
    /// </summary>
    [Child]
    public XMLAttributesClause[]? XMLAttributesClauses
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

    /// <summary>
    /// Content items use the general AliasedExpression type, not XmlAliasedExpression, so they
    /// follow that node's visiting rules.
    /// </summary>
    [Child]
    public AliasedExpression[]? AliasedExpressions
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
    
    public override string NodeName => nameof(XmlElementFunction);

    /// <summary>
    /// Order is names, then all attribute clauses, then all content items. For example, two
    /// attribute clauses and three content items yield five array visits after the name.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (EvalNameValue is not null)
        {
            visitor.Visit(EvalNameValue);
        }

        if (NameValue is not null)
        {
            visitor.Visit(NameValue);
        }
        
        if (XMLAttributesClauses is not null)
        {
            foreach (var child in XMLAttributesClauses)
            {
                if (child is not null)
                {
                    visitor.Visit(child);
                }
            }
        }

        if (AliasedExpressions is not null)
        {
            foreach (var child in AliasedExpressions)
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
