/*
 * Abstract base for column constraints that keeps a constraint kind and an optional
 * QualifiedNameExpression child, Definition. Setting Definition makes this node its parent. The
 * constraint kind is a plain value outside the walk.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;

internal abstract class ColumnConstraint2 : AstNode
{
    private QualifiedNameExpression? _definition;
    private ConstraintType _constraintType;

    protected ColumnConstraint2(TextRange textRange) : base(textRange) { }

    [Child]
    internal QualifiedNameExpression? Definition
    {
        get => _definition;
        set
        {
            _definition = value;
            value?.SetParentNode(this);
        }
    }

    internal ConstraintType GetConstraintType() => _constraintType;
    internal void SetConstraintType(ConstraintType value) => _constraintType = value;

    /// <summary>
    /// Subclasses inherit this walk of Definition before the base children, so any override needs
    /// to call this one to keep Definition visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Definition != null)
            visitor.Visit(Definition);

        base.AcceptChildren(ref visitor);
    }
}
