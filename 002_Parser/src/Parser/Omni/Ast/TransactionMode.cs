/*
 * Leaf node that records one TransactionModeType, set once through init and readonly afterwards.
 * It has no children to visit.
 */
using System;
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


public sealed class TransactionMode : AstNode
{
    private readonly TransactionModeType type;

    public TransactionMode(TextRange textRange)
        : base(textRange)
    {
    }

    public TransactionModeType Type { get => type;
        init
        {
            this.type = value;
        }
    }

    public override string NodeName => "TransactionMode";
}
