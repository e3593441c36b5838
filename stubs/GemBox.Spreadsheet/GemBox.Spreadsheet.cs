// Stand-in for GemBox.Spreadsheet, a commercial spreadsheet library that no registry serves. It holds
// only the classes and members that 006_MetaAdapter's Excel adapter calls (Dbs/Excel/NativeExcel:
// ExcelReader.cs, ExcelWriter.cs), written from those calls. It is a plain stand-in: a workbook lives in
// memory only (sheets, rows, cells and their values), and it cannot read or write .xls/.xlsx files, so
// ExcelFile.Load and ExcelFile.Save throw NotSupportedException, saying so. SetLicense takes the key and
// unlocks nothing: there is no licensed feature here.
using System.Collections;
using System.Globalization;

namespace GemBox.Spreadsheet;

public static class SpreadsheetInfo
{
    /// <summary>Takes the caller's licence key; the stand-in has nothing that a key unlocks.</summary>
    public static void SetLicense(string serialKey) { }
}

/// <summary>How a workbook file is read: the binary .xls or the .xlsx format.</summary>
public sealed class LoadOptions
{
    private LoadOptions() { }

    public static LoadOptions XlsDefault { get; } = new();

    public static LoadOptions XlsxDefault { get; } = new();
}

/// <summary>A workbook held in memory.</summary>
public sealed class ExcelFile
{
    private const string NoFiles =
        "GemBox.Spreadsheet is a stand-in on this machine: it holds workbooks in memory only and cannot read or write workbook files.";

    public bool AutomaticFormulaUpdate { get; set; } = true;

    public ExcelWorksheetCollection Worksheets { get; } = new();

    public static ExcelFile Load(string path, LoadOptions options) => throw new NotSupportedException(NoFiles);

    public void Save(string path) => throw new NotSupportedException(NoFiles);
}

public sealed class ExcelWorksheetCollection : IEnumerable<ExcelWorksheet>
{
    private readonly List<ExcelWorksheet> sheets = new();

    public ExcelWorksheet this[int index] => sheets[index];

    /// <summary>Appends an empty sheet with the given name.</summary>
    public ExcelWorksheet Add(string name)
    {
        var sheet = new ExcelWorksheet(name);
        sheets.Add(sheet);
        return sheet;
    }

    public IEnumerator<ExcelWorksheet> GetEnumerator() => sheets.GetEnumerator();

    IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
}

public sealed class ExcelWorksheet
{
    internal ExcelWorksheet(string name)
    {
        Name = name;
        Rows = new ExcelRowCollection();
        Cells = new CellRange(Rows);
    }

    public string Name { get; }

    public ExcelRowCollection Rows { get; }

    /// <summary>Cells by row and column index, both from 0.</summary>
    public CellRange Cells { get; }
}

/// <summary>
/// The rows of a sheet. Count is the number of rows up to the last one used; using a row (or a cell
/// in it) allocates it and the rows before it.
/// </summary>
public sealed class ExcelRowCollection
{
    private readonly List<ExcelRow> rows = new();

    public int Count => rows.Count;

    public ExcelRow this[int index]
    {
        get
        {
            ArgumentOutOfRangeException.ThrowIfNegative(index);
            while (rows.Count <= index) rows.Add(new ExcelRow());
            return rows[index];
        }
    }
}

public sealed class CellRange
{
    private readonly ExcelRowCollection rows;

    internal CellRange(ExcelRowCollection rows) => this.rows = rows;

    public ExcelCell this[int row, int column] => rows[row].Cells[column];
}

public sealed class ExcelRow
{
    private readonly List<ExcelCell> cells = new();

    internal ExcelRow()
    {
        AllocatedCells = cells.AsReadOnly();
        Cells = new RowCells(this);
    }

    /// <summary>The cells of the row up to the last one used.</summary>
    public IReadOnlyList<ExcelCell> AllocatedCells { get; }

    /// <summary>Cells by column index, from 0; using a cell allocates it and the cells before it.</summary>
    public RowCells Cells { get; }

    public sealed class RowCells
    {
        private readonly ExcelRow row;

        internal RowCells(ExcelRow row) => this.row = row;

        public ExcelCell this[int column]
        {
            get
            {
                ArgumentOutOfRangeException.ThrowIfNegative(column);
                while (row.cells.Count <= column) row.cells.Add(new ExcelCell(new CellColumn(row.cells.Count)));
                return row.cells[column];
            }
        }
    }
}

/// <summary>The column a cell stands in.</summary>
public sealed class CellColumn
{
    internal CellColumn(int index) => Index = index;

    public int Index { get; }
}

public sealed class CellStyle
{
    public string NumberFormat { get; set; } = string.Empty;
}

public enum CellValueType
{
    Null,
    Bool,
    Int,
    Double,
    DateTime,
    String,
    Error
}

public sealed class ExcelCell
{
    internal ExcelCell(CellColumn column) => Column = column;

    public CellColumn Column { get; }

    public CellStyle Style { get; } = new();

    public object? Value { get; set; }

    public void SetValue(string value) => Value = value;

    public void SetValue(bool value) => Value = value;

    public void SetValue(double value) => Value = value;

    public void SetValue(DateTime value) => Value = value;

    /// <summary>The kind of the value held; a value of no other kind counts as text.</summary>
    public CellValueType ValueType => Value switch
    {
        null => CellValueType.Null,
        bool => CellValueType.Bool,
        sbyte or byte or short or ushort or int or uint or long or ulong => CellValueType.Int,
        float or double or decimal => CellValueType.Double,
        DateTime => CellValueType.DateTime,
        _ => CellValueType.String
    };

    /// <summary>The value as text in the current culture, or null for an empty cell.</summary>
    public string? StringValue => Value is null ? null : Convert.ToString(Value, CultureInfo.CurrentCulture);

    /// <summary>The value as a date and time; throws InvalidCastException for a value of another kind.</summary>
    public DateTime DateTimeValue => (DateTime)Value!;
}
