/*
 * Represents a CREATE PACKAGE statement whose content lives in a single PackageSource child. It
 * exposes that child through ICreatePackage as a declared name, a fixed Package object type and
 * the statement itself.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Meta;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>CREATE PACKAGE</c> statement.
/// </summary>
/// <remarks><a href="https://docs.oracle.com/database/121/LNPLS/create_package.htm#LNPLS01403">See Oracle Documentation</a></remarks>
public sealed class CreatePackage(TextRange textRange) : Statement(textRange), ICreatePackage
{
    [Child]
    public PackageSource? PackageSource
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Hides the base Scope. Reads return base.Scope, while writes go through AttachScope instead
    /// of being stored directly.
    /// </summary>
    public new Parser.Base.Binding.Scope? Scope
    {
        get => base.Scope;
        set => AttachScope(value);
    }

    public Statement AsOmniStatement() => this;

    /// <summary>
    /// The null-forgiving access throws NullReferenceException when PackageSource was never set.
    /// Read this property only on a node whose source has been assigned.
    /// </summary>
    public IFullName DeclaredName => PackageSource!.PackageName;

    public MetadataObjectType ObjectType => MetadataObjectType.Package;

    public override string NodeName => nameof(CreatePackage);

    public override void AcceptChildren<TVisitor>(scoped ref TVisitor visitor)
    {
        if (PackageSource != null)
        {
            visitor.Visit(PackageSource);
        }

        base.AcceptChildren(ref visitor);
    }
}
