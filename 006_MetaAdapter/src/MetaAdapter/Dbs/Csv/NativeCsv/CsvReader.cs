/*
 * Reads delimited text from a storage file (optionally Gzip- or Snappy-decompressed) or from an
 * in-memory string, and exposes each record as typed values through the BaseReader overrides. At
 * construction the header row supplies column names. Then up to a configured number of rows are
 * sampled to infer each column's type, length and decimal precision. The stream is then reopened
 * and positioned past the header, because the sample consumed it. Read pulls physical lines
 * through a 16K char buffer, joins lines while a quoted field is open, splits them with
 * CsvRecord.Parse and converts the strings to the detected types. GetApproximateSize reuses the
 * same line reader to count rows or extrapolate a row count.
 */
using Meta;
using Meta.Deduplicator;
using Meta.Engines;
using Meta.FileStorage;
using Meta.Interfaces;
using Meta.Model;
using System.Data;
using System.Globalization;
using System.IO.Compression;
using System.Runtime.CompilerServices;
using System.Text;
using static Util.Helper;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.Csv.NativeCsv;

public class CsvReader : Base.Readers.BaseReader
{
    /// <summary>
    /// Replaced by UseData when that call passes options; the delimiter, quoting, encoding and
    /// header flag are read from it on every parse and every reopen.
    /// </summary>
    private CsvOptions               _csvOption;
    private readonly IStorage        _storage;
    private          Stream          _fileStream;
    private          MemoryStream    _memoryStream;
    private          Stream          _decompressedStream;
    private          StreamReader    _streamReader;
    /// <summary>
    /// A null value makes GetStreamReader read _data instead of the storage; it is set from the
    /// storage path in the constructor and cleared by UseData.
    /// </summary>
    private          string          _fileNameWithPath;
    private          string          _data;
    private readonly IEngine         _engine  = new CsvEngine();
    private readonly List<TableColumn> _columns = [];
    /// <summary>
    /// Upper bound on the rows sampled during type detection; 0 means no sampling, and every column
    /// is typed as NTEXT.
    /// </summary>
    private readonly int             _fileDataInferring;
    /// <summary>
    /// False until detection finishes; while false, CreateValues stores raw strings, so the header
    /// and sample rows are read without conversion.
    /// </summary>
    private          bool            _typesDetected;
    /// <summary>
    /// Counts records consumed through ReadRecord, including a skipped header; GetApproximateSize
    /// compares it with _fileDataInferring.
    /// </summary>
    private          int             _recordNo;
    /// <summary>
    /// Accumulates the current record's text across buffer refills and, for quoted fields, across
    /// several physical lines; ReadRecord clears it at the start of each record.
    /// </summary>
    private readonly StringBuilder   _line = new(1024);

    public CsvReader(IStorage storage, string fileName, CsvOptions options, bool getMeta = true)
    {
        _storage = storage;
        _csvOption = options;
        _fileNameWithPath = storage?.FileGetFullPath(fileName);

        // An empty row delimiter falls back to CRLF. CRLF takes the fast reader, which also
        // accepts a lone LF or CR; any other delimiter must match exactly through ReadLineDtf.
        _rowDelimiter = options.RowDelimiter.HasContent() ? options.RowDelimiter : "\r\n";
        _isDefaultLineFeed = _rowDelimiter == "\r\n";

        // AllRows samples every row and AllColumnsAreText samples none; otherwise local storage
        // samples 100,000 rows, and other storages or a null storage sample 10,000.
        _fileDataInferring = options.FileDataInferring switch
        {
            FileDataInferring.AllRows => int.MaxValue,
            FileDataInferring.AllColumnsAreText => 0,
            _ => storage?.StorageType == StorageType.LocalStorage ? 100_000 : 10_000,
        };

        // Without meta, no columns or types are set, so Read yields strings; the stream is still
        // positioned past the header row.
        if (getMeta)
            PrepareMeta();
        else
        {
            GetStreamReader();
            Rewind();
        }
    }
    /// <summary>
    /// Replaces the data that is read with the given string.
    /// Use if the data to read is not in a file in the file storage.
    /// </summary>
    /// <param name="dataIn">the data as a single string</param>
    /// <param name="csvOptions">Optional. If existing the format is changed to these csv-options</param>
    public void UseData(string dataIn, CsvOptions csvOptions = null)
    {
        _fileNameWithPath = null;          // csvreader should only read from txt as input
        _typesDetected = false;
        _data = dataIn;
        if (csvOptions is not null)
            _csvOption = csvOptions;
        _columns.Clear();
        // Re-reads the header and re-samples the string, so the types follow the new data.
        PrepareMeta();
    }

