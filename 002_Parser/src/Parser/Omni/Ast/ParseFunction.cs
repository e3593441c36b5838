/*
 * A PARSE(expression AS type [USING culture]) call.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Represents a PARSE call with three optional children: the parsed expression, its target data
/// type and an optional culture string. Each init accessor makes this node the parent of the value
/// it is given.
/// </summary>
public sealed class ParseFunction(TextRange textRange) : Expression(textRange)
{
    [Child] public Expression? Expression { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public DataTypeDefinition? DataType { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public StringLiteral? UsingCulture { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(ParseFunction);

    /// <summary>
    /// Visits the children in source order (expression, data type, culture), skipping any that are
    /// null, and then calls the base AcceptChildren.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
            visitor.Visit(Expression);
        if (DataType is not null)
            visitor.Visit(DataType);
        if (UsingCulture is not null)
            visitor.Visit(UsingCulture);

        base.AcceptChildren(ref visitor);
    }
}
