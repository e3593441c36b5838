/*
 * Represents a TRY block paired with its CATCH block, each a list of statements. Every non-null
 * statement in either list is parented to this node on init. AcceptChildren visits all TRY
 * statements before any CATCH statement, then the base class's children. For example,
 * TryStatements [a, null, b] and CatchStatements [c] are visited as a, b, c.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class BeginTryCatch : Statement
{
    public BeginTryCatch(
        TextRange textRange) : base(textRange)
    {
    }

    [Child] public Statement[] TryStatements
    {
        get;
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var i in value)
                {
                    i?.SetParentNode(this);
                }
            }
        }
    }

    [Child] public Statement[] CatchStatements
    {
        get;
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var i in value)
                {
                    i?.SetParentNode(this);
                }
            }
        }
    }

    public override string NodeName => nameof(BeginTryCatch);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TryStatements != null)
        {
            foreach (var c in TryStatements)
            {
                if (c != null)
                {
                    visitor.Visit(c);
                }
            }
        }

        if (CatchStatements != null)
        {
            foreach (var c in CatchStatements)
            {
                if (c != null)
                {
                    visitor.Visit(c);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
