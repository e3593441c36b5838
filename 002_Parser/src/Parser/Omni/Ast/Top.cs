/*
 * Node for a TOP clause: one Expression child holding the amount, plus two immutable flags,
 * Percent and WithTies, that are data only.
 */
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


public sealed class Top : AstNode
{
    private readonly bool percent;
    private readonly bool withTies;
    private Expression? expression;

    public Top(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression? Expression { get => expression;
        init
        {
            this.expression = value;
            value?.SetParentNode(this);
        }
    }

    public bool Percent { get => percent;
        init
        {
            this.percent = value;
        }
    }

    public bool WithTies { get => withTies;
        init
        {
            this.withTies = value;
        }
    }

    public override string NodeName => "Top";

    /// <summary>
    /// Only the expression is visited. Visitors must read Percent and WithTies from the node
    /// directly.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Expression != null)
        {
            visitor.Visit(this.Expression);
        }
        base.AcceptChildren(ref visitor);
    }
}
