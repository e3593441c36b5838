/*
 * Represents dropping one or more sequences, with the IF EXISTS, CASCADE and RESTRICT flags fixed
 * at construction. Names can come through the constructor or through the Names initializer.
 * Visitors see each non-null name in array order, then whatever the base statement yields.
 */
using System.Collections.Generic;
using System.Linq;
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropSequence : Statement
{
    private readonly bool _cascade;
    private readonly bool _ifExists;
    private readonly bool _restrict;
    private FullName[] _names;

    public DropSequence(IEnumerable<FullName> names, bool ifExists, bool cascade, bool restrict,
        TextRange textRange) : base(textRange)
    {
        // ToArray copies the caller's sequence, so later changes to that collection do not reach
        // this node, and a null collection makes ToArray throw. Names stored here are linked to
        // this node as their parent, as are names set through the Names initializer.
        Names = names.ToArray();
        _ifExists = ifExists;
        _cascade = cascade;
        _restrict = restrict;
    }

    [Child]
    public FullName[]? Names
    {
        get => _names;
        init
        {
            // The null-forgiving assignment lets a null array be stored; AcceptChildren checks for
            // null before iterating.
            _names = value!;
            if (value != null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    public bool IfExists => _ifExists;

    public bool Cascade => _cascade;

    public bool Restrict => _restrict;

    public override string NodeName => nameof(DropSequence);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Names != null)
            foreach (var child in Names)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
