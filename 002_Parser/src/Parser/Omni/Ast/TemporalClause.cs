/*
 * Node for a temporal clause. Type selects the form, Key and Exclusive carry plain data, and up to
 * three expression children give either one point in AsOf or a range in FromTime and ToTime.
 * AcceptChildren visits AsOf, FromTime and ToTime in that order, skipping any that are null, then
 * runs the base traversal.
 */
using System;
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


public sealed class TemporalClause : AstNode
{
    private TemporalClauseType type;
    /// <summary>
    /// Key is a string, not a node, so it is neither parented nor visited. A visitor has to read it
    /// from the node directly.
    /// </summary>
    private readonly string key;
    private readonly bool exclusive;
    private Expression? asOf;
    private Expression? fromTime;
    private Expression? toTime;

    public TemporalClause(TextRange textRange)
        : base(textRange)
    {
    }

    public TemporalClauseType Type { get => type;
        set
        {
            this.type = value;
        }
    }

    public string Key { get => key;
        init
        {
            this.key = value;
        }
    }

    public bool Exclusive { get => exclusive;
        init
        {
            this.exclusive = value;
        }
    }

    /// <summary>
    /// Nothing here ties which of AsOf, FromTime and ToTime are set to Type. All three may be
    /// present or absent together.
    /// </summary>
    [Child]
    public Expression? AsOf { get => asOf;
        set
        {
            this.asOf = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public Expression? FromTime { get => fromTime;
        set
        {
            this.fromTime = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public Expression? ToTime { get => toTime;
        set
        {
            this.toTime = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "TemporalClause";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.AsOf != null)
        {
            visitor.Visit(this.AsOf);
        }
        if (this.FromTime != null)
        {
            visitor.Visit(this.FromTime);
        }
        if (this.ToTime != null)
        {
            visitor.Visit(this.ToTime);
        }
        base.AcceptChildren(ref visitor);
    }
}
