/*
 * Lets an adapter export a table to file storage, with hooks to adjust exported column names and
 * types.
 */
using Meta.ConnInfos;
using Meta.FileStorage;
using Meta.Model;

using Util;
using Util.Extensions;

namespace Meta.Interfaces;

public interface IExportDatabase
{
  bool ShouldExport { get; }
  /// <summary>The storage the tables are exported to.</summary>
  StorageConnInfo ExportInfo { get; }
  Task<ResultTuple> ExportTable(QualifiedName tableName, QualifiedName tableNameTarget, IEnumerable<TableColumn> columns, DateTime timestamp, StorageTemperature temperature, string? wherePart);

  /// <summary>
  /// By default the name is returned unchanged and the data type comes back as dataType.Clone(),
  /// ignoring isExport.
  /// </summary>
  string SanitizeExportColumnName(string columnName) => columnName;

  ColumnDataType SanitizeExportColumnDataType(ColumnDataType dataType, bool isExport) => dataType.Clone();
}
