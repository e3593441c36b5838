/*
 * Writes and reads one table's difference rows for one direction. Each run of rows goes into a
 * data file that begins with a header and holds serialized rows back to back, plus a keys file
 * holding each row's byte length as a 4-byte little-endian integer, and a JSON metadata file sits
 * beside them. Writing either serializes each row at once, or buffers value arrays and spills them
 * sorted by key in batches of about 10 MiB, each batch to its own indexed file pair. Reading loads
 * the metadata, counts rows from the keys file length and walks both files in step.
 */
using System;
using System.Buffers.Binary;
using System.Collections.Generic;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using Meta;
using ReplicationEngine.Diff;
using Util.Extensions;
using Util.Helpers;

public sealed class DiffFileWriter : IDisposable {
    private string _filePath,_filePathKeys,_filePathData;
    private FileStream _fileStream;
    private FileStream _fileStreamData;
    private BinaryWriter _fileStreamDataWriter;
    private readonly byte[] _tmpBuffer = new byte[4];
    private readonly bool _bufferData;
    private readonly List<object[]> _data = new List<object[]>(100000);
    private RowComparer _comparer;
    private int _fileIndex;
    private int _preBufferSize;
    private int _rowMemorySize;
    private bool _disposed;
    private readonly DiffTableMode _mode;
    private readonly DiffMode _direction;
    private readonly QualifiedName _fullName;
    private readonly DiffFileHeader _initialHeader;
    private DiffFileHeader _fileHeader = DiffFileHeader.Default();
    private DiffTableMetadata _metadata;
    private RowSerializer _diffRow;
    private long _rowCount;
    private readonly RecordStatistics _stats=new RecordStatistics();

    /// <summary>
    /// Initialize is told to add the _keys and _data endings here, because reading opens these
    /// paths directly rather than through InitializeFilePaths.
    /// </summary>
    private DiffFileWriter(string diffFilesPath,
        QualifiedName fullName, int slice, DiffMode direction) {
        _mode = DiffTableMode.Read;
        _direction = direction;
        _fullName = fullName;
        _stats = new RecordStatistics { Slice = slice };
        Initialize(diffFilesPath, fullName, true, null);
    }

    /// <summary>
    /// partialPath is the metadata file and diffFilesPath is the stem of the keys and data files;
    /// _fullName stays unset, so error messages carry no table name.
    /// </summary>
    private DiffFileWriter(string diffFilesPath,
        string partialPath, DiffMode direction) {
        _mode = DiffTableMode.Read;
        _direction = direction;
        _filePath = partialPath;
        _filePathKeys = diffFilesPath+"_keys";
        _filePathData = diffFilesPath+"_data";
    }

    /// <summary>
    /// Reuses the metadata's statistics when present, builds the data header from the comparison
    /// options, and creates the table directory before the paths are computed.
    /// </summary>
    private DiffFileWriter(string diffFilesPath,
        DiffTableMetadata metadata, DiffMode direction, bool bufferData, string? contextLabel) {
        _direction = direction;
        _bufferData = bufferData;
        var statsPublic = metadata.Stats;
        if (statsPublic == null) {             
            statsPublic = new RecordStatistics();
            statsPublic.SourceTableName = (QualifiedName)metadata.TableName;
        }
        _stats = statsPublic;
        _mode = DiffTableMode.Write;
        SetMetadata(metadata);
        _initialHeader = DiffFileHeader.Create(metadata.ComparisonOptions.DiffFileWholeRows, metadata.ComparisonOptions.DiffFileTargetData);
        
        FileHelper.DirectoryTryCreate(GetTableDirectory(diffFilesPath, (QualifiedName)metadata.TableName, contextLabel));
        Initialize(diffFilesPath, (QualifiedName)metadata.TableName, false, contextLabel);
    }

    private static readonly UTF8Encoding _utfEncoderEncoding = new UTF8Encoding(false);

