/*
 * One ELSEIF branch of a Db2 IF statement: its condition and the statements it runs.
 */
using Parser.Base;
using Parser.Db2;

/// <summary>
/// Holds an ELSEIF branch's condition and its statement list, each child parented to this node when
/// assigned; traversal visits the condition before the statements, in list order.
/// </summary>
internal sealed class ConditionalBlockStatement : AstNode
{
    private Parser.Db2.Ast.Expression _condition;
    private OwnedList<Parser.Db2.Ast.Statement> _statements;

    public ConditionalBlockStatement(TextRange range) : base(range)
    {
    }

    [Child]
    internal Parser.Db2.Ast.Expression Condition
    {
        get => _condition;
        set
        {
            _condition = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Reading this creates the list if it is absent, and AcceptChildren reads it through the
    /// property, so visiting a branch allocates an empty list even when no statements were added.
    /// </summary>
    [Child]
    internal OwnedList<Parser.Db2.Ast.Statement> Statements => _statements ??= new OwnedList<Parser.Db2.Ast.Statement>(this);

    public override string NodeName => nameof(ConditionalBlockStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Condition != null)
            visitor.Visit(Condition);
        foreach (var item in Statements)
            if (item != null)
                visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
