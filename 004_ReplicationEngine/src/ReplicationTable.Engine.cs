/*
 * The CREATE TABLE text that the engine's table-creation work item carries
 * (DiffTableDefinition's source schema, MetadataLoader.TargetWork.cs), which no file built. TableCreator runs
 * the whole statement first; when it fails it rebuilds the statement from the header
 * (GetTargetSchema), the per-column clauses and the closing text (GetSourceAlias).
 */
using Meta;
using Meta.Interfaces;
using Util.Extensions;

public sealed partial class ReplicationTable {

  private string createTableHeader;

  /// <summary>
  /// The CREATE TABLE statement of this table under the given target name: the selected columns'
  /// target definitions, then the generated table options (distribution, indexing, partitioning)
  /// when there are any. A MySQL-family target takes an auto-increment column only with a key on
  /// it, so there the column also gets the engine's temporary key, the one the DropMySqlTempIndexes
  /// stage names.
  /// </summary>
  public string GetSourceSchema(IDatabase database, QualifiedName name) {
    createTableHeader = $"CREATE TABLE {database.Expanded(name)} (";
    string columns = GetSelectedColumns().Select(static column => column.TargetColumn2).Where(static column => column != null)
      .Select(column => column.Ddl(database, true)).Join("," + Environment.NewLine);
    var incrementing = GetSelectedColumns().Select(static column => column.TargetColumn2).FirstOrDefault(static column => column?.Incrementing == true);
    if (database.Engine is Meta.Engines.MySqlEngine engine && incrementing != null) {
      columns += $",{Environment.NewLine}KEY {database.Expanded(engine.AutoIncrementIndexName(name))} ({database.Expanded(incrementing.Name)})";
    }
    string options = GeneratedDdl.HasContent() ? Environment.NewLine + GeneratedDdl : null;
    return $"{createTableHeader}{Environment.NewLine}{columns}{Environment.NewLine}{GetSourceAlias()}){options}";
  }

  /// <summary>
  /// The opening of the last statement GetSourceSchema built, up to the column list.
  /// </summary>
  public string GetTargetSchema() => createTableHeader;

  /// <summary>
  /// Text that closes the column list before its parenthesis; the columns carry their own
  /// constraints, so it is empty.
  /// </summary>
  public string GetSourceAlias() => string.Empty;
}
