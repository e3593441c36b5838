/*
 * Wraps a source reader so that each value taken through GetValue or GetValues is read via the
 * source database and converted to the target's form by a ValueTransformer. Along the way it can
 * be counted, extracted as a blob or marked for trial runs. Read passes through to the wrapped
 * reader but stops after RecordLimit calls. Typed getters, the name indexer and IsDBNull go
 * straight to the wrapped reader and skip all of this. Warnings from reading and converting go to
 * one callback, which is shared with the source database and any PipelineReader.
 */
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Model;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using Util;
using Util.Extensions;

namespace MetaAdapter.Base.Readers;

public sealed class TransformingReader : IDataReader, IDataStats, IDataReaderHierarchical
{
    private readonly IDatabase _sourceDb;
    private readonly LoaderColumnInfo[] _sourceColumns = null!;
    private readonly string[] _sourceColumnNames = null!;
    private readonly Action<string, string>? _warningCallback;
    private readonly ValueTransformer _transformer = null!;
    private readonly Func<IDataReader, int, ColumnType, int?, object> _getValueSource;
    private readonly bool _skipGetValueSource;
    private readonly IDataReader _original;
    private readonly IDataReaderHierarchical? _originalHierarchical;
    private long _bytesRead;
    private bool _shouldCountBytes = true;
    private bool _extractBlobs;
    private readonly bool[] _shouldExtractBlob;
    private Func<object, string> _extractBlob;
    private bool[] _trialWhitelistedOffsets;
    private readonly Random _trialRandom;
    public TransformingReader(
        IDataReader reader,
        LoaderColumnMappingSet columnMappingSet,
        IDatabase sourceDbIn,
        IDatabase targetDbIn,
        Action<string, string>? warningCallbackIn = null,
        EngineType? engineTypeIntermediateIn = null)
    {
        _original = reader;
        // Set only when the wrapped reader is a ColumnSelectingReader over an
        // IDataReaderHierarchical. Otherwise it is null, and CurrentHierarchy and ReadHierarchy
        // must not be used.
        _originalHierarchical = (_original as ColumnSelectingReader)?.Original as IDataReaderHierarchical;
        _sourceDb = sourceDbIn;
        _warningCallback = warningCallbackIn;

        _sourceColumns = columnMappingSet.GetSourceColumns();
        _sourceColumnNames = columnMappingSet.GetSourceColumnNames();
        var targetInfo = columnMappingSet.GetTargetColumns();

        // All columns start out not whitelisted, so trial marking applies to every string column
        // until WhitelistedOffsets is set. The seed comes from a new Guid, so readers created
        // together do not share a random sequence.
        _trialWhitelistedOffsets = new bool[_sourceColumns.Length];
        _trialRandom = new Random(Guid.NewGuid().GetHashCode());

        if (_original is PipelineReader pipelineReader)
        {
            pipelineReader.WarningCallback = _warningCallback;
        }

        _shouldExtractBlob = [.. _sourceColumns.Select(a => a.DataType.Type.IsBinaryOrBlob())];
        // Assigns the callback on the shared source database object, so its GetValueSource
        // warnings reach this reader's callback.
        _sourceDb.GetValueReportWarning = _warningCallback;

        _transformer = new ValueTransformer(
            _sourceColumns,
            targetInfo,
            targetDbIn,
            _warningCallback,
            engineTypeIntermediateIn);

        _getValueSource = _sourceDb.GetValueSource;
        // When the bound GetValueSource is the one declared on Database itself rather than an
        // override, GetValue skips the delegate and calls _original.GetValue directly.
        _skipGetValueSource = _getValueSource.Method.DeclaringType == typeof(Database);
    }

    /// <summary>
    /// Used when source and target columns are the same. The transformer maps each column to itself
    /// on the source database, with no warning callback, no byte counting and no blob flags.
    /// </summary>
    public TransformingReader(
        IDataReader reader,
        TableColumn[] columns,
        IDatabase sourceDbIn)

    {
        _original = reader;
        _originalHierarchical = (_original as ColumnSelectingReader)?.Original as IDataReaderHierarchical;

        _sourceDb = sourceDbIn;

        _sourceColumns = [.. columns.Select(a => new LoaderColumnInfo(a))];
        _sourceColumnNames = [.. _sourceColumns.Select(static a => a.Name)];

        _shouldCountBytes = false;
        _shouldExtractBlob = [];

        _trialWhitelistedOffsets = new bool[_sourceColumns.Length];
        _trialRandom = new Random(Guid.NewGuid().GetHashCode());

        _transformer = new ValueTransformer(
            _sourceColumns,
            _sourceColumns,
            _sourceDb,
            null,
            null);

        _getValueSource = _sourceDb.GetValueSource;
        _skipGetValueSource = _getValueSource.Method.DeclaringType == typeof(Database);
    }

