/*
 * A table column carrying its zero-based SIARD position, which ToString shows; column Amount at
 * index 2 prints Amount-C2.
 */
using Meta;
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.Siard;

public class SiardColumn : TableColumn
{
    public int ColumnIndex { get; set; }
    public ColumnDataType? OriginalDataType { get; set; }
    public string? LobFolder { get; set; }

    public SiardColumn(string colName, IEngine engine) : base(colName, engine)
    {
    }

    public override string ToString()
    {
        return $"{Name}-C{ColumnIndex}";
    }
}
