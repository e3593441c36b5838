/*
 * Pairs an optional condition expression with a list of statements, and both become children of
 * this block. The walk visits the condition first and then each non-null statement in list order,
 * so a visitor sees the test before the body.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Db2.Ast;

internal sealed class ConditionalBlock2 : AstNode
{
    private OwnedList<Statement>? _statements;
    private Expression? _condition;

    public ConditionalBlock2(TextRange textRange) : base(textRange) { }

    [Child]
    internal Expression? Condition
    {
        get => _condition;
        set
        {
            _condition = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The list is created on first read with this block as its owner, so adding statements needs
    /// no setup.
    /// </summary>
    [Child]
    internal OwnedList<Statement> Statements
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _statements ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322514299);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Condition != null)
            visitor.Visit(Condition);

        foreach (Statement statement in Statements)
        {
            if (statement != null)
                visitor.Visit(statement);
        }

        base.AcceptChildren(ref visitor);
    }
}
