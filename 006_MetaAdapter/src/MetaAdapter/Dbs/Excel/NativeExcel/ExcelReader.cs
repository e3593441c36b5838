/*
 * Opens a workbook, picks one worksheet and exposes its rows through the BaseReader interface as a
 * forward-only cursor over a row index. The XLS or XLSX loader is chosen by file extension.
 * Choosing a sheet resets the record count and rebuilds the column list from row 0, using either
 * header texts or generated positional names, deduplicated to the engine's identifier length.
 * InferDataTypes then scans data rows to narrow each column's type and rewinds afterwards, so
 * reading starts at the first data row. Static helpers open a file only to list sheet names or
 * per-sheet record counts.
 */
using System.Data;
using Meta.FileStorage;
using MetaAdapter.Base.Readers;

namespace MetaAdapter.Dbs.Excel.NativeExcel;

using Meta;
using System;
using System.Runtime.CompilerServices;
using Meta.Deduplicator;
using GemBox.Spreadsheet;
using System.Linq;
using System.IO;
using System.Collections.Generic;
using Meta.Engines;

public class ExcelReader : BaseReader
{
    /// <summary>
    /// When true, row 0 holds the header: data rewinds skip it and it is not counted in
    /// RecordCount.
    /// </summary>
    private readonly bool firstRowHasNames;
    private readonly ExcelFile workbook;
    /// <summary>
    /// Highest row index that InferDataTypes scans: int.MaxValue means every row, and zero means no
    /// scan, with every column typed as text.
    /// </summary>
    private readonly int inferenceRowLimit;
    /// <summary>
    /// Holds only sheets with at least one row; WorksheetNames and GetRecordCount enumerate these,
    /// but SetSheet looks names up in the full collection.
    /// </summary>
    private readonly ExcelWorksheet[] worksheets;
    private ExcelWorksheet sheet;
    private readonly List<ExcelColumn> columns = new();
    /// <summary>
    /// Zero-based index of the current row in sheet; -1 means before the first row, so the first
    /// Read lands on row 0.
    /// </summary>
    private int rowIndex = -1;

    public ExcelReader(string fileName, FileDataOptions options, string sheetName = null)
    {
        // The license is set before any other GemBox call in this object.
        SpreadsheetInfo.SetLicense(StringResolver.GetString(1332226353));
        this.firstRowHasNames = options.ColumnNamesInFirstRow;
        // Every inferring mode other than the two listed scans up to row 100000.
        this.inferenceRowLimit = options.FileDataInferring switch
        {
            FileDataInferring.AllRows               => int.MaxValue,
            FileDataInferring.AllColumnsAreText     => 0,
            _                                       => 100000
        };
        this.workbook = LoadWorkbook(fileName);
        this.worksheets = this.workbook.Worksheets.Where(a => a.Rows.Count > 0).ToArray();
        // Runs last because it needs the workbook and firstRowHasNames, and it fills RecordCount
        // and the columns.
        this.SetSheet(sheetName);
    }

    /// <summary>
    /// Rebuilds columns from row 0 whether or not it is a header. With names, each cell's text is
    /// used; without them, a resolved prefix is joined to the 1-based column index, so the third
    /// cell gets 3. A sheet with no rows leaves the list empty.
    /// </summary>
    public void ReadColumns()
    {
        this.columns.Clear();
        // Rewind(true) leaves the index at -1, so the following Read lands on row 0.
        this.Rewind(true);
        if (!this.Read())
            return;
        string s;
        var engine = new ExcelEngine();
        var dupe    = new StringDeduplicator(engine.MaxIdentifierLength);
        // The column count equals the number of allocated cells in row 0.
        foreach (var c in this.CurrentRow().AllocatedCells)
        {
            s = this.firstRowHasNames ? ExcelReader.GetCellText(c) : $"{StringResolver.GetString(1332245399)}{c.Column.Index + 1}";
            // Repeated or over-long names are made unique and cut to MaxIdentifierLength.
            s           = dupe.GetDeduplicatedName(s);
            this.columns.Add(new(s, engine));
        }
    }

