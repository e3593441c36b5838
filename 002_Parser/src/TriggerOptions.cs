/*
 * Stores a trigger option kind and an optional ExecuteAsClause child, and visits that clause
 * before the base children when walked.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class TriggerOptions : AstNode
{
    private TriggerOptionType _triggerOptionType;
    private ExecuteAsClause? _body;

    public TriggerOptions(TextRange textRange) : base(textRange) { }

    internal TriggerOptionType GetTriggerOptionType() => _triggerOptionType;
    internal void SetTriggerOptionType(TriggerOptionType value) => _triggerOptionType = value;

    [Child]
    internal ExecuteAsClause? Body
    {
        get => _body;
        set
        {
            // Assigning makes this node the clause's parent, while assigning null only empties the
            // slot.
            _body = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322441409);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Body != null)
            visitor.Visit(Body);

        base.AcceptChildren(ref visitor);
    }
}
