/*
 * The source of a CREATE PACKAGE: the package name.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class PackageSource(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Init-only, so the name and its parent link are set once at construction; a null name leaves
    /// the node with no children to visit.
    /// </summary>
    [Child] public FullName? PackageName { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(PackageSource);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (PackageName is not null)
            visitor.Visit(PackageName);

        base.AcceptChildren(ref visitor);
    }
}
