/*
 * Holds one audit option: its kind, an on-failure kind, a numeric Target and an on/off Value. Only
 * Target and Value are child nodes. They take this clause as their parent when set and are visited
 * in that order before the base children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class AuditOptionClause : AstNode
{
    private AuditOptionType _auditOptionType;
    private AuditOptionOnFailureType _onFailureType;
    private NumericLiteral? _target;
    private OnOffOptionNode? _value;

    public AuditOptionClause(TextRange textRange) : base(textRange) { }

    internal AuditOptionType GetAuditOptionType() => _auditOptionType;
    internal void SetAuditOptionType(AuditOptionType value) => _auditOptionType = value;

    /// <summary>
    /// The on-failure kind is stored apart from the option kind, and nothing in this class checks
    /// that the two fit together.
    /// </summary>
    internal AuditOptionOnFailureType GetOnFailureType() => _onFailureType;
    internal void SetOnFailureType(AuditOptionOnFailureType value) => _onFailureType = value;

    [Child]
    internal NumericLiteral? Target
    {
        get => _target;
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode? Value
    {
        get => _value;
        set
        {
            _value = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322551820);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);

        if (Value != null)
            visitor.Visit(Value);

        base.AcceptChildren(ref visitor);
    }
}
