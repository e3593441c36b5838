/*
 * A Teradata statement node with two identifier children, a list of nested statements and one
 * boolean. The identifiers are re-parented by their setters. The list is created on first read
 * with this node as owner, so callers add statements to it directly. Visitors see Left, Right,
 * then each non-null nested statement in list order, then the base children; the boolean is not
 * visited.
 */
using Parser.Base;
using Parser.Teradata.Ast;

internal sealed class TwoPartStatement(TextRange range) : Statement(range)
{
    private bool flag;
    private OwnedList<Statement> statements;
    private IdentifierNode left;
    private IdentifierNode right;

    [Child]
    internal IdentifierNode Left {
        get {
            return left;
        }
        set {
            left = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierNode Right {
        get {
            return right;
        }
        set {
            right = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<Statement> Statements {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get {
            return statements ?? (statements = new OwnedList<Statement>(this));
        }
    }

    internal bool GetFlag()
    {
        return flag;
    }

    internal void SetFlag(bool value)
    {
        flag = value;
    }

    public override string NodeName => StringResolver.GetString(-322511164);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left is not null) {
            visitor.Visit(Left);
        }

        if (Right is not null) {
            visitor.Visit(Right);
        }

        if (Statements is not null) {
            foreach (var statementx in Statements) {
                if (statementx is not null) {
                    visitor.Visit(statementx);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
