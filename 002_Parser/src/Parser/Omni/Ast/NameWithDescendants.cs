/*
 * A FullName plus an IncludeDescendantTables flag. Only the name is linked and visited, and the
 * flag is false unless set.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class NameWithDescendants(TextRange textRange) : AstNode(textRange)
{
    [Child] public FullName Name
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public bool IncludeDescendantTables { get; init; }

    public override string NodeName => NodeNameProvider.GetString(-322539582);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
            visitor.Visit(Name);
        base.AcceptChildren(ref visitor);
    }
}
