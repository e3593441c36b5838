/*
 * Subclause for how an XML type is stored. It holds an optional LOB segment name and LOB storage
 * parameters as children, plus Type, AsType and File kept as plain values.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlTypeStorage : Subclause
{
    public XmlTypeStorage(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Identifier? LobSegName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public LobStorageParameters? LobStorageParameters
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// These three values are never visited. A visitor sees only LobSegName and
    /// LobStorageParameters and must read the rest from the node.
    /// </summary>
    public XmlTypeStorageType Type { get; init; }

    public XmlTypeStorageAsType AsType { get; init; }

    public XmlTypeStorageFile File { get; init; }
    
    public override string NodeName => nameof(XmlTypeStorage);

    /// <summary>
    /// LobSegName is visited before LobStorageParameters. With neither set, only the base class's
    /// children are visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LobSegName is not null)
        {
            visitor.Visit(LobSegName);
        }

        if (LobStorageParameters is not null)
        {
            visitor.Visit(LobStorageParameters);
        }

        base.AcceptChildren(ref visitor);
    }
}
