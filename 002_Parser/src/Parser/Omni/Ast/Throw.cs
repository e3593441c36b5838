/*
 * Statement node for THROW with three optional expression children: Message, ErrorNumber and
 * State. Each init setter parents its value, and AcceptChildren visits Message, ErrorNumber and
 * State in that order, skipping nulls, before the base traversal.
 */
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


/// <summary>
/// Derives from Statement rather than directly from AstNode, so it can sit in statement slots such
/// as TpsBody.Statements.
/// </summary>
public sealed class Throw : Statement
{
    private Expression? message;
    private Expression? errorNumber;
    private Expression? state;

    public Throw(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression? Message { get => message;
        init
        {
            this.message = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public Expression? ErrorNumber { get => errorNumber;
        init
        {
            this.errorNumber = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public Expression? State { get => state;
        init
        {
            this.state = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "Throw";

    /// <summary>
    /// All three children may be null at once; then only the base traversal runs.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Message != null)
        {
            visitor.Visit(this.Message);
        }
        if (this.ErrorNumber != null)
        {
            visitor.Visit(this.ErrorNumber);
        }
        if (this.State != null)
        {
            visitor.Visit(this.State);
        }
        base.AcceptChildren(ref visitor);
    }
}
