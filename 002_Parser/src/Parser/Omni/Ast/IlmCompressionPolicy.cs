/*
 * Holds a compression-based ILM policy: an optional function name, an optional time period and the
 * table compression setting. Each part links back to this node when set. AcceptChildren visits
 * function name, time period and compression in that order, skipping absent ones, before the base
 * children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// {COMPRESS} [AFTER n {DAY}]
/// </summary>
public sealed class IlmCompressionPolicy : AstNode
{
    public IlmCompressionPolicy(TextRange textRange)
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
    /// TimePeriod uses the same IlmTimePeriod node type as the in-memory and tiering policies.
    /// </summary>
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

    [Child]
    public TableCompression? TableCompression
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(IlmCompressionPolicy);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FunctionName is not null) visitor.Visit(FunctionName);
        if (TimePeriod is not null) visitor.Visit(TimePeriod);
        if (TableCompression is not null) visitor.Visit(TableCompression);

        base.AcceptChildren(ref visitor);
    }
}