    /// <summary>
    /// The order matters. The header is read first so the column count is known, then rows are
    /// sampled. A fresh reader follows, because sampling consumed the stream and compressed streams
    /// cannot seek back. Rewind then skips the header, and _recordNo restarts at zero so it counts
    /// data rows.
    /// </summary>
    private void PrepareMeta()
    {
        GetStreamReader();
        if (_csvOption.ColumnNamesInFirstRow)
            ReadColumns();
        DetectCsvFormatAndTypes();
        GetStreamReader();
        Rewind();
        _recordNo = 0;
    }
    /// <summary>
    /// Rewind the CSV file to the start point after detection of meta data.
    /// </summary>
    private void GetStreamReader()
    {
        // Any previous reader is disposed before reopening, so each call restarts reading from the
        // first byte.
        CloseStreams();
        RecordCount = 0;
        _recordNo = 0;

        // The buffer indices must be cleared too; otherwise characters left from the previous
        // stream would be returned before those of the new one.
        ResetStreamReader();
        if (_fileNameWithPath is not null)
        {
            _fileStream = _storage.GetReadStream(_fileNameWithPath);
            // Decompression follows the storage's compression setting, not the file name; any
            // other setting reads the raw stream.
            _decompressedStream = _storage.CompressionType switch
            {
                StorageCompressionType.Gzip => new GZipStream(_fileStream, CompressionMode.Decompress),
                StorageCompressionType.Snappy => IronSnappy.Snappy.OpenReader(_fileStream),
                _ => null
            };
            // The true flag lets a byte-order mark override the configured encoding.
            _streamReader = _decompressedStream is not null
                ? new StreamReader(_decompressedStream, _csvOption.Encoding, true)
                : new StreamReader(_fileStream, _csvOption.Encoding, true);
        }
        else
        {
            // A null _data reads as an empty stream, so the first Read returns false.
            _memoryStream = new MemoryStream(_csvOption.Encoding.GetBytes(_data ?? string.Empty));
            _streamReader = new StreamReader(_memoryStream, _csvOption.Encoding);
        }
    }
    /// <summary>
    /// Uses stream reader to set position ot the first data line.
    /// </summary>
    private void Rewind()
    {
        if (_csvOption.ColumnNamesInFirstRow)               // if columns found, start with second row
            SkipRecord();
    }
    /// <summary>
    /// Close all streams.
    /// </summary>
    private void CloseStreams()
    {
        // Disposing the reader's base stream first closes whichever stream it wraps; the later
        // calls dispose the remaining decompressor, file or memory stream.
        _streamReader?.BaseStream.Dispose();
        _streamReader?.Dispose();
        _decompressedStream?.Dispose();
        _fileStream?.Dispose();
        _memoryStream?.Dispose();
    }
    public override void Close() => CloseStreams();
    protected override void Dispose(bool disposing) => CloseStreams();

    public TableColumn[] Columns => _columns.ToArray();

    public override string[] FieldNames => _columns.Select(c => c.Name).ToArray();

    /// <summary>
    /// Valid only after detection has set DataType; the index follows header order, followed by any
    /// generated columns.
    /// </summary>
    public override string GetDataTypeName(int i) => _columns[i].DataType.TypeName;

    public override Type GetFieldType(int i) => _columns[i].DataType.SystemType;

