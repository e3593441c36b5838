/*
 * Represents a routine reference as a tree node. It holds a full routine name and a list of
 * argument expressions. Both are parented to this node when assigned. AcceptChildren visits the
 * name first, then each non-null expression in array order, then calls the base class.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public class RoutineClause(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// <c>executable_procedure.?method_name</c>
    /// </summary>
    [Child]
    public FullName? RoutineName
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// <c>('literal' [, ...])</c>
    /// </summary>
    [Child]
    public Expression[]? Expressions
    {
        get;
        init
        {
            // A null array leaves the property null. Null elements are stored without a parent and
            // skipped during traversal.
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(RoutineClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (RoutineName != null) visitor.Visit(RoutineName);
        if (Expressions is not null)
            foreach (var c in Expressions)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
