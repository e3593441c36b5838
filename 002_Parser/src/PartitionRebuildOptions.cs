/*
 * One option of a REBUILD [PARTITION] clause (ALTER TABLE / ALTER INDEX): the option kind, the
 * compression kind of DATA_COMPRESSION, and the value node each option keeps, under the property
 * its parser stores it in.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class PartitionRebuildOptions(TextRange range) : AstNode(range)
{
    private SinglePartitionRebuildOptionType _optionType;
    private DataCompressionType _compressionType;
    private OnOffOptionNode _waitAtLowPriority;
    private AbortAfterWaitStatement _dataCompression;
    private OnOffOptionNode _maxDop;
    private SqlExpression _partitionNumber;
    private AstNode _sortInTempDb;
    private OnOffOptionNode _resumable;

    internal SinglePartitionRebuildOptionType GetSinglePartitionOption() => _optionType;

    internal void SetSinglePartitionOption(SinglePartitionRebuildOptionType value) => _optionType = value;

    internal DataCompressionType GetCompressionType() => _compressionType;

    internal void SetCompressionType(DataCompressionType value) => _compressionType = value;

    /// <summary>The ON/OFF value of SORT_IN_TEMPDB.</summary>
    [Child]
    internal OnOffOptionNode WaitAtLowPriority
    {
        get => _waitAtLowPriority;
        set { _waitAtLowPriority = value; value?.SetParentNode(this); }
    }

    /// <summary>The low-priority wait clause of ONLINE = ON (...).</summary>
    [Child]
    internal AbortAfterWaitStatement DataCompression
    {
        get => _dataCompression;
        set { _dataCompression = value; value?.SetParentNode(this); }
    }

    /// <summary>The ON/OFF value of RESUMABLE.</summary>
    [Child]
    internal OnOffOptionNode MaxDop
    {
        get => _maxDop;
        set { _maxDop = value; value?.SetParentNode(this); }
    }

    /// <summary>The duration expression of MAX_DURATION.</summary>
    [Child]
    internal SqlExpression PartitionNumber
    {
        get => _partitionNumber;
        set { _partitionNumber = value; value?.SetParentNode(this); }
    }

    /// <summary>The value of MAXDOP.</summary>
    [Child]
    internal AstNode SortInTempDb
    {
        get => _sortInTempDb;
        set { _sortInTempDb = value; value?.SetParentNode(this); }
    }

    /// <summary>The ON/OFF value of XML_COMPRESSION.</summary>
    [Child]
    internal OnOffOptionNode Resumable
    {
        get => _resumable;
        set { _resumable = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(PartitionRebuildOptions);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (WaitAtLowPriority != null)
            visitor.Visit(WaitAtLowPriority);
        if (DataCompression != null)
            visitor.Visit(DataCompression);
        if (MaxDop != null)
            visitor.Visit(MaxDop);
        if (PartitionNumber != null)
            visitor.Visit(PartitionNumber);
        if (SortInTempDb != null)
            visitor.Visit(SortInTempDb);
        if (Resumable != null)
            visitor.Visit(Resumable);
        base.AcceptChildren(ref visitor);
    }
}
