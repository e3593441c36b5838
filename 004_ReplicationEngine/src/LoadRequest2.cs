/// <summary>
/// Describes one table load. Eight required init-only members fix the source, target, writer,
/// connection, columns, options, mappings and incremental mode. Settable fields tune the last run
/// time, engine, storage temperature, retries, sampling, parallelism, partitions and verification.
/// ToString, Equals and GetHashCode all cover the same eighteen values plus RecordType, and Clone
/// makes a member-wise copy through the copy constructor. Because equality includes the mutable
/// fields, changing one after the request is stored as a dictionary key or set member changes its
/// hash.
/// </summary>
public sealed class LoadRequest2 : IEquatable<LoadRequest2?>
{
    private System.DateTime _lastRunTime;
    private Meta.EngineType _engineType;
    private Meta.FileStorage.StorageTemperature _storageTemperature;
    private int _retryCount;
    private double _sampleRate;
    private bool _isParallel;
    /// <summary>
    /// Starts as an empty array from the public constructor, so GetPartitionIds returns a non-null
    /// array unless null is set explicitly.
    /// </summary>
    private int[] _partitionIds;
    private bool _isVerified;

    public required Meta.QualifiedName SourceName
    {
        get;
        init;
    }

    public required Meta.QualifiedName TargetName
    {
        get;
        init;
    }

    public required Meta.DirectTableWriterInfo WriterInfo
    {
        get;
        init;
    }

    public required Meta.ConnInfo Connection
    {
        get;
        init;
    }

    /// <summary>
    /// Compared and hashed by reference, not by contents. Two requests with separate arrays holding
    /// the same names are unequal.
    /// </summary>
    public required string[] ColumnNames
    {
        get;
        init;
    }

    public required TransferStatistics Options
    {
        get;
        init;
    }

    public required Meta.Loader.LoaderColumnMappingSet ColumnMappings
    {
        get;
        init;
    }

    public required bool IsIncremental
    {
        get;
        init;
    }

    public System.DateTime GetLastRunTime()
    {
        return _lastRunTime;
    }

    public void SetLastRunTime(System.DateTime value)
    {
        _lastRunTime = value;
    }

    public Meta.EngineType GetEngineType()
    {
        return _engineType;
    }

    public void SetEngineType(Meta.EngineType value)
    {
        _engineType = value;
    }

    public Meta.FileStorage.StorageTemperature GetStorageTemperature()
    {
        return _storageTemperature;
    }

    public void SetStorageTemperature(Meta.FileStorage.StorageTemperature value)
    {
        _storageTemperature = value;
    }

    public int GetRetryCount()
    {
        return _retryCount;
    }

    public void SetRetryCount(int value)
    {
        _retryCount = value;
    }

    /// <summary>
    /// Init-only like the required members but optional, so it stays null when not given.
    /// </summary>
    public string? Notes
    {
        get;
        init;
    }

    public double GetSampleRate()
    {
        return _sampleRate;
    }

    public void SetSampleRate(double value)
    {
        _sampleRate = value;
    }

    public bool IsParallel()
    {
        return _isParallel;
    }

    public void SetParallel(bool value)
    {
        _isParallel = value;
    }

    public int[] GetPartitionIds()
    {
        return _partitionIds;
    }

    public void SetPartitionIds(int[] value)
    {
        _partitionIds = value;
    }

    public bool IsVerified()
    {
        return _isVerified;
    }

    public void SetVerified(bool value)
    {
        _isVerified = value;
    }

    /// <summary>
    /// Has a public setter, unlike the other auto-properties, so it can change after construction
    /// and with it the request's equality and hash.
    /// </summary>
    public string? OutputLabel
    {
        get;
        set;
    }

    /// <summary>
    /// Feeds the type check in Equals and the seed of GetHashCode.
    /// </summary>
    protected System.Type RecordType()
    {
        return typeof(LoadRequest2);
    }

    public override string ToString()
    {
        // Uses the same layout as the other records: prefix, opening piece, fields, a space and a
        // closing brace.
        System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder(ResourceStrings.GetString(-1948835930));
        stringBuilder.Append(ResourceStrings.GetString(-1948799053));
        if (AppendFields(stringBuilder))
        {
            stringBuilder.Append(' ');
        }
        stringBuilder.Append('}');
        return stringBuilder.ToString();
    }

