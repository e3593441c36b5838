/*
 * Teradata statement node holding a condition identifier, an expression, an else identifier and a
 * list of nested statements. Each single child is parented to this node when set, and the list is
 * created on first access with this node as its owner. AcceptChildren visits condition, expression
 * and else identifier, then the nested statements in list order skipping null entries, and finally
 * the base statement's children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

#pragma warning disable CS1591

internal sealed class ConditionalStatement6 : Parser.Teradata.Ast.Statement
{
    private OwnedList<Parser.Teradata.Ast.Statement> stmts;
    private IdentifierNode _condition;
    private Parser.Teradata.Ast.Expression _expression;
    private IdentifierNode _else;

    public ConditionalStatement6(TextRange range)
        : base(range)
    {
    }

    [Child]
    internal IdentifierNode Condition
    {
        get => this._condition;
        set
        {
            this._condition = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Parser.Teradata.Ast.Expression Expression
    {
        get => this._expression;
        set
        {
            this._expression = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierNode ElseBranch
    {
        get => this._else;
        set
        {
            this._else = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<Parser.Teradata.Ast.Statement> Statements
    {
        // Created lazily with this node as owner, so Statements is never null and the first read,
        // even from AcceptChildren, allocates an empty list.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this.stmts ??= new OwnedList<Parser.Teradata.Ast.Statement>(this);
    }

    public override string NodeName => StringResolver.GetString(-322518298);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Condition != null)
        {
            visitor.Visit(this.Condition);
        }
        if (this.Expression != null)
        {
            visitor.Visit(this.Expression);
        }
        if (this.ElseBranch != null)
        {
            visitor.Visit(this.ElseBranch);
        }
        if (this.Statements != null)
        {
            foreach (var item0 in this.Statements)
            {
                if (item0 != null)
                {
                    visitor.Visit(item0);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
#pragma warning restore CS1591
