/*
 * Holds an in-memory ILM policy: an optional function name, an optional time period, in-memory
 * attributes and a memcompress setting. Each is linked back to this node on init. AcceptChildren
 * visits them in that order, skipping nulls, then the base children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// {INMEMORY} [AFTER n {DAY}], where we can replace INMEMORY with NO INMEMORY in each combination of INMEMORY attributes and memcompress clause.
/// </summary>
public sealed class IlmInMemoryPolicy : AstNode
{
    public IlmInMemoryPolicy(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public FullName? FunctionName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public IlmTimePeriod? TimePeriod
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Attributes and memcompress are independent children: either, both or neither may be set, and
    /// traversal visits only those present.
    /// </summary>
    [Child]
    public InMemoryAttributes? InMemoryAttributes
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public InMemoryMemcompress? InMemoryMemcompress
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(IlmInMemoryPolicy);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FunctionName is not null) visitor.Visit(FunctionName);
        if (TimePeriod is not null) visitor.Visit(TimePeriod);
        if (InMemoryAttributes is not null) visitor.Visit(InMemoryAttributes);
        if (InMemoryMemcompress is not null) visitor.Visit(InMemoryMemcompress);

        base.AcceptChildren(ref visitor);
    }
}
