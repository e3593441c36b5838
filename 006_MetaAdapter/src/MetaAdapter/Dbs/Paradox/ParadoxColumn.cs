/*
 * Gives Paradox tables their own TableColumn type, built from a column name and engine through the
 * base constructor.
 */
#nullable enable
using System;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.Paradox.NativeParadox;
using Index = Meta.Model.Index;

namespace MetaAdapter.Dbs.Paradox;

public class ParadoxColumn : TableColumn
{
    public ParadoxColumn(string colName, IEngine engine) : base(colName, engine)
    {
    }
}
