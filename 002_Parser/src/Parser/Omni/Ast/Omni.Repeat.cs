/*
 * Statement node for a REPEAT loop. It holds an optional begin label, the UNTIL condition, the
 * loop body statements and an optional end label. All children are parented on assignment. The
 * traversal order does not follow the source text: both labels and the condition are visited
 * before the body. The two labels are stored independently, and this class does not compare them.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>[label:] REPEAT statements UNTIL condition END REPEAT [label]</c>
/// </summary>
public sealed class Repeat(TextRange textRange) : Statement(textRange)
{
    [Child]
    public Identifier? BeginLabel
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public Expression? UntilCondition
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// Body statements in source order. Null entries get no parent and are skipped.
    /// </summary>
    [Child]
    public Statement[]? Statements
    {
        get;
        init
        {
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier? EndLabel
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(Repeat);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Order is begin label, condition, end label, then the body. For REPEAT s1; s2 UNTIL c END
        // REPEAT L, a visitor sees c, L, s1, s2.
        if (BeginLabel != null) visitor.Visit(BeginLabel);
        if (UntilCondition != null) visitor.Visit(UntilCondition);
        if (EndLabel != null) visitor.Visit(EndLabel);
        if (Statements is not null)
            foreach (var c in Statements)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
