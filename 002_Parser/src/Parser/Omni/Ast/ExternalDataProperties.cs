/*
 * Describes external data through a Directory1 identifier, an opaque format spec, a subquery, an
 * array of Directory2 identifiers and an array of location expressions. Every child is linked to
 * this node when initialized. Traversal visits the three single children first and the two arrays
 * after them, skipping null entries.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ExternalDataProperties : AstNode
{
    /// <summary>
    /// Directory1 and Directory2 are separate children, one identifier and an array of identifiers;
    /// nothing here relates the two.
    /// </summary>
    private Identifier _directory1;
    private Identifier[] _directory2;
    private Expression[] _locationSpecific;
    private OpaqueFormatSpec _opaqueFormat;
    private Subquery _subquery;

    public ExternalDataProperties(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public Identifier? Directory1
    {
        get => _directory1;
        init
        {
            _directory1 = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public OpaqueFormatSpec? OpaqueFormat
    {
        get => _opaqueFormat;
        init
        {
            _opaqueFormat = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Subquery? Subquery
    {
        get => _subquery;
        init
        {
            _subquery = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Directory2 and LocationSpecific may be null or hold nulls; both cases are skipped when
    /// linking and when visiting.
    /// </summary>
    [Child]
    public Identifier[]? Directory2
    {
        get => _directory2;
        init
        {
            _directory2 = value;
            if (value != null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    [Child]
    public Expression[]? LocationSpecific
    {
        get => _locationSpecific;
        init
        {
            _locationSpecific = value;
            if (value != null)
                foreach (var item in value)
                    item?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(ExternalDataProperties);

    /// <summary>
    /// Visiting order is Directory1, OpaqueFormat, Subquery, each Directory2 entry, each
    /// LocationSpecific entry, then the base node's children. Changing this order changes what
    /// order-sensitive visitors see.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Directory1 != null) visitor.Visit(Directory1);
        if (OpaqueFormat != null) visitor.Visit(OpaqueFormat);
        if (Subquery != null) visitor.Visit(Subquery);

        if (Directory2 != null)
            foreach (var child in Directory2)
                if (child != null)
                    visitor.Visit(child);

        if (LocationSpecific != null)
            foreach (var child in LocationSpecific)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
