/*
 * Pairs a calculation expression with an optional MeasName identifier, visiting the expression
 * first. Although Expression is declared non-nullable, the constructor counts as setting required
 * members, so both children can be left null and are then skipped.
 */
using System.Diagnostics.CodeAnalysis;
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class CalcMeasClause : AstNode
{
    private Expression _expression;
    private Identifier? _measName;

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
    public required Identifier? MeasName
    {
        get => _measName;
        init
        {
            _measName = value;
            value?.SetParentNode(this);
        }
    }

    [SetsRequiredMembers]
    public CalcMeasClause(TextRange textRange)
        : base(textRange)
    { }

    public override string NodeName => "измерение_расчетов";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression != null)
        {
            visitor.Visit(Expression);
        }
        if (MeasName != null)
        {
            visitor.Visit(MeasName);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
