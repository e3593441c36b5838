/*
 * Models a chain of method calls applied to a base Expression: the Calls array holds each standard
 * function call in order, every one linked to this node. AcceptChildren visits the base
 * expression, then the calls in array order, skipping nulls.
 */
using System.Diagnostics.CodeAnalysis;
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ChainedMethodCall : Expression
{
    private Expression _expression;
    private StandardFunctionExpression[] _calls;

    [Child]
    public required Expression Expression
    {
        get => _expression;
        init
        {
            _expression = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public required StandardFunctionExpression[] Calls
    {
        get => _calls;
        init
        {
            _calls = value;
            if (value != null)
            {
                foreach (var call in value)
                {
                    call?.SetParentNode(this);
                }
            }
        }
    }

    /// <summary>
    /// Counts as setting required members, so Expression and Calls can be left null despite their
    /// non-nullable types.
    /// </summary>
    [SetsRequiredMembers]
    public ChainedMethodCall(TextRange textRange)
        : base(textRange)
    { }

    public override string NodeName => "вызов_цепочки_методов";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null)
        {
            visitor.Visit(Expression);
        }
        if (Calls != null)
        {
            foreach (var call in Calls)
            {
                if (call != null)
                {
                    visitor.Visit(call);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
