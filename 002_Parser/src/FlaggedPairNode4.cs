/*
 * Holds an optional expression and an optional simple name as children, plus two independent
 * booleans that are plain state and never visited. Setters make this node the parent of each
 * child. AcceptChildren visits the expression before the name, then the base children.
 */
using Parser.TSQL.Base.Ast;
using Parser.Base;

internal sealed class FlaggedPairNode4(TextRange range) : AstNode(range)
{
    private bool firstFlag;
    private bool secondFlag;
    private SqlExpression left;
    private SimpleName right;

    [Child]
    internal SqlExpression Left {
        get {
            return left;
        }
        set {
            left = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Right {
        get {
            return right;
        }
        set {
            right = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The two flags are separate fields, so setting one never changes the other.
    /// </summary>
    internal bool GetFirstFlag()
    {
        return firstFlag;
    }

    internal void SetFirstFlag(bool value)
    {
        firstFlag = value;
    }

    internal bool GetSecondFlag()
    {
        return secondFlag;
    }

    internal void SetSecondFlag(bool value)
    {
        secondFlag = value;
    }
    
    public override string NodeName => StringResolver.GetString(-322559275);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left is not null) {
            visitor.Visit(Left);
        }

        if (Right is not null) {
            visitor.Visit(Right);
        }
        base.AcceptChildren(ref visitor);
    }
}
