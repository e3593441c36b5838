/*
 * A DB2 LIKE predicate node: the tested expression, the pattern, an optional string-literal escape
 * and a NOT flag. It converts in both directions with the Omni model. It is built from an Omni
 * LikeExpression and produces one back through AsOmniExpression, so it can stand wherever a DB2
 * expression is converted.
 */
using System;
using Parser.Base;
using Expression = Parser.Db2.Ast.Expression;

internal sealed class LikeExpression2 : Expression
{

    private bool _not;
    private Expression _expression = null!;
    private Expression _pattern = null!;
    private StringLiteralNode? _escape;

    /// <summary>
    /// Chains to the range constructor first so the node carries the Omni range. It then fills the
    /// children through their setters so each converted child gets this node as parent.
    /// </summary>
    internal LikeExpression2(Parser.Omni.Ast.LikeExpression omni) : this(omni.TextRange)
    {
        // This node has no case-insensitive form, so such input is rejected instead of losing the
        // flag.
        if (omni.CaseInsensitive)
            throw new NotImplementedException("Cannot handle case insensitive like expression.");

        Expression2 = Expression.FromOmniExpression(omni.Expression);
        SetNot(omni.Not);
        Pattern = Expression.FromOmniExpression(omni.Pattern);

        // Only a string-literal escape is converted; any other escape expression leaves Escape
        // null.
        if(omni.Escape is Parser.Omni.Ast.StringLiteral sl)
        {
            Escape = StringLiteralNode.FromOmniStringLiteral(sl);
        }
    }


    public LikeExpression2(TextRange range) : base(range) { }


    /// <summary>
    /// A null escape maps to a null Omni escape, and the case-insensitive flag is not set here.
    /// </summary>
    internal Parser.Omni.Ast.LikeExpression ToOmniLikeExpression()
    {
        return new Parser.Omni.Ast.LikeExpression(TextRange)
        {
            Expression = Expression2.AsOmniExpression(),
            Pattern = Pattern.AsOmniExpression(),
            Not = IsNot(),
            Escape = Escape?.AsOmniExpression(),
        };
    }

    public override Parser.Omni.Ast.Expression AsOmniExpression()
    {
        return ToOmniLikeExpression();
    }

    internal bool IsNot()
    {
        return _not;
    }

    internal void SetNot(bool not)
    {
        _not = not;
    }

    [Parser.Base.Child]
    internal Expression Expression2
    {
        get { return _expression; }
        set
        {
            _expression = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Expression Pattern
    {
        get { return _pattern; }
        set
        {
            _pattern = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal StringLiteralNode? Escape
    {
        get { return _escape; }
        set
        {
            _escape = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322516655);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression2 != null)
            visitor.Visit(Expression2);

        if (Pattern != null)
            visitor.Visit(Pattern);

        if (Escape != null)
            visitor.Visit(Escape);

        base.AcceptChildren(ref visitor);
    }

}
