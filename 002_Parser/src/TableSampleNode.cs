/*
 * The owner node of a named object reference (NamedObjectReference.Owner); as a TABLESAMPLE
 * clause, the sample size (SizeNode), its unit (SampleType, Percent unless ROWS), whether SYSTEM
 * was written (IsRepeatable) and the REPEATABLE seed (SeedNode).
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class TableSampleNode : AstNode
{
    private SqlExpression _sizeNode;
    private SqlExpression _seedNode;
    private TableSampleType _sampleType;
    private bool _isRepeatable;

    public TableSampleNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SqlExpression SizeNode
    {
        get => _sizeNode;
        set { _sizeNode = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression SeedNode
    {
        get => _seedNode;
        set { _seedNode = value; value?.SetParentNode(this); }
    }

    internal TableSampleType GetSampleType() => _sampleType;

    internal void SetSampleType(TableSampleType value) => _sampleType = value;

    internal bool GetIsRepeatable() => _isRepeatable;

    internal void SetIsRepeatable(bool value) => _isRepeatable = value;

    public override string NodeName => nameof(TableSampleNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (SizeNode != null) visitor.Visit(SizeNode);
        if (SeedNode != null) visitor.Visit(SeedNode);
        base.AcceptChildren(ref visitor);
    }
}
