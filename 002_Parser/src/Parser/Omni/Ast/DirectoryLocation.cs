/*
 * Pairs two optional string literals, a location specifier and a directory, each parented to this
 * node on assignment. AcceptChildren visits LocationSpecifier before Directory, skipping nulls,
 * then the base children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DirectoryLocation : AstNode
{
    public DirectoryLocation(TextRange textRange)
        : base(textRange) { }

    [Child]
    public StringLiteral? LocationSpecifier
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Independent of LocationSpecifier; either may be set without the other.
    /// </summary>
    [Child]
    public StringLiteral? Directory
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "DIRECTORY LOCATION";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LocationSpecifier != null) visitor.Visit(LocationSpecifier);
        if (Directory != null) visitor.Visit(Directory);
        base.AcceptChildren(ref visitor);
    }
}
