/*
 * Writes the rows of a migrated table into a new single-sheet workbook held in memory. The
 * workbook is saved once, into the connection's database folder, under the sanitized table name
 * with an extension chosen by the Excel version. The constructor builds the workbook and an
 * optional header row. Each WriteRow call fills the row at the current index and advances it, and
 * Finish, which DisposeAsync also calls, saves the file, so nothing reaches disk before then.
 */
namespace MetaAdapter.Dbs.Excel.NativeExcel;

using Meta;
using Meta.Loader;
using System;
using Util;
using Util.Extensions;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using GemBox.Spreadsheet;
using System.IO;
using Meta.Engines;

public class ExcelWriter : Meta.Interfaces.IDirectDataWriter, IAsyncDisposable
{
    private readonly string         fileName;
    /// <summary>
    /// Next row to fill: 0, or 1 once a header row has been written.
    /// </summary>
    private int                     rowIndex;
    private ExcelFile               workbook;
    private ExcelWorksheet          worksheet;
    private readonly LoaderColumnInfo[] columnInfos;

    public ExcelWriter(ConnInfo info, QualifiedName tableName, LoaderColumnInfo[] columns)
    {
        SpreadsheetInfo.SetLicense(StringResolver.GetString(1332226353));
        this.columnInfos        = columns;
        // The table name is sanitized for use as a file name and placed under info.Database; the
        // next line appends the version's extension.
        this.fileName        = Path.Combine(info.Database, Util.Helpers.FileHelper.SanitizeFilename(tableName.ToString()));
        this.fileName        = this.GetFileName() + (info.ExcelVersion == ExcelVersion.Xls ? StringResolver.GetString(1332226467) : StringResolver.GetString(1332226487));
        CreateWorkbook();

        void CreateWorkbook()
        {
            this.SetWorkbook(new ExcelFile { AutomaticFormulaUpdate = false });
            this.SetWorksheet(this.GetWorkbook().Worksheets.Add(StringResolver.GetString(1332227678)));
            // A header row is written only when FirstRowColumns is set; data then starts at row 1.
            if (!info.FirstRowColumns)
                return;
            for (var i = 0; i < columns.Length; i++)
            {
                this.GetWorksheet().Cells[0, i].Value = columns[i].Name;
            }
            this.SetRowIndex(this.GetRowIndex() + 1);
        }
    }

    private string GetFileName()                                { return  this.fileName; }
    private int GetRowIndex()                                   { return  this.rowIndex; }
    private void SetRowIndex(int a)                             {  this.rowIndex = a; }
    private ExcelFile GetWorkbook()                             { return  this.workbook; }
    private void SetWorkbook(ExcelFile a)                       {  this.workbook = a; }
    private ExcelWorksheet GetWorksheet()                        { return  this.worksheet; }
    private void SetWorksheet(ExcelWorksheet a)                  {  this.worksheet = a; }
    private LoaderColumnInfo[] GetColumns()                    { return  this.columnInfos; }

    /// <summary>
    /// Value i goes to column i of the current row and is typed by the i-th LoaderColumnInfo, so
    /// values must line up with the columns given to the constructor. Null and DBNull leave the
    /// cell empty. The index advances even when every value is null, so output rows stay aligned
    /// with input rows.
    /// </summary>
    public ValueTask WriteRow(object[] values, long bytesRead)
    {
        for (var i = 0; i < values.Length; i++)
        {
            var v = values[i];
            if (v == null || v is DBNull)
                continue;
            var type = this.GetColumns()[i].DataType.Type;
            var cell = this.GetWorksheet().Cells[this.GetRowIndex(), i];
            switch (type)
            {
                case ColumnType.BLOB:
                    // Binary data is stored as hex text cut to the engine's maximum cell length.
                    var str = ((byte[])v).AsBytesHexString().SubstringLeft(ExcelEngine.MaxCellLength());
                    cell.SetValue(str);
                    break;
                case ColumnType.BOOLEAN:
                    cell.SetValue((bool)v);
                    break;
                case ColumnType.DOUBLE:
                    cell.SetValue(Convert.ToDouble(v));
                    break;
                case ColumnType.DATE:
                    WriteDateValue(cell, v);
                    break;
                case ColumnType.TIME:
                    // The time number format is applied before the value, so the cell displays as
                    // a time.
                    cell.Style.NumberFormat = StringResolver.GetString(1332227658);
                    WriteDateValue(cell, v);
                    break;
                case ColumnType.DATETIME:
                    WriteDateValue(cell, v);
                    break;
                case ColumnType.VARCHAR:
                case ColumnType.TEXT:
                    str = Convert.ToString(v).SubstringLeft(ExcelEngine.MaxCellLength());
                    cell.SetValue(str);
                    break;
                default:
                    // Column types without a case here, such as I4, throw
                    // SwitchExpressionException.
                    throw new SwitchExpressionException(type);
            }
        }
        this.SetRowIndex(this.GetRowIndex() + 1);
        return ValueTask.CompletedTask;
    }

    /// <summary>
    /// Saves the whole workbook at once; GemBox picks the file format from the extension. A later
    /// DisposeAsync saves the same file again.
    /// </summary>
    public ValueTask Finish()
    {
        this.GetWorkbook().Save(this.GetFileName());
        return ValueTask.CompletedTask;
    }

    public ValueTask DisposeAsync() => this.Finish();

    /// <summary>
    /// A TimeSpan is added to a fixed base day, so 2h30m is stored as that day at 02:30. A DateTime
    /// is stored unchanged, and any other type leaves the cell empty.
    /// </summary>
    internal static void WriteDateValue(ExcelCell a, object b)
    {
        switch (b)
        {
            case TimeSpan ts:
                a.SetValue(new DateTime(1900, 1, 1) + ts);
                break;
            case DateTime dt:
                a.SetValue(dt);
                break;
        }
    }
}
