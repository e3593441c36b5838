/*
 * Node for one table storage parameter: a name node, a value expression and a Type kind. Unlike
 * most nodes here, its properties use ordinary set accessors and can be reassigned after
 * construction. Each assignment makes the newly stored child point to this node as its parent.
 */
using System;
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


public sealed class TableStorageParameter : AstNode
{
    private TableStorageParameterType _type;
    private Expression? _value;
    private TableStorageParameterName? _tableStorageParameterName;

    public TableStorageParameter(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression? Value
    {
        get => _value;
        // The field is assigned first and then parented, so a null value simply clears the slot.
        set
        {
            _value = value;
            _value?.SetParentNode(this);
        }
    }

    [Child]
    public TableStorageParameterName? TableStorageParameterName
    {
        get => _tableStorageParameterName;
        set
        {
            _tableStorageParameterName = value;
            _tableStorageParameterName?.SetParentNode(this);
        }
    }

    public TableStorageParameterType Type
    {
        // Type is plain data, so its setter does no parenting.
        get => _type;
        set => _type = value;
    }

    public override string NodeName => "TableStorageParameter";

    /// <summary>
    /// Visits Value before TableStorageParameterName, then runs the base traversal. Type is never
    /// visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Value != null)
        {
            visitor.Visit(this.Value);
        }
        if (this.TableStorageParameterName != null)
        {
            visitor.Visit(this.TableStorageParameterName);
        }
        base.AcceptChildren(ref visitor);
    }
}