    protected bool AppendFields(System.Text.StringBuilder stringBuilder)
    {
        // Throws instead of overflowing the stack if member ToString calls nest too deeply.
        System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        stringBuilder.Append(ResourceStrings.GetString(-1948842286));
        // Each object member goes through Append(object), which writes its ToString result, or
        // nothing when the member is null.
        stringBuilder.Append((object?)SourceName);
        stringBuilder.Append(ResourceStrings.GetString(-1948842641));
        stringBuilder.Append((object?)TargetName);
        stringBuilder.Append(ResourceStrings.GetString(-1948836032));
        stringBuilder.Append((object?)WriterInfo);
        stringBuilder.Append(ResourceStrings.GetString(-1948842590));
        stringBuilder.Append((object?)Connection);
        stringBuilder.Append(ResourceStrings.GetString(-1948835986));
        // Append(object) on an array writes the array's type name rather than the names it holds.
        // The partition ids below print the same way.
        stringBuilder.Append((object?)ColumnNames);
        stringBuilder.Append(ResourceStrings.GetString(-1948842245));
        stringBuilder.Append((object?)Options);
        stringBuilder.Append(ResourceStrings.GetString(-1948837608));
        stringBuilder.Append((object?)ColumnMappings);
        stringBuilder.Append(ResourceStrings.GetString(-1948781779));
        stringBuilder.Append(IsIncremental.ToString());
        stringBuilder.Append(ResourceStrings.GetString(-1948836083));
        // Formatted with the current culture, so this text can differ between machines.
        stringBuilder.Append(GetLastRunTime().ToString());
        stringBuilder.Append(ResourceStrings.GetString(-1948836043));
        stringBuilder.Append(GetEngineType().ToString());
        stringBuilder.Append(ResourceStrings.GetString(-1948792166));
        stringBuilder.Append(GetStorageTemperature().ToString());
        stringBuilder.Append(ResourceStrings.GetString(-1948836645));
        stringBuilder.Append(GetRetryCount().ToString());
        stringBuilder.Append(ResourceStrings.GetString(-1948837467));
        stringBuilder.Append((object?)Notes);
        stringBuilder.Append(ResourceStrings.GetString(-1948836609));
        stringBuilder.Append(GetSampleRate().ToString());
        stringBuilder.Append(ResourceStrings.GetString(-1948836705));
        stringBuilder.Append(IsParallel().ToString());
        stringBuilder.Append(ResourceStrings.GetString(-1948836733));
        stringBuilder.Append((object?)GetPartitionIds());
        stringBuilder.Append(ResourceStrings.GetString(-1948836703));
        stringBuilder.Append(IsVerified().ToString());
        stringBuilder.Append(ResourceStrings.GetString(-1948836800));
        stringBuilder.Append((object?)OutputLabel);
        return true;
    }

    public static bool operator !=(LoadRequest2? left, LoadRequest2? right)
    {
        return !(left == right);
    }

    public static bool operator ==(LoadRequest2? left, LoadRequest2? right)
    {
        // Two nulls or the same reference are equal. A null left operand with a non-null right one
        // gives false.
        return (object?)left == right || ((object?)left != null && left.Equals(right));
    }

    public override int GetHashCode()
    {
        // Uses the same multiply-add scheme as the other records, one step per field in Equals
        // order. Arrays hash by identity, so two arrays with equal contents usually hash
        // differently. Unset strings hash as 0.
        return (((((((((((((((((System.Collections.Generic.EqualityComparer<System.Type?>.Default.GetHashCode(RecordType()) * -1521134295 + System.Collections.Generic.EqualityComparer<Meta.QualifiedName>.Default.GetHashCode(SourceName)) * -1521134295 + System.Collections.Generic.EqualityComparer<Meta.QualifiedName>.Default.GetHashCode(TargetName)) * -1521134295 + System.Collections.Generic.EqualityComparer<Meta.DirectTableWriterInfo>.Default.GetHashCode(WriterInfo)) * -1521134295 + System.Collections.Generic.EqualityComparer<Meta.ConnInfo>.Default.GetHashCode(Connection)) * -1521134295 + System.Collections.Generic.EqualityComparer<string[]>.Default.GetHashCode(ColumnNames)) * -1521134295 + System.Collections.Generic.EqualityComparer<TransferStatistics>.Default.GetHashCode(Options)) * -1521134295 + System.Collections.Generic.EqualityComparer<Meta.Loader.LoaderColumnMappingSet>.Default.GetHashCode(ColumnMappings)) * -1521134295 + System.Collections.Generic.EqualityComparer<bool>.Default.GetHashCode(IsIncremental)) * -1521134295 + System.Collections.Generic.EqualityComparer<System.DateTime>.Default.GetHashCode(_lastRunTime)) * -1521134295 + System.Collections.Generic.EqualityComparer<Meta.EngineType>.Default.GetHashCode(_engineType)) * -1521134295 + System.Collections.Generic.EqualityComparer<Meta.FileStorage.StorageTemperature>.Default.GetHashCode(_storageTemperature)) * -1521134295 + System.Collections.Generic.EqualityComparer<int>.Default.GetHashCode(_retryCount)) * -1521134295 + System.Collections.Generic.EqualityComparer<string?>.Default.GetHashCode(Notes!)) * -1521134295 + System.Collections.Generic.EqualityComparer<double>.Default.GetHashCode(_sampleRate)) * -1521134295 + System.Collections.Generic.EqualityComparer<bool>.Default.GetHashCode(_isParallel)) * -1521134295 + System.Collections.Generic.EqualityComparer<int[]>.Default.GetHashCode(_partitionIds)) * -1521134295 + System.Collections.Generic.EqualityComparer<bool>.Default.GetHashCode(_isVerified)) * -1521134295 + System.Collections.Generic.EqualityComparer<string?>.Default.GetHashCode(OutputLabel!);
    }

