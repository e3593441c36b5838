/*
 * Holds a tiering ILM policy: an optional function name, the target tablespace name and an
 * optional time period. Each part links back to this node when set. AcceptChildren visits function
 * name, tablespace and time period in that order, skipping absent ones, before the base children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// TIER TO &lt;tablespace&gt; [AFTER n {DAY}]
/// </summary>
public sealed class IlmTieringPolicy : AstNode
{
    public IlmTieringPolicy(TextRange textRange)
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

    /// <summary>
    /// The tablespace is an Identifier, so binding info can be attached to it later.
    /// </summary>
    [Child]
    public Identifier? TablespaceName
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

    public override string NodeName => nameof(IlmTieringPolicy);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FunctionName is not null) visitor.Visit(FunctionName);
        if (TablespaceName is not null) visitor.Visit(TablespaceName);
        if (TimePeriod is not null) visitor.Visit(TimePeriod);

        base.AcceptChildren(ref visitor);
    }
}
