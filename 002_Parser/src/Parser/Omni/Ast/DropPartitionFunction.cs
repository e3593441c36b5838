/*
 * Models DROP PARTITION FUNCTION with a list of qualified function names. Assignment parents every
 * non-null name to this statement, and traversal visits them in array order, then the base
 * children. Without initialization the array is null, which AcceptChildren tolerates.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropPartitionFunction : Statement
{
    public DropPartitionFunction(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public FullName[] Names
    {
        get;
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var child in value)
                    child?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => "DROP PARTITION FUNCTION";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Names != null)
        {
            foreach (var child in Names)
            {
                if (child != null) visitor.Visit(child);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
