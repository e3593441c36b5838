/*
 * One ELSE IF branch, made of a condition and a list of statements. The condition and each
 * non-null statement are linked to this clause on initialization. Traversal visits the condition
 * before the statements, then the base node's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ElseIfClause : AstNode
{
    private Expression _condition;
    private Statement[] _statements;

    public ElseIfClause(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public Expression Condition
    {
        get => _condition;
        init
        {
            _condition = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Statement[] Statements
    {
        get => _statements;
        init
        {
            // Statements may be null or contain nulls; both cases are tolerated here and in
            // AcceptChildren.
            _statements = value;
            if (value != null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(ElseIfClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Condition != null)
            visitor.Visit(Condition);
        if (Statements != null)
            foreach (var child in Statements)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
