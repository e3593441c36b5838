/*
 * Carries the body of an XmlTable: an optional passing clause and the column list, both linked to
 * this node when set.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlTableOptions : AstNode
{
    public XmlTableOptions(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public XmlPassingClause? PassingClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Columns keep array order. Null entries are skipped in linking and visiting, and a null or
    /// empty array means no column nodes reach a visitor.
    /// </summary>
    [Child]
    public XmlTableColumn[]? Columns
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

    public override string NodeName => nameof(XmlTableOptions);

    /// <summary>
    /// The passing clause is visited before any column, then the columns in array order, then the
    /// base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (PassingClause is not null)
        {
            visitor.Visit(PassingClause);
        }

        if (Columns is not null)
        {
            foreach (var child in Columns)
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
