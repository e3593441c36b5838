/*
 * Encryption subclause holding an algorithm expression, an IDENTIFIED BY identifier, and NO and
 * SALT flags. Only the algorithm and the identifier are children: they are linked to this node
 * when initialized and visited in that order before the base subclause. The flags are plain values
 * that visitors never see.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class EncryptionSpec : Subclause
{
    private readonly bool _no;
    private readonly bool _salt;
    private Expression _encryptionAlgorithm;
    private Identifier _identifiedBy;

    public EncryptionSpec(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public Expression EncryptionAlgorithm
    {
        get => _encryptionAlgorithm;
        init
        {
            _encryptionAlgorithm = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier IdentifiedBy
    {
        get => _identifiedBy;
        init
        {
            _identifiedBy = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// No and Salt are independent flags. Both default to false when not initialized, and nothing
    /// here checks how they combine.
    /// </summary>
    public bool No
    {
        get => _no;
        init => _no = value;
    }

    public bool Salt
    {
        get => _salt;
        init => _salt = value;
    }

    public override string NodeName => nameof(EncryptionSpec);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (EncryptionAlgorithm != null) visitor.Visit(EncryptionAlgorithm);
        if (IdentifiedBy != null) visitor.Visit(IdentifiedBy);
        base.AcceptChildren(ref visitor);
    }
}