    /// <summary>
    /// Reads the first row and gets column names from it. Not possible if <see cref="CsvOptions.ColumnNamesInFirstRow"/> is <c>false</c>.
    /// </summary>
    private void ReadColumns()
    {
        // The header is read through Read so the line reader's state stays consistent. Its text is
        // left in _line, which is parsed again here without the inner-quoting option, so the
        // Duplicate default applies.
        if (!Read())
            return;
        var fieldNames = CsvRecord.Parse(_line, _csvOption.Delimiter).Item2;
        if (_csvOption.ColumnNamesInFirstRow)
        {
            // Null header fields become Column; the names then go through
            // StringDeduplicator.DeduplicateCollection before the columns are created in the same
            // order.
            var columnNames = StringDeduplicator.DeduplicateCollection(fieldNames
                    .Select(a => a?.Trim() ?? "Column")
                    .ToArray())!;
            _columns.AddRange(columnNames.Select(GetCsvColumn));
            return;
        }
        GenerateMissingColumnNames(fieldNames.Length);
        return;
    }
    private void GenerateMissingColumnNames(int count)
    {
        // Starts at the current count so existing names are kept: with 3 header columns and a
        // 5-field row, Column4 and Column5 are added.
        for (var i = _columns.Count; i < count; i++)
            _columns.Add(new CsvColumn(string.Concat("Column", (i + 1).ToString()), _engine));
    }
    /// <summary>
    /// Reads all rows and detects formating, column names, and data types
    /// </summary>
    private void DetectCsvFormatAndTypes()
    {

        // All columns are text.
        if (_fileDataInferring == 0)
        {
            // Only a file without a header row has its first row read here, to name its columns;
            // the columns get no length and no NVARCHAR conversion.
            if (!_csvOption.ColumnNamesInFirstRow)
                ReadColumns();
            _columns.ForEach(a => a.DataType = new ColumnDataType(EngineType.CSV) { ColumnType = ColumnType.NTEXT });
        }
        // Detect all columns AND all types
        else
        {
            // Unknown marks a column that has not yet seen a value with content; the first such
            // value picks its initial type.
            _columns.ForEach(a => a.DataType = new ColumnDataType(EngineType.CSV) { ColumnType = ColumnType.Unknown });

            // Detect meta informations
            var meta = new List<ColumnStats>(_columns.Count);
            // Create lenghth metas for all columns
            for (var i = 0; i < _columns.Count; i++) meta.Add(new ColumnStats());
            RecordCount = 0;

            while (Read())
            {
                // The check runs after a row has been read, so rows are analysed while RecordCount
                // runs from 0 to the limit (limit + 1 rows), and one further row is read and
                // discarded.
                if (RecordCount > _fileDataInferring) break;

                // A record is read, the count of columns might differ from the header and have to be corrected.
                if (_values.Length != _columns.Count) // if count of columns differ from count of headers
                {
                    // Short rows are padded with nulls so every column index below is valid.
                    if (_values.Length < _columns.Count) // fill missing data with null if count of columns in header is higher than of data
                        ExpandValuesArray(_columns.Count);
                    if (_values.Length > _columns.Count) // generate missing fieldnames and ensure there are lengthmetas for all columns
                    {
                        // Wider rows add generated columns and matching stats entries, so the meta
                        // list stays as long as the column list.
                        GenerateMissingColumnNames(_values.Length);
                        if (meta.Count < _columns.Count)
                            for (var i = meta.Count; i < _columns.Count; i++)
                                meta.Add(new ColumnStats());
                    }
                }

                // ValueCount is the array length, which never shrinks; the trailing slots of short
                // rows hold nulls and are skipped.
                for (var i = 0; i < ValueCount; i++)
                {
                    var column    = _columns[i];
                    var dataType = column.DataType;
                    var val       = _values[i]?.ToString();
                    if (val.IsNullOrEmpty())
                        continue;

                    var metaItem = meta[i];
                    // Length is tracked for every non-empty value, including values in NTEXT
                    // columns, and later sizes the NVARCHAR columns.
                    metaItem.SetMaxLength(Math.Max(metaItem.GetMaxLength(), val.Length));
                    if (val.HasContent() && dataType.ColumnType != ColumnType.NTEXT)
                    {

                        // detect column type of this value and of the column in general - the general column type is always the most precise type to hold all values
                        switch (dataType.ColumnType)
                        {
                            // The tests run from strictest to loosest: number, time, date only,
                            // full date-time, hex blob, then text. Time comes first because
                            // DateTime.TryParse also accepts a bare time such as 12:30, which
                            // would otherwise become a date-time.
                            case ColumnType.Unknown:
                                var columntype = DetectNumericColumnType(ColumnType.Unknown, val);
                                if (columntype != ColumnType.NTEXT)
                                    dataType.ColumnType = columntype;
                                else if (IsTime(val))
                                    dataType.ColumnType = ColumnType.TIME;
                                else if (IsDateOnly(val))
                                    dataType.ColumnType = ColumnType.DATE;
                                else if (IsDateTime(val))
                                    dataType.ColumnType = ColumnType.DATETIME;
                                else if (IsBlob(val))
                                    dataType.ColumnType = ColumnType.BLOB;
                                else
                                    dataType.ColumnType = ColumnType.NTEXT;
                                break;

                            case ColumnType.I4:
                            case ColumnType.I8:
                            case ColumnType.DOUBLE:
                            case ColumnType.DECIMAL:
                                // Numeric types only widen, from I4 to I8 to DECIMAL to DOUBLE; a
                                // value that fits none of them makes the column NTEXT. For
                                // example, an I4 column that meets 3000000000 becomes I8, then 1.5
                                // makes it DECIMAL, then 1e5 makes it DOUBLE.
                                dataType.ColumnType = DetectNumericColumnType(dataType.ColumnType, val);
                                break;
                            case ColumnType.TIME:
                                // A TIME column that meets a value carrying a date becomes
                                // DATETIME; any other non-time value makes it text.
                                if (!IsTime(val))
                                    dataType.ColumnType = IsDateTime(val) ? ColumnType.DATETIME : ColumnType.NTEXT;
                                break;
                            case ColumnType.DATE:
                                // A DATE column widens to DATETIME on a value with a time part,
                                // including a bare time; otherwise it becomes text.
                                if (!IsDateOnly(val))
                                    dataType.ColumnType = IsDateTime(val) || IsTime(val) ? ColumnType.DATETIME : ColumnType.NTEXT;
                                break;
                            // DATETIME and BLOB have no wider type except text.
                            case ColumnType.DATETIME:
                                if (!IsDateTime(val))
                                    dataType.ColumnType = ColumnType.NTEXT;
                                break;
                            case ColumnType.BLOB:
                                if (!IsBlob(val))
                                    dataType.ColumnType = ColumnType.NTEXT;
                                break;
                        }

                        // get length precision of numeric values
                        if (dataType.ColumnType is ColumnType.I4 or ColumnType.I8 or ColumnType.DECIMAL)
                        {
                            // The digits left and right of the point are kept as maxima over all
                            // values, so integers seen earlier still raise the precision if the
                            // column later becomes DECIMAL.
                            var (numericLeft, numericRight) = GetNumericPrecision(val);
                            metaItem.SetPrecision(Math.Max(metaItem.GetPrecision(), numericLeft));
                            metaItem.SetScale(Math.Max(metaItem.GetScale(), numericRight));
                        }
                    }
                }
                RecordCount++;
            }

            // Correct wrong guesses made in the value pre-scan due incomplete data.
            for (var i = 0; i < _columns.Count; i++)
            {
                var menta = _columns[i].DataType;
                switch (menta.ColumnType)
                {
                    case ColumnType.NTEXT:
                    // A column still Unknown that has seen a non-empty value is sized like text;
                    // an Unknown column with no values falls through to the next case.
                    case ColumnType.Unknown when meta[i].GetMaxLength() > 0:
                        if (meta[i].GetMaxLength() <= 2000)
                        {
                            menta.ColumnType = ColumnType.NVARCHAR;
                            // The length is rounded up to a multiple of ten: 37 gives 40 and 40
                            // stays 40. A zero result falls back to 10.
                            var len = (meta[i].GetMaxLength() + 9) / 10 * 10;
                            menta.Precision = len > 0 ? len : 10;
                        }
                        else
                            menta.ColumnType = ColumnType.NTEXT;
                        break;

                    case ColumnType.Unknown:
                        menta.ColumnType = ColumnType.NTEXT;
                        break;

                    case ColumnType.DECIMAL:
                        // The two extra digits leave room for a point written before or after the
                        // digits. For example, 3 digits left and 2 right give precision 7, and the
                        // total is capped at 38.
                        var precision = Math.Min(38, meta[i].GetPrecision() + 2 + meta[i].GetScale()); // one additional left and right if decimal point is left or right of number
                        menta.Precision = precision;
                        // The scale never exceeds the digits left over after the integer part and
                        // never drops below 0: 37 left and 5 right give precision 38 and scale 1.
                        menta.Scale = Math.Max(0, Math.Min(meta[i].GetScale(), precision - meta[i].GetPrecision()));
                        break;
                }
            }
        }

        // Also set in the all-text branch, so later reads go through conversion, where NTEXT
        // passes strings through unchanged.
        _typesDetected = true;
    }
    /// <summary>
    /// Detect numeric type of a string value.
    /// </summary>
    /// <param name="type">Numeric Type of last value. This is needed to avoid wrong numeric detection pattern like: 
    /// <c>"0" => Int32 => "ABC" => Long => etc.</c></param>
    /// <param name="value">value to detect numeric type of</param>
    /// <returns>New type corresponding with <paramref name="value"/></returns>
    private static ColumnType DetectNumericColumnType(ColumnType type, string value)
    {
        // Each check accepts only the current type or a narrower one, so an I8 column stays I8 on
        // a value such as 5, and a DECIMAL column stays DECIMAL.
        if ((type is 0 or ColumnType.I4) && IsInt(value))
            return ColumnType.I4;
        if ((type is ColumnType.Unknown or ColumnType.I4 or ColumnType.I8) && IsLong(value))
            return ColumnType.I8;
        // A DOUBLE column never narrows back to DECIMAL. Once a column is DOUBLE, plain decimals
        // are accepted through IsDouble, but reaching DOUBLE first requires an exponent.
        if (type != ColumnType.DOUBLE && IsDecimal(value))
            return ColumnType.DECIMAL;
        if (type == ColumnType.DOUBLE ? IsDouble(value) : IsDetectableDouble(value))
            return ColumnType.DOUBLE;
        return ColumnType.NTEXT;
    }

