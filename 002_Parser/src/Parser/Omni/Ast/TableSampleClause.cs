/*
 * Node for a table sample clause with two optional expression children, the sample amount in
 * Number and RepeatableExpression. It also carries a System flag and a Type value that are plain
 * data. AcceptChildren visits Number, then RepeatableExpression, then the base class.
 */
using System;
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


public sealed class TableSampleClause : AstNode
{
    /// <summary>
    /// Readonly fields assigned only by init accessors, so the flag and the kind are fixed after
    /// construction.
    /// </summary>
    private bool system;
    private TableSampleType type;
    private Expression? number;
    private Expression? repeatableExpression;

    public TableSampleClause(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression? Number { get => number;
        set
        {
            this.number = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public Expression? RepeatableExpression { get => repeatableExpression;
        set
        {
            this.repeatableExpression = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// This property shares its name with the System namespace. Inside this class a qualified name
    /// that starts with System binds to the property, so such names need a global:: prefix.
    /// </summary>
    public bool System { get => system;
        set
        {
            this.system = value;
        }
    }

    public TableSampleType Type { get => type;
        set
        {
            this.type = value;
        }
    }

    public override string NodeName => "TableSampleClause";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Number != null)
        {
            visitor.Visit(this.Number);
        }
        if (this.RepeatableExpression != null)
        {
            visitor.Visit(this.RepeatableExpression);
        }
        base.AcceptChildren(ref visitor);
    }
}