    private void Initialize(string diffFilesPath, QualifiedName fullName,
        bool makeLegacyReferences, string? contextLabel) {
        // The metadata path ignores the context label, so every label of a table shares one .md
        // file, while the row files live under the labelled directory.
        string sliceKey = GetBasePath(diffFilesPath, fullName, null);
        string workspaceDirectory = GetBasePath(diffFilesPath, fullName, contextLabel);
        string sliceIndex = ResourceStrings.GetString(-1948802078) + GetStats().Slice.ToString(ResourceStrings.GetString(-1948802149));
        _filePath = sliceKey + ".md";
     
        string filename = null;
        switch (_direction) {
            case DiffMode.Deleted:
                filename = sliceIndex + ResourceStrings.GetString(-1948802176);
                break;
            case DiffMode.Added:
                filename = sliceIndex + ResourceStrings.GetString(-1948802119);
                break;
            case DiffMode.Changed:
                filename = sliceIndex + ResourceStrings.GetString(-1948802126);
                break;
            default:
                throw new ArgumentOutOfRangeException(nameof(_direction), _direction, null);
        }
        // Keys and data get the same stem here and are told apart only by the _keys and _data
        // endings added later.
        _filePathKeys =workspaceDirectory+filename;
        _filePathData = workspaceDirectory+filename;

        if (makeLegacyReferences) {
            _filePathKeys += "_keys";
            _filePathData += "_data";
        }
    }

    public static DiffFileWriter CreateForWrite(string diffFilesPath,
        DiffTableMetadata tableMetadata,
        DiffMode direction,bool bufferData, string? contextLabel) {
        DiffFileWriter ds = new DiffFileWriter(diffFilesPath, tableMetadata,direction,bufferData,contextLabel);
        ds.InitializeForWrite();
        return ds;
    }

    public static DiffFileWriter OpenRead(string diffFilesPath, QualifiedName fullName,
        int slice, DiffMode direction) {
        DiffFileWriter ds = new DiffFileWriter(diffFilesPath, fullName, slice, direction);
        ds.LoadForRead();
        return ds;
    }
    public static DiffFileWriter OpenRead(string diffFilesPath, string filePath,
        DiffMode direction) {
        DiffFileWriter ds = new DiffFileWriter(diffFilesPath, filePath, direction);
        ds.LoadForRead();
        return ds;
    }
    /// <summary>
    /// The folder name is a resource prefix plus the absolute stable hash of the aliased name, and
    /// the context label is an optional subfolder; a null label adds an empty segment.
    /// </summary>
    public static string GetTableDirectory(string diffFilesPath,QualifiedName fullName,string? contextLabel) {
        string projectionIndex=ResourceStrings.GetString(-1948802133)+Math.Abs(fullName.AliasedName.GetHashCodeStable()).ToString();
        return Path.Combine(diffFilesPath,projectionIndex,contextLabel??string.Empty);
    }
    public static string GetBasePath(string diffFilesPath,QualifiedName fullName,string? contextLabel) {
        string projectionIndex=ResourceStrings.GetString(-1948802133)+Math.Abs(fullName.AliasedName.GetHashCodeStable()).ToString();
        return Path.Combine(GetTableDirectory(diffFilesPath,fullName,contextLabel),projectionIndex);
    }

    /// <summary>
    /// Disposes first so a writer's last batch is flushed and every stream is closed before the
    /// files are deleted; keepMetadata leaves the .md file in place.
    /// </summary>
    public void Cleanup(bool keepMetadata) {
        Dispose();
        if (!keepMetadata) {
            FileHelper.TryDelete(_filePath);
        }
        if (_mode != DiffTableMode.Write) {
            FileHelper.TryDelete(_filePathKeys);
            FileHelper.TryDelete(_filePathData);
            return;
        }
        int pairCount = _bufferData ? _fileIndex : 1;
        for (int i = 0; i < pairCount; i++) {
            string? indexSuffix = _bufferData
                ? ResourceStrings.GetString(-1948802280) + i.ToString(ResourceStrings.GetString(-1948802149))
                : null;
            FileHelper.TryDelete(_filePathKeys + indexSuffix + "_keys");
            FileHelper.TryDelete(_filePathData + indexSuffix + "_data");
        }
    }

