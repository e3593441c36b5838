/*
 * One option of BEGIN DIALOG CONVERSATION (ON CONTRACT, FROM / TO SERVICE, LIFETIME,
 * ENCRYPTION); the option kind is held as its type and the value in the slot it names.
 */
using Parser.Base;
using Parser.TSQL.Base;

/// <summary>
/// Each filled slot is a child, but the option kind is stored outside the tree, so visitors and
/// child walks never see it.
/// </summary>
internal sealed class BeginDialogConversation : AstNode
{
    private SqlExpression _contractName;
    private SqlExpression _targetService;
    private SqlExpression _initiatorService;
    private OnOffOptionNode _lifetime;
    /// <summary>
    /// Holds the enum's default value until SetOptionType runs, and nothing here ties it to which
    /// slot is actually filled.
    /// </summary>
    private BeginDialogConversationOptionType _optionType;

    public BeginDialogConversation(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SqlExpression ContractName
    {
        get => _contractName;
        // Assigning a node also makes this node its parent, while assigning null just empties the
        // slot.
        set { _contractName = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression TargetService
    {
        get => _targetService;
        set { _targetService = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression InitiatorService
    {
        get => _initiatorService;
        set { _initiatorService = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OnOffOptionNode Lifetime
    {
        get => _lifetime;
        set { _lifetime = value; value?.SetParentNode(this); }
    }

    internal BeginDialogConversationOptionType GetOptionType() => _optionType;

    internal void SetOptionType(BeginDialogConversationOptionType value) => _optionType = value;

    public override string NodeName => nameof(BeginDialogConversation);

    /// <summary>
    /// Visits every filled slot in declaration order, whatever the option kind, then lets the base
    /// class add its own children. Empty slots are skipped rather than passed to the visitor as
    /// null.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ContractName != null) visitor.Visit(ContractName);
        if (TargetService != null) visitor.Visit(TargetService);
        if (InitiatorService != null) visitor.Visit(InitiatorService);
        if (Lifetime != null) visitor.Visit(Lifetime);
        base.AcceptChildren(ref visitor);
    }
}
