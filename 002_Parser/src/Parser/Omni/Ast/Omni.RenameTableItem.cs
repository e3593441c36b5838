/*
 * One rename pair with an old and a new full name. Both are parented to this node and always
 * visited old name first, then new name, each only when present.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>old_name TO new_name</c>
/// </summary>
public sealed class RenameTableItem(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public FullName? OldName
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public FullName? NewName
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(RenameTableItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (OldName != null) visitor.Visit(OldName);
        if (NewName != null) visitor.Visit(NewName);

        base.AcceptChildren(ref visitor);
    }
}
