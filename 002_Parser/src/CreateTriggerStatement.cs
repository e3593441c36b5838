/*
 * Represents a T-SQL CREATE TRIGGER statement and exposes it through the trigger, declaration and
 * statement interfaces. The trigger kind, target type and the disabled, instead-of and after flags
 * are plain values set from outside. The name, table, condition, target and owner are reparented
 * child nodes. Body statements, options and events are lazily created owned lists. AcceptChildren
 * visits the single children first, then the body, options and events lists, and finally the base
 * class's children.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed class CreateTriggerStatement : Statement, ICreateTrigger, IObjectDeclaration, IStatement, AlterableStatement, IMarkable
{
    private bool IsDisabled;
    private TriggerType Type;
    private TriggerOnType OnType;
    /// <summary>
    /// Kept apart from IsAfter. This class does not check the two flags against each other, so
    /// both, either or neither may be set.
    /// </summary>
    private bool IsInsteadOf;
    private bool IsAfter;

    public CreateTriggerStatement(TextRange location) : base(location) {}

    public bool GetIsDisabled() => IsDisabled;
    public void SetIsDisabled(bool val) => IsDisabled = val;

    internal TriggerType GetTriggerType() => Type;
    internal void SetTriggerType(TriggerType val) => Type = val;

    internal TriggerOnType GetTriggerOnType() => OnType;
    internal void SetTriggerOnType(TriggerOnType val) => OnType = val;

    internal bool GetIsInsteadOf() => IsInsteadOf;
    internal void SetIsInsteadOf(bool val) => IsInsteadOf = val;

    internal bool GetIsAfter() => IsAfter;
    internal void SetIsAfter(bool val) => IsAfter = val;

    [Child]
    internal FullyQualifiedNameNode? Name { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal SimpleName? Table { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal SimpleName? Condition { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal SimpleName? Target { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    internal FullyQualifiedNameNode? Owner { get; set { field = value; value?.SetParentNode(this); } }

    [Child]
    public OwnedList<Statement> BodyStatements => field ?? (field = new(this));

    [Child]
    internal OwnedList<TriggerOptions> Options => field ?? (field = new(this));

    [Child]
    internal OwnedList<TriggerEvent2> Attributes => field ?? (field = new(this));

    /// <summary>
    /// Declaration lookups see the name node directly, so this is null until Name is assigned.
    /// </summary>
    public IFullName DeclaredName => Name;

    /// <summary>
    /// Always reports the trigger metadata kind, whatever the flags hold.
    /// </summary>
    public Meta.MetadataObjectType ObjectType => Meta.MetadataObjectType.Trigger;

    public override string NodeName => StringResolver.GetString(-322514734);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Name != null) visitor.Visit(Name);
        if(Table != null) visitor.Visit(Table);
        if(Condition != null) visitor.Visit(Condition);
        if(Target != null) visitor.Visit(Target);
        if(Owner != null) visitor.Visit(Owner);
        if(BodyStatements != null) foreach(var child in BodyStatements)
        {
            if(child != null) visitor.Visit(child);
        }

        if(Options != null) foreach(var child in Options)
        {
            if(child != null) visitor.Visit(child);
        }

        if(Attributes != null) foreach(var child in Attributes)
        {
            if(child != null) visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
}