    public override bool Equals(System.Object? obj)
    {
        // Any object that is not a LoadRequest2 becomes null here and compares unequal.
        return Equals(obj as LoadRequest2);
    }

    public bool Equals(LoadRequest2? other)
    {
        // The sample rate compares with double.Equals, under which NaN equals NaN, so two requests
        // with NaN rates can still match.
        return (object?)this == other || ((object?)other != null && RecordType() == other.RecordType() && System.Collections.Generic.EqualityComparer<Meta.QualifiedName>.Default.Equals(SourceName, other.SourceName) && System.Collections.Generic.EqualityComparer<Meta.QualifiedName>.Default.Equals(TargetName, other.TargetName) && System.Collections.Generic.EqualityComparer<Meta.DirectTableWriterInfo>.Default.Equals(WriterInfo, other.WriterInfo) && System.Collections.Generic.EqualityComparer<Meta.ConnInfo>.Default.Equals(Connection, other.Connection) && System.Collections.Generic.EqualityComparer<string[]>.Default.Equals(ColumnNames, other.ColumnNames) && System.Collections.Generic.EqualityComparer<TransferStatistics>.Default.Equals(Options, other.Options) && System.Collections.Generic.EqualityComparer<Meta.Loader.LoaderColumnMappingSet>.Default.Equals(ColumnMappings, other.ColumnMappings) && System.Collections.Generic.EqualityComparer<bool>.Default.Equals(IsIncremental, other.IsIncremental) && System.Collections.Generic.EqualityComparer<System.DateTime>.Default.Equals(_lastRunTime, other._lastRunTime) && System.Collections.Generic.EqualityComparer<Meta.EngineType>.Default.Equals(_engineType, other._engineType) && System.Collections.Generic.EqualityComparer<Meta.FileStorage.StorageTemperature>.Default.Equals(_storageTemperature, other._storageTemperature) && System.Collections.Generic.EqualityComparer<int>.Default.Equals(_retryCount, other._retryCount) && System.Collections.Generic.EqualityComparer<string?>.Default.Equals(Notes, other.Notes) && System.Collections.Generic.EqualityComparer<double>.Default.Equals(_sampleRate, other._sampleRate) && System.Collections.Generic.EqualityComparer<bool>.Default.Equals(_isParallel, other._isParallel) && System.Collections.Generic.EqualityComparer<int[]>.Default.Equals(_partitionIds, other._partitionIds) && System.Collections.Generic.EqualityComparer<bool>.Default.Equals(_isVerified, other._isVerified) && System.Collections.Generic.EqualityComparer<string?>.Default.Equals(OutputLabel, other.OutputLabel));
    }

    [System.Diagnostics.CodeAnalysis.SetsRequiredMembers]
    protected LoadRequest2(LoadRequest2 original)
    {
        // Makes a shallow copy. The clone shares the same arrays and object members as the
        // original, so a change to a shared array shows through both.
        SourceName = original.SourceName;
        TargetName = original.TargetName;
        WriterInfo = original.WriterInfo;
        Connection = original.Connection;
        ColumnNames = original.ColumnNames;
        Options = original.Options;
        ColumnMappings = original.ColumnMappings;
        IsIncremental = original.IsIncremental;
        _lastRunTime = original._lastRunTime;
        _engineType = original._engineType;
        _storageTemperature = original._storageTemperature;
        _retryCount = original._retryCount;
        Notes = original.Notes;
        _sampleRate = original._sampleRate;
        _isParallel = original._isParallel;
        _partitionIds = original._partitionIds;
        _isVerified = original._isVerified;
        OutputLabel = original.OutputLabel;
    }

    public LoadRequest2()
    {
        // Required members are left to the object initializer, so only the partition array needs a
        // default here.
        _partitionIds = System.Array.Empty<int>();
    }

    public LoadRequest2 Clone()
    {
        // Because every member is copied by reference, the clone compares equal to the original
        // until either one is changed.
        return new LoadRequest2(this);
    }
}