    public bool ShouldCountBytes { get => _shouldCountBytes; set => _shouldCountBytes = value; }
    public long BytesRead => _bytesRead;

    /// <summary>
    /// Estimates bytes for counting when a column has no fixed ByteSize. Strings count two bytes
    /// per character when multibyte, so "abc" gives 6 rather than 3. Unknown types fall back to the
    /// length of their text form.
    /// </summary>
    private static int ObjectByteSize(object v, bool isMultiByte) => v switch
    {
        null => 0,
        DBNull => 0,
        string s => isMultiByte ? s.Length * 2 : s.Length,
        byte[] b => b.Length,
        sbyte => 1,
        short => 2,
        ushort => 2,
        int => 4,
        uint => 4,
        long => 8,
        ulong => 8,
        byte => 1,
        char => 1,
        bool => 1,
        float => 4,
        double => 8,
        decimal => 17,
        Guid => 16,
        TimeSpan => 5,
        DateTime => 8,
        DateTimeOffset => 10,
        _ => v.ToString()?.Length ?? 0
    };

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    public object GetValue(int i)
    {
        // Transformer column i lines up with source column i and supplies the source type,
        // precision, byte size and multibyte flag.
        ref var transformerColumn = ref _transformer.Columns[i];
        object result;
        try
        {
            result = _skipGetValueSource
                ? _original.GetValue(i)
                : _getValueSource(_original, i, transformerColumn.SourceType, transformerColumn.SourcePrecision);
        }
        catch (Exception ex)
        {
            // A failed read does not stop the load. The value becomes null and a warning names the
            // column, its type and the error message. That null then still goes through counting
            // and the transformer.
            result = null;

            var sourceColumn = _sourceColumns[i];
            _warningCallback?.Invoke(StringResolver.GetString(1332241719) + sourceColumn.Name + StringResolver.GetString(1332241875) + sourceColumn.DataType.TypeName + StringResolver.GetString(1332333012) + Environment.NewLine + StringResolver.GetString(1332343623) + ex.Message + StringResolver.GetString(1332343647), null);
        }

        if (_shouldCountBytes)
        {
            // A fixed ByteSize takes precedence over the estimate, so counting for that column
            // does not depend on the actual value.
            _bytesRead += (transformerColumn.ByteSize) ?? ObjectByteSize(result, transformerColumn.IsMultiByte);
        }


        // Non-null values of binary columns go to the ExtractBlob delegate, and its string is
        // returned as is, skipping the transformer and trial marking. Null binary values still
        // pass through the transformer.
        if (_extractBlobs && _shouldExtractBlob[i])
        {
            if (!result.IsDbNull())
            {
                return ExtractBlob(result);
            }
        }
        var transformed = _transformer!.Transform(i, result);

        // Only non-empty strings in non-whitelisted columns are marked, and the marking applies to
        // the transformed value.
        if (IsTrial && transformed is string s && s.Length > 0 && !_trialWhitelistedOffsets[i])
        {
            return ApplyTrialWatermark(s);
        }

        return transformed;
    }

    object IDataRecord.this[int i] => GetValue(i);

    /// <summary>
    /// Unlike the position indexer, the name indexer returns the wrapped reader's raw value
    /// untransformed.
    /// </summary>
    object IDataRecord.this[string name] => _original[name];
    public IDataReader GetData(int i) => _original.GetData(i);

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    public int GetValues(object[] values)
    {
        // Fills FieldCount slots, so values must be at least that long. The return is the number
        // of slots filled, which is FieldCount.
        for (int i = 0, num = FieldCount; i < num; ++i)
        {
            values[i] = GetValue(i);
        }

        return FieldCount;
    }

    /// <summary>
    /// Looks names up in the source column names, whereas GetName asks the wrapped reader.
    /// </summary>
    public int GetOrdinal(string name) => Array.IndexOf(_sourceColumnNames, name);
    /// <summary>
    /// The typed getters return the wrapped reader's raw values with no transformation, counting or
    /// trial marking.
    /// </summary>
    public bool GetBoolean(int i) => _original.GetBoolean(i);

    public byte GetByte(int i) => _original.GetByte(i);

