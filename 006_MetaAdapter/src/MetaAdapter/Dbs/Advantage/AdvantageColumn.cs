/*
 * Advantage column that adds nothing to TableColumn.
 */
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.Advantage;

public class AdvantageColumn(string colName, IEngine engine) : TableColumn(colName, engine);