    /// <summary>
    /// A missing metadata file gives FileNotFoundException; unparsable JSON or missing column types
    /// give InvalidDataException with the same message.
    /// </summary>
    private void LoadForRead() {
        string message = $"{ResourceStrings.GetString(-1948802141)}{_fullName}{ResourceStrings.GetString(-1948802183)}";
        if (!File.Exists(_filePath)) {
            throw new FileNotFoundException(message, _filePath);
        }
        DiffTableMetadata metadata;
        try {
            metadata = File.ReadAllText(_filePath).FromJson<DiffTableMetadata>(null);
        } catch (Exception ex) {
            throw new InvalidDataException(message, ex);
        }
        if (metadata == null || metadata.SourceColumnTypes == null || metadata.TargetColumnTypes == null) {
            throw new InvalidDataException(message);
        }
        SetMetadata(metadata.KeyOffsets != null ? metadata : metadata with { KeyOffsets = Array.Empty<int>() });
        // Without a keys file the row count stays zero and no stream is opened. The data file is
        // opened only when the keys file holds at least one 4-byte entry, so 40 bytes of keys
        // means 10 rows.
        if (File.Exists(_filePathKeys)) {
            _fileStream = File.OpenRead(_filePathKeys);
            SetRowCount(_fileStream.Length / 4);
            if (GetRowCount() > 0) {
                _fileStreamData = File.OpenRead(_filePathData);
                SetFileHeader(DiffFileHeader.Read(_fileStreamData));
            }
        }
    }

    private void InitializeForWrite() {
        if (_bufferData && _direction != DiffMode.Changed) {
            // Only the first slice saves the metadata, so later slices reuse that file instead of
            // overwriting it.
            if (GetStats().Slice <= 1) {
                FileHelper.Save(_filePath, GetMetadata().ToJson(null));
            }
            // Deleted rows are buffered from OtherValues, so they sort by target column types; the
            // other directions sort by source types.
            ColumnType[] columnTypes = _direction switch {
                DiffMode.Deleted => GetMetadata().TargetColumnTypes,
                _ => GetMetadata().SourceColumnTypes,
            };
            _comparer = new RowComparer(GetMetadata().KeyOffsets,columnTypes,GetMetadata().ComparisonOptions.IgnoreFractionalSeconds);
        }
        InitializeFilePaths();
    }

    public void WriteRow(RowSerializer row) {
        // Only Deleted and Added rows are buffered; Changed rows always take the direct path
        // below.
        if (_bufferData && _direction != DiffMode.Changed) {
            object[] values = _direction == DiffMode.Deleted ? row.OtherValues : row.CurrentValues;
            // The estimate adds one bit per target column, rounded up to bytes: with 10 columns
            // _rowMemorySize is (10+7)/8 = 2.
            int rowSize = RowSerializer.GetSizeInBytes(values) + _rowMemorySize;
            _preBufferSize += rowSize;
            // Past 10485760 bytes (10 MiB), the rows already held are sorted and written to the
            // open file pair and a new pair is opened; the counter restarts at this row's size
            // because the row goes into the new batch.
            if (_preBufferSize > 10485760) {
                Flush(false);
                _preBufferSize = rowSize;
            }
            _data.Add(values);
            return;
        }
        // The data bytes go first and their length follows into the keys file, so keys entry n
        // always gives the size of data record n.
        byte[] bytes = row.SerializeDiff(_direction, GetFileHeader());
        _fileStreamDataWriter.Write(bytes);
        WriteLength(bytes.Length, _fileStream, _tmpBuffer);
    }

    /// <summary>
    /// Each flush writes one sorted run to the open file pair; isFinal stops another pair from
    /// being opened after closing.
    /// </summary>
    private void Flush(bool isFinal) {
        if (_bufferData) {
            if (_direction != DiffMode.Changed) {
                _data.Sort(_comparer);
            }
            foreach (object[] t in _data) {
                GetRowSerializer().AssignValues(t, _direction, false);
                byte[] bytes=GetRowSerializer().SerializeDiff(_direction, GetFileHeader());
                _fileStreamDataWriter.Write(bytes);
                WriteLength(bytes.Length, _fileStream, _tmpBuffer);
            }

            _preBufferSize = 0;
            _data.Clear();
            Util.Helper.GarbageCollect();
        }

        ClearStreams();
        if (!isFinal) {
            InitializeFilePaths();
        }
    }
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private static void WriteLength(int len,Stream stream,Span<byte> scratchSpace) {
        BinaryPrimitives.WriteInt32LittleEndian(scratchSpace,len);
        stream.Write(scratchSpace[..4]);
    }
    /// <summary>
    /// Repeat calls return at once; write mode flushes and closes through Flush(true), read mode
    /// only closes the streams it opened.
    /// </summary>
    public void Dispose() {
        if (_disposed) { return; }
        if (_mode == DiffTableMode.Write) {
            Flush(true);
        } else {
            _fileStream?.Dispose();
            _fileStreamData?.Dispose();
        }
        GetRowSerializer().Dispose();
        _disposed = true;
        GC.SuppressFinalize(this);
    }

