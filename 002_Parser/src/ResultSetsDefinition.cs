/*
 * Keeps a result sets definition kind, two optional FullyQualifiedNameNode bodies and a list of
 * JoinNode columns. The setters and the lazily built list attach children to this node. The walk
 * visits FirstBody, then SecondBody, then each non-null column, then the base children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;

/// <summary>Represents a ResultSetsDefinition.</summary>
internal sealed class ResultSetsDefinition : AstNode
{
    private ResultSetsDefinitionType _resultSetsDefinitionType;
    private OwnedList<JoinNode>? _columns;
    private FullyQualifiedNameNode? _firstBody;
    private FullyQualifiedNameNode? _secondBody;

    public ResultSetsDefinition(TextRange textRange) : base(textRange) { }

    internal ResultSetsDefinitionType GetResultSetsDefinitionType() => _resultSetsDefinitionType;
    internal void SetResultSetsDefinitionType(ResultSetsDefinitionType value) => _resultSetsDefinitionType = value;

    [Child]
    internal FullyQualifiedNameNode? FirstBody
    {
        get => _firstBody;
        set
        {
            _firstBody = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal FullyQualifiedNameNode? SecondBody
    {
        get => _secondBody;
        set
        {
            _secondBody = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Reading Columns creates an empty owned list the first time, including when the walk reads
    /// it, so a definition with no columns still ends up holding one.
    /// </summary>
    [Child]
    internal OwnedList<JoinNode> Columns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _columns ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322562932);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstBody != null)
            visitor.Visit(FirstBody);

        if (SecondBody != null)
            visitor.Visit(SecondBody);

        foreach (JoinNode column in Columns)
        {
            if (column != null)
                visitor.Visit(column);
        }

        base.AcceptChildren(ref visitor);
    }
}