    public long GetBytes(
       int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
       => _original.GetBytes(i, fieldOffset, buffer, bufferoffset, length);

    public char GetChar(int i) => _original.GetChar(i);

    public long GetChars(
       int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
       => _original.GetChars(i, fieldoffset, buffer, bufferoffset, length);

    public Guid GetGuid(int i) => _original.GetGuid(i);

    public short GetInt16(int i) => _original.GetInt16(i);

    public int GetInt32(int i) => _original.GetInt32(i);

    public long GetInt64(int i) => _original.GetInt64(i);
    public float GetFloat(int i) => _original.GetFloat(i);

    public double GetDouble(int i) => _original.GetDouble(i);

    public string GetString(int i) => _original.GetString(i);

    public decimal GetDecimal(int i) => _original.GetDecimal(i);

    public DateTime GetDateTime(int i) => _original.GetDateTime(i);

    public int FieldCount => _original.FieldCount;

    public int RecordsAffected => _original.RecordsAffected;

    public int Depth => _original.Depth;

    public bool IsClosed => _original.IsClosed;

    public bool IsDBNull(int i) => _original.IsDBNull(i);

    public DataTable GetSchemaTable() => _original.GetSchemaTable();

    public bool NextResult() => _original.NextResult();
    public bool Read()
    {

        // The counter rises before the wrapped reader is asked. With RecordLimit 2, the third call
        // returns false without reading, even if the source still has rows.
        if (RecordLimit.HasValue)
        {
            if (_recordsReadSoFar >= RecordLimit.Value)
            {
                return false;
            }
        }
        _recordsReadSoFar++;

        try
        {
            return _original.Read();
        }
        catch (Exception ex)
        {
            // Tags the exception in its Data under a resolved key, then rethrows it with its stack
            // intact.
            ex.Data[StringResolver.GetString(1332241891)] = true;
            throw;
        }
    }
    public string GetName(int i) => _original.GetName(i);

    public string GetDataTypeName(int i) => _original.GetDataTypeName(i);

    public Type GetFieldType(int i) => _original.GetFieldType(i);

    public void Close() => _original.Close();
    public Func<object, string> ExtractBlob
    {
        get => _extractBlob;
        // Assigning a delegate turns blob extraction on, and assigning null turns it off.
        set
        {
            _extractBlob = value;
            _extractBlobs = _extractBlob != null;
        }
    }
    public (HierarchyToken state, string hierarchyName, object value, bool isArray) CurrentHierarchy => _originalHierarchical!.CurrentHierarchy;

    public bool ReadHierarchy() => _originalHierarchical!.ReadHierarchy();

    public void Dispose() => _original.Dispose();

    public bool IsStreaming { get; set; }

    /// <summary>
    /// Falls back to 0 when the wrapped reader is not a ColumnSelectingReader over a BaseReader.
    /// </summary>
    public long? FileRecords => ((_original as ColumnSelectingReader)?.Original as BaseReader)?.RecordCount ?? 0L;

    public bool IsIntermediateDb
    {
        get => _transformer.IsIntermediateDb;
        set => _transformer.IsIntermediateDb = value;
    }

    public bool ShouldTruncate
    {
        get => _transformer.ShouldTruncate;
        set => _transformer.ShouldTruncate = value;
    }

    /// <summary>
    /// Counts every Read call that passed the limit check, including calls where the wrapped reader
    /// had no more rows.
    /// </summary>
    private long _recordsReadSoFar { get; set; }

    public bool IsTrial { get; set; }

    public IEnumerable<int> WhitelistedOffsets
    {
        set
        {
            // Each assignment replaces the whole whitelist: null clears it, and offsets at or past
            // the column count are skipped. With 4 columns, {1, 7} marks only column 1.
            var offsets = new bool[_sourceColumns.Length];
            if (value != null)
            {
                foreach (var whiteIndex in value)
                {
                    if (whiteIndex >= offsets.Length)
                    {
                        continue;
                    }

                    offsets[whiteIndex] = true;
                }
            }

            _trialWhitelistedOffsets = offsets;
        }
    }

    private string ApplyTrialWatermark(string stringValue)
    {
        // NextSingle returns a value in [0, 1), so roughly 30 percent of values are replaced. A
        // draw of 0.45, for example, keeps the string unchanged.
        if (_trialRandom.NextSingle() >= 0.30f)
        {
            return stringValue;
        }

        // The result is built only from the resolved string: it is repeated Length / 6 times, then
        // topped up with its first characters to the original length. None of the original
        // characters remain, so a 12-character value starts with two copies.
        var fakeChar = StringResolver.GetString(1332241804);
        var padding = stringValue.Length / 6;

        var forSeed = new StringBuilder(stringValue.Length)
                                                           .Insert(0, fakeChar, padding);

        var missingLength = stringValue.Length - forSeed.Length;
        forSeed.Append(fakeChar, 0, missingLength);

        return forSeed.ToString();
    }

    /// <summary>
    /// Can be changed between reads, and null means no limit. Read compares it with the running
    /// count of its own calls.
    /// </summary>
    public long? RecordLimit { get; set; }
}
