/*
 * One option of an ADD SENSITIVITY CLASSIFICATION statement: the option kind, the rank kind for
 * RANK = NONE/LOW/MEDIUM/HIGH/CRITICAL, and the value expression that the parsers store in the
 * child the option names (ParseSensitivityOption in AlterStatementParser.SelectList.cs and .bea.cs).
 */
using Parser.Base;
using Parser.TSQL.Base;

/// <summary>
/// Holds four optional expression slots and two enum fields. Each slot's setter stores the value
/// and, when it is not null, makes this node its parent, so an upward walk from the expression
/// reaches here. The option kind and the rank kind are read and written only through their Get and
/// Set methods, and the walk never visits them. The walk hands each set slot to the visitor in the
/// order Label, InformationTypeId, Rank, InformationType, and then runs the base walk.
/// </summary>
internal sealed class SensitivityLabelNode : AstNode
{
    private SensitivityOptionType _sensitivityOptionType;
    /// <summary>
    /// Reads as the enum's default value until SetSensitivityRankType is called, and nothing here
    /// keeps it in step with the Rank child.
    /// </summary>
    private SensitivityOptionRankType _sensitivityRankType;
    private SqlExpression _label;
    private SqlExpression _informationTypeId;
    private SqlExpression _rank;
    private SqlExpression _informationType;

    public SensitivityLabelNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SqlExpression Label
    {
        get => _label;
        set { _label = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression InformationTypeId
    {
        get => _informationTypeId;
        set { _informationTypeId = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression Rank
    {
        get => _rank;
        set { _rank = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression InformationType
    {
        get => _informationType;
        set { _informationType = value; value?.SetParentNode(this); }
    }

    internal SensitivityOptionType GetSensitivityOptionType() => _sensitivityOptionType;

    internal void SetSensitivityOptionType(SensitivityOptionType value) => _sensitivityOptionType = value;

    internal SensitivityOptionRankType GetSensitivityRankType() => _sensitivityRankType;

    internal void SetSensitivityRankType(SensitivityOptionRankType value) => _sensitivityRankType = value;

    public override string NodeName => nameof(SensitivityLabelNode);

    /// <summary>
    /// Null slots are skipped, so an option that sets only one child gets a single visit before the
    /// base walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Label != null)
            visitor.Visit(Label);
        if (InformationTypeId != null)
            visitor.Visit(InformationTypeId);
        if (Rank != null)
            visitor.Visit(Rank);
        if (InformationType != null)
            visitor.Visit(InformationType);
        base.AcceptChildren(ref visitor);
    }
}