    private void ClearStreams() {
        // Measured before disposing because a closed stream's Length cannot be read; a data file
        // holding only its header has no rows, and then both files of the pair are deleted.
        bool emptyDataFile = _fileStreamData.Length <= GetFileHeader().GetHeaderLength();
        _fileStream.Dispose();
        _fileStreamDataWriter.Dispose();
        _fileStreamData.Dispose();
        if (emptyDataFile) {
            FileHelper.TryDelete(_fileStream.Name);
            FileHelper.TryDelete(_fileStreamData.Name);
        }
    }

    public DiffFileHeader GetFileHeader() => _fileHeader;

    private void SetFileHeader(DiffFileHeader value) => _fileHeader = value;

    public DiffTableMetadata GetMetadata() => _metadata;

    private void SetMetadata(DiffTableMetadata value) {
        _metadata = value;
        if (_metadata != null!) {
            SetRowSerializer(new RowSerializer(_metadata.TargetColumnTypes, _metadata.KeyOffsets)); 
            _rowMemorySize = (GetMetadata().TargetColumnTypes.Length+7)/8;
        }
    }

    public RowSerializer GetRowSerializer() => _diffRow;

    private void SetRowSerializer(RowSerializer value) => _diffRow = value;

    public RecordStatistics GetStats() => _stats;

    /// <summary>
    /// With buffering, each call adds an index suffix and advances _fileIndex, so the first pair
    /// gets index 0 and each flush gets a new pair; without buffering the suffix is null and the
    /// same paths are reused.
    /// </summary>
    private void InitializeFilePaths() {
        string? indexSuffix = _bufferData
            ? ResourceStrings.GetString(-1948802280) + _fileIndex++.ToString(ResourceStrings.GetString(-1948802149))
            : null;

        // Opened without truncation and positioned at the end, so rows are appended to an existing
        // file.
        _fileStream = new FileStream(_filePathKeys + indexSuffix + "_keys", FileMode.OpenOrCreate);
        _fileStream.Position = _fileStream.Length;
        _fileStreamData = new FileStream(_filePathData + indexSuffix + "_data", FileMode.OpenOrCreate);
        // A new data file gets the header built from the comparison options; an existing one keeps
        // the header already stored in it, and writing resumes at its end.
        if (_fileStreamData.Length == 0) {
            SetFileHeader(_initialHeader);
            GetFileHeader().Write(_fileStreamData);
        } else {
            SetFileHeader(DiffFileHeader.Read(_fileStreamData));
            _fileStreamData.Position = _fileStreamData.Length;
        }
        _fileStreamDataWriter = new BinaryWriter(_fileStreamData,_utfEncoderEncoding);
    }

    /// <summary>
    /// position only bounds the call: the bytes come from the current stream positions, so rows
    /// must be read in order or after SeekToRow, and each call allocates a new buffer of the stored
    /// length.
    /// </summary>
    public Span<byte> ReadRow(int position) {
        if (position >= GetRowCount()) { return Span<byte>.Empty; }
        _fileStream.ReadExactly(_tmpBuffer, 0, 4);
        int len=BinaryPrimitives.ReadInt32LittleEndian(_tmpBuffer);
        byte[] buffer=new byte[len];
        _fileStreamData.ReadExactly(buffer, 0, len);
        return buffer;
    }

    public long GetRowCount() => _rowCount;

    private void SetRowCount(long value) => _rowCount = value;

    /// <summary>
    /// Does nothing when the keys stream already sits at rowsWritten*4; otherwise it rereads every
    /// length from the start and adds them to the header length, so lengths 5 and 7 with
    /// rowsWritten 2 put the data stream at header length + 12.
    /// </summary>
    public void SeekToRow(int rowsWritten) {
        if (_fileStream == null!) {
            return;
        }
        if (rowsWritten * 4 == _fileStream.Position) {
            return;
        }
        _fileStream.Seek(0, SeekOrigin.Begin);
        long dataPositionTracker = GetFileHeader().GetHeaderLength();
        for (int i = 0; i < rowsWritten; i++) {
            _fileStream.ReadExactly(_tmpBuffer, 0, 4);
            dataPositionTracker += BinaryPrimitives.ReadInt32LittleEndian(_tmpBuffer);
        }
        _fileStreamData.Seek(dataPositionTracker, SeekOrigin.Begin);
    }
}