    /// <summary>
    /// checks if the value is an <see cref="Type.Int"/>
    /// </summary>
    /// <param name="value">string which has to be checked</param>
    private static bool IsInt(string value) => !IsUnparseableAsNonFloatNumeric(value) && int.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out _);
    /// <summary>
    /// checks if the value is a <see cref="Type.Long"/>
    /// </summary>
    /// <param name="value">string which has to be checked</param>
    private static bool IsLong(string value) => !IsUnparseableAsNonFloatNumeric(value) && long.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out _);
    /// <summary>
    /// Checks if the value is a <see cref="Type.Decimal"/>
    /// </summary>
    /// <param name="value">string which has to be checked</param>
    private static bool IsDecimal(string value) => !IsUnparseableAsFloatNumeric(value) && decimal.TryParse(value, NumberStyles.AllowLeadingWhite | NumberStyles.AllowTrailingWhite | NumberStyles.AllowLeadingSign | NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, out _);
    /// <summary>
    /// Checks if the value could possibly be a <see cref="Type.Double"/>
    /// </summary>
    /// <param name="value">string which should be checked</param>
    /// <returns><see langword="true"/> if <paramref name="value"/> is scientific and could be a <see cref="Type.Double"/></returns>
    private static bool IsDetectableDouble(string value) => value.AsSpan().IndexOfAny(['E', 'e']) >= 0 && IsDouble(value);
    /// <summary>
    /// Checks if the value is a <see cref="Type.Double"/>
    /// </summary>
    /// <param name="value">string which has to be checked</param>
    private static bool IsDouble(string value) => !IsUnparseableAsFloatNumeric(value) && double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out _);
    /// <summary>
    /// A leading zero makes a value non-numeric, so codes such as 007 stay text with their zeros; a
    /// lone 0 is still a number.
    /// </summary>
    private static bool IsUnparseableAsNonFloatNumeric(string value) => value.Length > 1 && value[0] == '0';
    private static bool IsUnparseableAsFloatNumeric(string value)
    {
        // One-character values and values with an exponent skip these checks.
        if (value.Length < 2 || value.AsSpan().IndexOfAny('E', 'e') >= 0) return false;
        // 007.5 is rejected, while 0.5 passes.
        if (value[0] == '0' && value[1] is not '.') return true;
        // A trailing zero after a fractional digit rejects the value, so 1.50 is not numeric while
        // 1.0 and 10 are.
        return value[^1] == '0' && value[^2] is not '.' && value.Contains('.');
    }
    private static (int NumericLeft, int NumericRight) GetNumericPrecision(string value)
    {
        // After trimming and dropping one sign, -123.45 yields 3 and 2; 0.5 yields 0 and 1,
        // because a lone leading zero is not counted.
        var span = value.AsSpan().Trim();
        if (span.Length > 0 && span[0] is '+' or '-') span = span.Slice(1);
        var dot = span.IndexOf('.');
        var left = dot < 0 ? span.Length : dot;
        if (left == 1 && span[0] == '0') left = 0;
        return (left, dot < 0 ? 0 : span.Length - dot - 1);
    }

    /// <summary>
    /// checks if a given values could be a <see cref="Type.Time"/>
    /// </summary>
    /// <param name="value">string which has to be checked</param>
    /// <returns><see langword="true"/> if <paramref name="value"/> is a valid <see cref="Type.Time"/></returns>
    private static bool IsTime(string value)
    {
        // The colon check keeps plain numbers such as 5, which TimeSpan would parse as days, out
        // of TIME; values that parse with a day part are rejected too.
        if (!value.Contains(':')) return false;
        return TimeSpan.TryParse(value, CultureInfo.InvariantCulture, out var timespan) && timespan.Days == 0;
    }
    private static bool IsDateTime(string value) => DateTime.TryParse(value, CultureInfo.InvariantCulture, DateTimeStyles.None, out _);
    /// <summary>
    /// Date only means the parsed value falls exactly on midnight, so a value written with 00:00
    /// also counts as a date.
    /// </summary>
    private static bool IsDateOnly(string value) => DateTime.TryParse(value, CultureInfo.InvariantCulture, DateTimeStyles.None, out var date) && date.Hour == 0 && date.Minute == 0 && date.Second == 0 && date.Millisecond == 0;
    private static bool IsBlob(string value)
    {
        // A 0x prefix and an even total length are required, so the hex part has whole bytes:
        // 0x1A2B passes and 0x1A2 fails, while 0x alone passes as an empty blob.
        if (!value.StartsWithSimple(@"0x") || value.Length % 2 != 0)
            return false;
        var span = value.AsSpan(2);
        for (var i = 0; i < span.Length; i++)
        {
            if (!Uri.IsHexDigit(span[i]))
                return false;
        }

        return true;
    }

    public override bool Read()
    {
        // At end of input the line is empty and Parse reports Invalid; the values are then cleared
        // to nulls before false is returned.
        var (status, fields) = ReadRecord();
        CreateValues(fields);
        return status != CsvRecordStatus.Invalid;
    }
    public bool SkipRecord()
    {
        // A true result means the buffer is used up and the stream returned no more characters.
        if (CheckLineReaderStatus()) return false;
        _ = ReadRecord();
        return true;
    }

    private (CsvRecordStatus, string[]) ReadRecord()
    {
        _line.Clear();
        var newLineChar = string.Empty;

        CsvRecordStatus status;
        string[] fields;
        do
        {
            // When a quoted field spans lines, the terminator of the previous physical line is put
            // back so the field keeps its line break; the whole accumulated text is then parsed
            // again.
            if (_line.Length > 0)
                _line.Append(newLineChar);
            newLineChar = ReadLine();
            (status, fields) = CsvRecord.Parse(_line, _csvOption.Delimiter, _csvOption.InnerQuoting);
        } while (status == CsvRecordStatus.Incomplete && !CheckLineReaderStatus());

        // Input that ends inside an open quote returns Incomplete with the fields parsed so far,
        // and Read still treats that as a row.
        _recordNo++;
        return (status, fields);
    }
    #region LineReader

    /// <summary>
    /// Break-points read into blocks that are scanned for custom delimiters.
    /// </summary>
    private readonly char[] _lineReadBuffer = new char[16384];
    private readonly string _rowDelimiter;
    /// <summary>
    /// _currentIndex and _lastIndex bound the unread part of _lineReadBuffer; CheckLineReaderStatus
    /// refills the buffer when they meet.
    /// </summary>
    private int _currentIndex;
    private int _lastIndex;
    private readonly bool _isDefaultLineFeed;
    /// <summary>
    /// Read a line depending of user defined line feed format - can be unix (\n) or windows (\r\n) or other.
    /// </summary>
    /// <returns>Line Feed char(s) that terminated the line.</returns>
    private string ReadLine()
    {
        return _isDefaultLineFeed ? ReadLineDefault() : ReadLineDtf();
    }
    /// <summary>
    /// ReadLine with default windows chars.
    /// </summary>
    private string ReadLineDefault()
    {
        while (true)
        {
            // At end of input an empty terminator is returned, and any partial last line stays in
            // _line.
            if (CheckLineReaderStatus()) return string.Empty;

            var remainingSpan = _lineReadBuffer.AsSpan(_currentIndex, _lastIndex - _currentIndex);
            var index = remainingSpan.IndexOfAny('\r', '\n');
            if (index < 0)                                  // meaning no line break found, so fill _line
            {
                // No break in this block, so the text is kept and the loop refills the buffer;
                // lines longer than 16384 chars are joined this way.
                _line.Append(remainingSpan);
                _currentIndex = _lastIndex;
                continue;
            }

            _line.Append(remainingSpan.Slice(0, index));
            _currentIndex += index + 1;
            // A lone LF, CRLF and a lone CR all end a line; the returned terminator is what
            // ReadRecord restores inside quoted fields.
            if (remainingSpan[index] == '\n')
                return "\n";
            // If the CR is the last char of the buffer, this check refills it, so a CRLF split
            // across two blocks is still one terminator.
            if (!CheckLineReaderStatus() && _lineReadBuffer[_currentIndex] == '\n')
            {
                _currentIndex++;
                return "\r\n";
            }
            return "\r";
        }
    }
    /// <summary>
    /// ReadLine with DefineTheFormat user defined chars
    /// </summary>
    private string ReadLineDtf()
    {
        var lineEnd = _rowDelimiter;
        // Comparing the delimiter's last char first, ignoring case, avoids a full suffix check on
        // most characters.
        var endLastChar = char.ToUpperInvariant(lineEnd[^1]);
        var currentLine = new StringBuilder(128);
        while (!CheckLineReaderStatus())
        {
            var c = _lineReadBuffer[_currentIndex++];
            currentLine.Append(c);
            if (char.ToUpperInvariant(c) == endLastChar && currentLine.Length >= _rowDelimiter.Length)
            {
                // last char in lineEnd is equal, now check the rest
                if (currentLine.EndsWithSimple(_rowDelimiter))
                {
                    // The delimiter is cut off: with delimiter ## the text a;b## leaves a;b. Input
                    // that ends without the delimiter keeps all the remaining text as the last
                    // line.
                    currentLine.Length -= _rowDelimiter.Length;    // reduce string amout of delimiter size
                    break;
                }
            }
        }
        _line.Append(currentLine);
        // The configured delimiter is returned even at end of input.
        return _rowDelimiter;
    }

    /// <summary>
    /// Returns a value indicating whether all lines are read and the eof or the specified stream has been reached.
    /// </summary>
    private bool CheckLineReaderStatus()
    {
        // Returns false while unread chars remain; only when the buffer is used up does it read
        // the next block, so callers may trigger a refill as a side effect.
        if (_currentIndex < _lastIndex) return false;

        _currentIndex = 0;
        _lastIndex = _streamReader.Read(_lineReadBuffer, 0, _lineReadBuffer.Length);
        return _lastIndex <= 0;
    }
    /// <summary>
    /// Reset the line reader - must be done before each read from new file.
    /// </summary>
    private void ResetStreamReader()
    {
        _currentIndex = 0;
        _lastIndex = 0;
    }
    #endregion LineReader

    #region Data Methods

    /// <summary>
    /// Grows to the widest row seen and never shrinks; slots past the current row are null.
    /// </summary>
    private object[] _values = [];

    public override object this[int index] => _values[index];

    public int ValueCount => _values.Length;
    /// <summary>
    /// Convert the <see cref="CsvRecord"/> to the cs record, from cs types to C# types. If no types are present the strings are taken. If the record has fewer values than 
    /// fields, the remaining <see cref="_values"/> will be <see langword="null"/>. If the record has more fields than fields <see cref="_values"/> will be expanded.
    /// </summary>
    /// <param name="record">Record read in as strings</param>
    private void CreateValues(string[] record)
    {
        // Set length of array, create new one copying all data.
        if (_values.Length < record.Length)
            ExpandValuesArray(record.Length);

        for (var i = 0; i < record.Length; i++)
        {
            var val = record[i];
            // Before detection every value is the raw string, so the header and the sample rows
            // are not converted.
            if (val is null)
                _values[i] = null;
            else if (!_typesDetected)
                _values[i] = val;
            else
            {
                // Parsing uses the same culture and number styles as detection, so sampled values
                // convert; for a BLOB the 0x prefix is skipped.
                var columntype = i < _columns.Count ? _columns[i].DataType.ColumnType : ColumnType.NTEXT;
                // An empty string becomes null for every non-text type but stays empty in text
                // columns.
                if (columntype is not ColumnType.NVARCHAR and not ColumnType.NTEXT && !val.HasContent())
                    _values[i] = null;
                else
                    _values[i] = columntype switch
                    {
                        ColumnType.BLOB => Convert.FromHexString(val.AsSpan(2)),
                        ColumnType.DATE => DateTime.Parse(val, CultureInfo.InvariantCulture),
                        ColumnType.DATETIME => DateTime.Parse(val, CultureInfo.InvariantCulture),
                        ColumnType.DECIMAL => decimal.Parse(val, NumberStyles.AllowLeadingWhite | NumberStyles.AllowTrailingWhite | NumberStyles.AllowLeadingSign | NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture),
                        ColumnType.DOUBLE => double.Parse(val, NumberStyles.Float, CultureInfo.InvariantCulture),
                        ColumnType.I4 => int.Parse(val, NumberStyles.Integer, CultureInfo.InvariantCulture),
                        ColumnType.I8 => long.Parse(val, NumberStyles.Integer, CultureInfo.InvariantCulture),
                        ColumnType.NTEXT => val,
                        ColumnType.TIME => TimeSpan.Parse(val, CultureInfo.InvariantCulture),
                        ColumnType.NVARCHAR => val,
                        _ => throw new SwitchExpressionException(columntype),
                    };
            }
        }
        // Slots beyond this row are nulled so values from a longer previous row do not carry into
        // it.
        for (var i = record.Length; i < _values.Length; i++)
            _values[i] = null;
    }
    /// <summary>
    /// Expand the array to hold all values. Values are kept during expansion.
    /// </summary>
    /// <param name="size">Minumum size of array</param>
    private void ExpandValuesArray(int size)
    {
        // Array.Resize keeps the existing values, and the new slots are null.
        if (_values.Length < size)
            Array.Resize(ref _values, size);
    }
    #endregion Data Methods

    #region Statics

    public static TableSizeInformation GetApproximateSize(IStorage storage, QualifiedName tableName, CsvOptions csvOptions, bool processAllRows = false)
    {
        long size = 0;
        long records = 0;
        try
        {
            // With getMeta false, header parsing and sampling are skipped, but the constructor has
            // already opened a reader.
            using var csvReader = new CsvReader(storage, tableName.FilePath, csvOptions, false);
            // Reopening resets _recordNo to zero, so a header row is counted below and subtracted
            // afterwards.
            csvReader.GetStreamReader();
            var fileStream = csvReader._fileStream;
            // Size is the stored byte length, which is the compressed length when the storage
            // compresses.
            size = fileStream.Length;

            // Skips records until end of input or, unless processAllRows is set, until
            // _fileDataInferring records have been consumed.
            do { } while (csvReader.SkipRecord() && (processAllRows || csvReader._fileDataInferring == 0 || csvReader._recordNo < csvReader._fileDataInferring));
            var linesAtBeginning = csvOptions.ColumnNamesInFirstRow is true ? 1 : 0;
            // One more skip tells whether the input has ended: if it has, the count is exact;
            // otherwise it is extrapolated from the bytes consumed.
            if (!csvReader.SkipRecord())
                records = csvReader._recordNo - linesAtBeginning;
            else
            {
                var sizeRead = fileStream.Position;
                // Rows scale with bytes: 1,000,000 bytes in total, 100,000 bytes read and 10,001
                // records including a header give 100,000 rows.
                records = (int)Math.Ceiling((decimal)size / sizeRead * (csvReader._recordNo - linesAtBeginning));
            }
        }
        catch (Exception e)
        {
            // Any failure is logged, and the values reached so far are returned.
            DebugLog(e);
        }

        return new TableSizeInformation
        {
            Name = tableName,
            Bytes = size,
            RecordCount = records
        };
    }
    #endregion Statics

    #region Columns

    /// <summary>
    /// Holds the longest length of a column in the file and the digits left and right of the decimal point of its numeric values.
    /// </summary>
    private sealed class ColumnStats
    {
        /// <summary>
        /// Longest non-empty value of the column, in characters.
        /// </summary>
        private int _maxLength;
        /// <summary>
        /// Most digits seen left of the point; _scale holds the most seen right of it.
        /// </summary>
        private int _precision;
        private int _scale;

        public int GetMaxLength() => _maxLength;
        public void SetMaxLength(int value) => _maxLength = value;
        public int GetPrecision() => _precision;
        public void SetPrecision(int value) => _precision = value;
        public int GetScale() => _scale;
        public void SetScale(int value) => _scale = value;
    }
    /// <summary>
    /// get a new <see cref="CsvColumn"/> with a given name
    /// </summary>
    /// <param name="name"></param>
    private CsvColumn GetCsvColumn(string name) => new(name, _engine);
    #endregion
}
