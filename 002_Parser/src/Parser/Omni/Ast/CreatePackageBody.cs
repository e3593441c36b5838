/*
 * Represents a CREATE PACKAGE BODY statement built around one PackageBodySource child. It exposes
 * that child through ICreatePackageBody as a declared name, a fixed PackageBody object type and
 * the statement itself.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Meta;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>CREATE PACKAGE BODY</c> statement.
/// </summary>
/// <remarks><a href="https://docs.oracle.com/database/121/LNPLS/create_package_body.htm#LNPLS01342">See Oracle Documentation</a></remarks>
public sealed class CreatePackageBody(TextRange textRange) : Statement(textRange), ICreatePackageBody
{
    [Child]
    public PackageBodySource? PackageBodySource
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Reading returns base.Scope unchanged, while assigning routes the value through AttachScope
    /// rather than a plain store.
    /// </summary>
    public new Parser.Base.Binding.Scope? Scope
    {
        get => base.Scope;
        set => AttachScope(value);
    }

    public Statement AsOmniStatement() => this;

    /// <summary>
    /// Throws NullReferenceException if PackageBodySource is null, so callers need a node whose
    /// body source has been set.
    /// </summary>
    public IFullName DeclaredName => PackageBodySource!.PackageName;

    public MetadataObjectType ObjectType => MetadataObjectType.PackageBody;

    public override string NodeName => nameof(CreatePackageBody);

    public override void AcceptChildren<TVisitor>(scoped ref TVisitor visitor)
    {
        if (PackageBodySource != null)
        {
            visitor.Visit(PackageBodySource);
        }

        base.AcceptChildren(ref visitor);
    }
}
