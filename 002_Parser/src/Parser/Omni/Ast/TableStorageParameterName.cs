/*
 * Leaf node that holds only a settable TableStorageParameterType. It declares no children, so it
 * keeps the base AcceptChildren.
 */
using System;
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


public sealed class TableStorageParameterName : AstNode
{
    /// <summary>
    /// Unlike the readonly init fields elsewhere, this value can be changed at any time through
    /// Type.
    /// </summary>
    private TableStorageParameterType _type;

    public TableStorageParameterName(TextRange textRange)
        : base(textRange)
    {
    }

    public TableStorageParameterType Type
    {
        get => _type;
        set => _type = value;
    }

    public override string NodeName => "TableStorageParameterName";
}
