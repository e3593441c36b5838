/*
 * Node for the body of a timing point section. It holds an array of ExceptionHandler children and
 * an array of Statement children.
 */
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


public class TpsBody : AstNode
{
    private ExceptionHandler[]? exceptionHandlers;
    private Statement[]? statements;

    public TpsBody(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// Arrays are stored as given, and each non-null element is parented. A null array and an empty
    /// array both leave nothing to visit.
    /// </summary>
    [Child]
    public ExceptionHandler[]? ExceptionHandlers { get => exceptionHandlers;
        init
        {
            exceptionHandlers = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public Statement[]? Statements { get => statements;
        init
        {
            statements = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => "TpsBody";

    /// <summary>
    /// Visits every exception handler before any statement, each array in index order, skipping
    /// null elements, then runs the base traversal.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.ExceptionHandlers != null)
        {
            foreach (var item in this.ExceptionHandlers)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        if (this.Statements != null)
        {
            foreach (var item in this.Statements)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
