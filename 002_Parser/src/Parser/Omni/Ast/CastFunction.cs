/*
 * Represents a cast of Expression to DataType. IsTry, DoubleColon and RoundsToNearestInteger are
 * plain flags kept in readonly fields and written only through init, so they are fixed once the
 * node is built and are never visited. AcceptChildren visits the expression before the target
 * type, skipping either if null, which the constructor allows by counting as setting required
 * members.
 */
using System.Diagnostics.CodeAnalysis;
using Parser.Base;

namespace Parser.Omni.Ast;
public sealed class CastFunction : SpecificFunction
{
    private readonly bool _isTry;
    private readonly bool _doubleColon;
    private readonly bool _roundsToNearestInteger;
    private Expression _expression;
    private DataTypeDefinition _dataType;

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
    public required DataTypeDefinition DataType
    {
        get => _dataType;
        init
        {
            _dataType = value;
            value?.SetParentNode(this);
        }
    }
    public bool IsTry
    {
        get => _isTry;
        init => _isTry = value;
    }
    public bool DoubleColon
    {
        get => _doubleColon;
        init => _doubleColon = value;
    }
    public bool RoundsToNearestInteger
    {
        get => _roundsToNearestInteger;
        init => _roundsToNearestInteger = value;
    }

    [SetsRequiredMembers]
    public CastFunction(TextRange textRange)
        : base(textRange)
    {
    }

    public override string NodeName => "приведение";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null)
        {
            visitor.Visit(Expression);
        }
        if (DataType != null)
        {
            visitor.Visit(DataType);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
