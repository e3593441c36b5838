/*
 * Gives the spreadsheet engine its own column type on top of TableColumn.
 */
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.Excel;

public class ExcelColumn : TableColumn
{
    public ExcelColumn(string colName, IEngine engine) : base(colName, engine)
    {
    }
}
