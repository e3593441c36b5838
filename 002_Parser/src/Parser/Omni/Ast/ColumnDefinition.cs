/*
 * Represents one column in a table definition: its name, data type, optional computed expression,
 * attributes, an inline index and constraints. Every child, including each array element, is
 * linked back to this column when assigned.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast;

public sealed class ColumnDefinition(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public Identifier? Name { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public DataTypeDefinition? DataType { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public Expression? ComputedExpression { get; init {field = value; value?.SetParentNode(this); } }

    /// <summary>
    /// Defaults to an empty array; an initializer may still assign null, and in both cases nothing
    /// is visited.
    /// </summary>
    [Child]
    public ColumnAttribute[]? Attributes { get; init {field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this); } } = [];

    [Child]
    public ColumnIndex? Index { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public ColumnConstraint[]? Constraints { get; init {field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this); } } = [];

    public override string NodeName => "ColumnDefinition";

    /// <summary>
    /// Index is visited before Attributes and Constraints even though it is declared between them,
    /// so an order-recording visitor sees name, type, computed expression, index, attributes, then
    /// constraints.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name is not null)
            visitor.Visit(Name);
        if (DataType is not null)
            visitor.Visit(DataType);
        if (ComputedExpression is not null)
            visitor.Visit(ComputedExpression);
        if (Index is not null)
            visitor.Visit(Index);
        if (Attributes is not null)
        {
            foreach (var c in Attributes)
                if (c is not null)
                    visitor.Visit(c);
        }

        if (Constraints is not null)
        {
            foreach (var c in Constraints)
                if (c is not null)
                    visitor.Visit(c);
        }

        base.AcceptChildren(ref visitor);
    }
}