    /// <summary>
    /// Each column starts as Unknown. Its first non-null cell sets a type, and later cells can only
    /// widen it (I4 to DOUBLE, DATE or TIME to DATETIME) or demote it to TEXT, which is final. For
    /// example, the cells 5, 7.5 and "n/a" move a column from I4 to DOUBLE to TEXT. A final pass
    /// turns short text columns into sized VARCHAR.
    /// </summary>
    public void InferDataTypes()
    {
        if (this.inferenceRowLimit == 0)
        {
            // In this mode nothing is scanned, no VARCHAR sizing happens and the cursor is not
            // rewound.
            this.columns.ForEach(a => a.DataType = new(EngineType.Excel) { ColumnType = ColumnType.TEXT });
            return;
        }
        // Rewind(false) also consumes the header row, so the scan starts at the first data row.
        this.Rewind(false);
        this.columns.ForEach(a => a.DataType = new(EngineType.Excel) { ColumnType = ColumnType.Unknown });
        // Longest StringValue length per column, used later to size VARCHAR columns.
        var max = new int[this.columns.Count];
        // A DateTime whose date part equals this epoch carries only a time of day, so it is typed
        // TIME.
        var epoch = new DateTime(1899, 12, 31);
        while (this.Read())
        {
            if (this.rowIndex > this.inferenceRowLimit)
                break;
            var row = this.CurrentRow();
            for (var i = 0; i < this.columns.Count; i++)
            {
                if (row.AllocatedCells.Count < i)
                    continue;
                var c = row.Cells[i];
                var dt = this.columns[i].DataType;
                if (c.ValueType == CellValueType.Null)
                    continue;
                // The length is recorded before the TEXT check, so columns already typed as text
                // still get a width.
                max[i]   =  Math.Max(max[i], c.StringValue.Length);
                if (dt.ColumnType == ColumnType.TEXT)
                    continue;
                switch (dt.ColumnType)
                {
                    case ColumnType.Unknown:
                        switch (c.ValueType)
                        {
                            case CellValueType.Null:
                                continue;
                            case CellValueType.Bool:
                                dt.ColumnType = ColumnType.BOOLEAN;
                                continue;
                            case CellValueType.Int:
                                dt.ColumnType = ColumnType.I4;
                                continue;
                            case CellValueType.Double:
                                dt.ColumnType = ColumnType.DOUBLE;
                                continue;
                            case CellValueType.DateTime:
                            {
                                var d = c.DateTimeValue;
                                // A date equal to the epoch gives TIME, an exact midnight gives
                                // DATE, and anything else gives DATETIME.
                                dt.ColumnType = d.Date == epoch ?
                                    ColumnType.TIME :
                                    d.Hour == 0 && d.Minute == 0 && d.Second == 0 && d.Millisecond == 0 ?
                                        ColumnType.DATE :
                                        ColumnType.DATETIME;
                                continue;
                            }
                            case CellValueType.String:
                                dt.ColumnType = ColumnType.TEXT;
                                continue;
                            case CellValueType.Error:
                                dt.ColumnType = ColumnType.TEXT;
                                continue;
                        }
                        continue;
                    // An integer keeps I4 and a double widens the column; a bool, string, date or
                    // error makes it TEXT.
                    case ColumnType.I4:
                        switch (c.ValueType)
                        {
                            case CellValueType.Int:
                                continue;
                            case CellValueType.Double:
                                dt.ColumnType = ColumnType.DOUBLE;
                                continue;
                            default:
                                dt.ColumnType = ColumnType.TEXT;
                                continue;
                        }
                    case ColumnType.DOUBLE:
                        if (c.ValueType is CellValueType.Double or CellValueType.Int)
                            continue;
                        dt.ColumnType = ColumnType.TEXT;
                        continue;
                    // Another time-only value keeps TIME, a value with a real date promotes the
                    // column to DATETIME, and a non-date demotes it to TEXT.
                    case ColumnType.TIME:
                    {
                        if (c.ValueType != CellValueType.DateTime)
                            dt.ColumnType = ColumnType.TEXT;
                        else if (c.DateTimeValue.Date != epoch)
                            dt.ColumnType = ColumnType.DATETIME;
                        continue;
                    }
                    // The column stays DATE only while every value is at exact midnight.
                    case ColumnType.DATE:
                    {
                        dt.ColumnType = c.ValueType switch
                        {
                            CellValueType.DateTime when c.DateTimeValue.Hour == 0 && c.DateTimeValue.Minute == 0 &&
                                                        c.DateTimeValue.Second == 0 && c.DateTimeValue.Millisecond == 0
                                => ColumnType.DATE,
                            CellValueType.DateTime => ColumnType.DATETIME,
                            _ => ColumnType.TEXT
                        };
                        continue;
                    }
                    case ColumnType.DATETIME:
                        if (c.ValueType == CellValueType.DateTime)
                            continue;
                        dt.ColumnType = ColumnType.TEXT;
                        continue;
                    case ColumnType.BLOB:
                        if (c.ValueType != CellValueType.Error)
                            dt.ColumnType = ColumnType.TEXT;
                        break;
                }
            }
        }
        // A column that held only nulls becomes TEXT. A TEXT column of at most 2000 characters
        // becomes VARCHAR with its length rounded up to a multiple of 10: a longest value of 23
        // gives (23+9)/10*10 = 30, and a longest value of 0 gives 10. Longer text stays TEXT.
        for (var i = 0; i < this.columns.Count; i++)
        {
            var dt = this.columns[i].DataType;
            switch (dt.ColumnType)
            {
                case ColumnType.Unknown:
                    dt.ColumnType = ColumnType.TEXT;
                    continue;
                case ColumnType.TEXT when max[i] is <= 2000:
                    dt.ColumnType               = ColumnType.VARCHAR;
                    var n                       = (max[i] + 9) / 10 * 10;
                    dt.Precision                = n > 0 ? n : 10;
                    continue;
            }
        }
        // After this, the caller's next Read returns the first data row.
        this.Rewind(false);
    }

