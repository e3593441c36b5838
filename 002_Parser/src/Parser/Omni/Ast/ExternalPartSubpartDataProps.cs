/*
 * Holds an optional default directory string literal and an array of DirectoryLocation entries.
 * Both are linked to this node when initialized. Traversal visits the default directory before the
 * locations, skipping nulls, then the base node's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ExternalPartSubpartDataProps : AstNode
{
    private DirectoryLocation[] _locations;
    private StringLiteral _defaultDirectory;

    public ExternalPartSubpartDataProps(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public StringLiteral? DefaultDirectory
    {
        get => _defaultDirectory;
        init
        {
            _defaultDirectory = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public DirectoryLocation[]? Locations
    {
        get => _locations;
        init
        {
            // A null Locations value is stored and later skipped by AcceptChildren, so a node with
            // only a default directory is handled.
            _locations = value!;
            if (value != null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(ExternalPartSubpartDataProps);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (DefaultDirectory != null) visitor.Visit(DefaultDirectory);

        if (Locations != null)
            foreach (var child in Locations)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
