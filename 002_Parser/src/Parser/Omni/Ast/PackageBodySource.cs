/*
 * The source of a CREATE PACKAGE BODY: the package name and its declaration section.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class PackageBodySource(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Init-only, so the parent link is made once, when the node is built with an object
    /// initializer.
    /// </summary>
    [Child] public FullName? PackageName { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public DeclareSection? DeclareSection { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(PackageBodySource);

    /// <summary>
    /// The package name is visited before the declaration section; either is skipped when absent.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (PackageName is not null)
            visitor.Visit(PackageName);
        if (DeclareSection is not null)
            visitor.Visit(DeclareSection);

        base.AcceptChildren(ref visitor);
    }
}