    /// <summary>
    /// With includeHeader the index only returns to -1. Without it, the header row is also consumed
    /// when firstRowHasNames is set, so the next Read yields data.
    /// </summary>
    private void Rewind(bool includeHeader)
    {
        this.rowIndex = -1;
        if (includeHeader)
            return;
        if (this.firstRowHasNames)
            this.Read();
    }

    public string[] WorksheetNames => this.worksheets.Select(a => a.Name).ToArray();

    /// <summary>
    /// A named sheet must exist, because First throws otherwise. With no name, the first non-empty
    /// sheet is used, else sheet 0. RecordCount subtracts the header and is clamped at zero, so 11
    /// rows with a header give 10. Columns are rebuilt here, but types are not re-inferred.
    /// </summary>
    public void SetSheet(string sheetName = null)
    {
        this.sheet = sheetName != null ?
            this.workbook.Worksheets.First(a => a.Name == sheetName) :
            this.workbook.Worksheets.FirstOrDefault(a => a.Rows.Count > 0) ?? this.workbook.Worksheets[0];
        var add = (this.firstRowHasNames ? -1 : 0);
        this.RecordCount = Math.Max(0, this.sheet.Rows.Count + add);
        this.ReadColumns();
    }

    /// <summary>
    /// The header flag is false because only names are needed; empty sheets are not listed.
    /// </summary>
    public static string[] ReadWorksheetNames(string fileName)
    {
        var options = new FileDataOptions(false);
        var reader = new ExcelReader(fileName, options);
        return reader.WorksheetNames;
    }

    public ExcelColumn[] Columns => this.columns.ToArray();

    public override string[] FieldNames => this.columns.Select(a => a.Name).ToArray();

    public override string GetDataTypeName(int i) => this.columns[i].DataType.TypeName;

    public override Type GetFieldType(int i) => this.columns[i].DataType.SystemType;

    /// <summary>
    /// Valid only after Read has moved the index to 0 or above.
    /// </summary>
    private ExcelRow CurrentRow() => this.sheet.Rows[this.rowIndex];

    /// <summary>
    /// Returns the raw cell value by column position from the current row.
    /// </summary>
    public override object this[int index] => this.CurrentRow().Cells[index].Value;

    /// <summary>
    /// One reader is reused and switched from sheet to sheet. Each SetSheet also rebuilds the
    /// columns, and empty sheets are absent because WorksheetNames filters them out.
    /// </summary>
    public static (string, long)[] GetRecordCount(string fileName, bool isFirstRowColumnNames)
    {
        var tuples = new List<(string, long)>();
        var options = new FileDataOptions(isFirstRowColumnNames);
        using var reader = new ExcelReader(fileName, options);
        foreach (var n in reader.WorksheetNames)
        {
            reader.SetSheet(n);
            tuples.Add((n, reader.RecordCount));
        }
        return tuples.ToArray();
    }

    protected override void Dispose(bool disposing)
    {
        this.Close();
    }

    /// <summary>
    /// The extension is lowercased and compared with one resolved string to select the XLS options;
    /// every other extension loads as XLSX.
    /// </summary>
    private static ExcelFile LoadWorkbook(string a) => Path.GetExtension(a).ToLowerInvariant() == StringResolver.GetString(1332226467)
        ? ExcelFile.Load(a, LoadOptions.XlsDefault) :
        ExcelFile.Load(a, LoadOptions.XlsxDefault);

    /// <summary>
    /// Advances the index and reports true until the index has reached the sheet's last row.
    /// </summary>
    public override bool Read()
    {
        if (this.rowIndex + 1 >= this.sheet.Rows.Count)
            return false;
        this.rowIndex++;
        return true;
    }

    public override void Close()
    {
    }

    /// <summary>
    /// Tries StringValue and then Value.ToString, and an exception from either is ignored. If both
    /// give null, the text falls back to the same generated positional name that ReadColumns uses.
    /// </summary>
    internal static string GetCellText(ExcelCell a)
    {
        string? b = null;
        try               { b = a.StringValue; }
        catch { }
        try               { b ??= a.Value?.ToString(); }
        catch { }
        return b ?? $"{StringResolver.GetString(1332245399)}{a.Column.Index + 1}";
    }
}
