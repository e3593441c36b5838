/*
 * Reads the InterBase/Firebird system tables through the shared OLE DB connection and fills the
 * model with tables, columns, indexes, foreign keys, triggers, procedures, views, domains,
 * generators and exceptions. Each Fetch method clears what it fills, runs one catalog query
 * through GetReader and walks the rows. The per-table and all-at-once variants share one SQL
 * builder and one row parser, which take a nullable Table. Row parsers find their table by name
 * with FindTable, so FetchTables must run first, and rows for tables that were not loaded are
 * dropped. Column types go through GetColumnType, which maps a few type codes itself and passes
 * the rest to the subclass's TypeToName.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading.Tasks;
using lcpi.data.oledb;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Util;
using Index = Meta.Model.Index;
using Constraint = Meta.Model.Constraint;

namespace MetaAdapter.Dbs.InterBase;

public abstract partial class BaseIbProviderDatabase : ParsingDatabase, IDatabaseList {
   #region Fields

   /// <summary>
   /// Keyed by trimmed RDB$FIELD_NAME and filled only by FetchDomains, which clears it first;
   /// Dictionary.Add throws ArgumentException if a name repeats.
   /// </summary>
   private readonly Dictionary<string, InterbaseDomain> _domains = new();
   /// <summary>
   /// Filled only by FetchExceptions, keyed by the trimmed exception name.
   /// </summary>
   private readonly Dictionary<string, InterbaseException> _exceptions = new();
   /// <summary>
   /// Filled only by FetchGenerators, keyed by the trimmed generator name.
   /// </summary>
   private readonly Dictionary<string, InterbaseGenerator> _generators = new();

   #endregion

   protected BaseIbProviderDatabase(Server parentServer, string name) : base(parentServer, name) {
   }

   /// <summary>
   /// Subclasses turn the raw RDB$FIELD_TYPE code, the connection dialect and the number read from
   /// RDB$FIELD_SCALE into a type name that ParseTypeName can read; it is called only from the
   /// default branch of GetColumnType.
   /// </summary>
   protected abstract string TypeToName(short fieldType, int dialect, long? subType);

   #region  IDatabase derivation

   #region Properties

   public override bool CanCreateBlankDatabase => true;

   public override bool CanReadAllMetadataAtOnce => true;

   /// <summary>
   /// Also used as the comparison mode for the constraint names built in FetchAllForeignKeys.
   /// </summary>
   public override IdentifierComparisonMode NameComparisonMode => IdentifierComparisonMode.UppercasedInsensitive;

   #endregion

   #region Methods

   /// <summary>
   /// Path.GetFullPath resolves a relative database path against the process working directory. The
   /// directory result is returned as is, and the database is created only when that result is Ok;
   /// the work runs synchronously and comes back as a completed task.
   /// </summary>
   public override Task<ResultTuple> CreateDatabaseAsync(ConnInfo info, Action<(string started, string succeeded)>? callback = null) {
      var r = Util.Helper.ForceCreateDirectory(Path.GetFullPath(info.Database));
      if (r.Ok) {
         InterbaseConn.CreateDatabase(info);
      }

      return Task.FromResult(r);

   }

   /// <summary>
   /// File.Delete raises no error when the file is already missing.
   /// </summary>
   public override void DropDatabase() {
      File.Delete(Info.Database);
   }

   /// <summary>
   /// Clears the table list and reads every relation name with its description, sorted by name.
   /// </summary>
   public override void FetchTables(bool includeViews) {
      ClearTables();
      // When includeViews is true, sysFlag is null and interpolates as an empty string, so only
      // the RDB$FLAGS condition filters rows.
      var sysFlag = includeViews ? null : $"AND (RF.RDB$SYSTEM_FLAG IS DISTINCT FROM 1)";
      var sql = $@"SELECT TRIM(RF.RDB$RELATION_NAME) AS RDB$RELATION_NAME, RF.RDB$DESCRIPTION
                  FROM RDB$RELATIONS RF
                  WHERE (RDB$FLAGS IS DISTINCT FROM 1) {sysFlag}
                  ORDER BY RF.RDB$RELATION_NAME";
      using var rdr = GetReader(sql);
      while (rdr.Read()) {
         // A null relation name is skipped before the string cast, which would otherwise throw.
         if (rdr[0] is DBNull) continue;
         // Catalog names can carry trailing blanks, so they are trimmed before lookup by name.
         var table = AddTable(new QualifiedName(((string)rdr[0]).Trim(), false));
         table.Comment = rdr[1].ToString()?.TrimEnd();
      }
   }

   /// <summary>
   /// The query sorts by field position, so columns are added in their declared order.
   /// </summary>
   public override void FetchSingleTableColumns(Table table, bool includeViews) {
      table.ClearColumns();
      var sql = GetFieldSql(table);
      using var rdr = GetReader(sql);
      while (rdr.Read()) {
         var fieldName = ((string)rdr["RDB$FIELD_NAME"]).Trim();
         var column = table.AddColumn(fieldName);
         FetchColumnData(column, rdr);
      }
   }

   /// <summary>
   /// Columns of every table are cleared first. Rows whose relation isn't in Tables are skipped, so
   /// Tables must already be filled by FetchTables.
   /// </summary>
   public override void FetchAllTableColumnsAtOnce() {
      Tables.ForEach(t => t.ClearColumns());
      var sql = GetFieldSql(null);
      using var rdr = GetReader(sql);
      while (rdr.Read()) {
         var relationName = ((string)rdr["RDB$RELATION_NAME"]).Trim();
         var fieldName = ((string)rdr["RDB$FIELD_NAME"]).Trim();
         var table = FindTable(relationName);
         if (table == null) continue;
         var column = table.AddColumn(fieldName);
         FetchColumnData(column, rdr);
      }
   }

   private string GetFieldSql(Table? table) {
      // Single quotes in the table name are doubled for the SQL literal, e.g. O'NEIL becomes
      // O''NEIL.
      var tableFilter = table != null ? @$"AND (RF.RDB$RELATION_NAME = '{table.Name.Name.Replace("'", "''")}')" : string.Empty;
      // On Firebird 3 or later the dimension count is counted from RDB$FIELD_DIMENSIONS rows;
      // otherwise FF.RDB$DIMENSIONS is read directly.
      var nestedDims = this.ParentServer.Engine.Type == EngineType.Firebird && MajorVersion >= 3 ? @"(SELECT COUNT(*) 
                        FROM RDB$FIELD_DIMENSIONS AS D 
                        WHERE FF.RDB$FIELD_NAME = D.RDB$FIELD_NAME) AS RDB$DIMENSIONS" : @"FF.RDB$DIMENSIONS";
      // Sorting by relation and then position keeps each table's columns together and in order.
      // FetchColumnData relies on that when it reads consecutive rows as further array dimensions.
      return $@"  SELECT TRIM(RF.RDB$RELATION_NAME) AS RDB$RELATION_NAME, FF.RDB$FIELD_TYPE, FF.RDB$FIELD_LENGTH, FF.RDB$FIELD_SCALE, FF.RDB$FIELD_SUB_TYPE, 
                         FF.RDB$SEGMENT_LENGTH, 
                         TRIM(RF.RDB$FIELD_NAME) AS RDB$FIELD_NAME, RF.RDB$FIELD_POSITION AS RF_POSITION, RF.RDB$DESCRIPTION AS RF_DESCRIPTION, 
                         RF.RDB$NULL_FLAG, RF.RDB$DEFAULT_SOURCE, RF.RDB$BASE_FIELD,
                         RF.RDB$COMPUTED_SOURCE, FF.RDB$COMPUTED_SOURCE AS FF_COMPUTED_SOURCE, FF.RDB$DEFAULT_SOURCE AS FF_DEFAULT_SOURCE, 
                        TRIM(FF.RDB$FIELD_NAME) AS RDB$FIELD_SOURCE, 
                        F_CS.RDB$CHARACTER_SET_NAME AS RF_CHARSET,
                        F_CS.RDB$CHARACTER_SET_QUOTED AS RF_CHARSET_QUOTED, 
                        F_OL.RDB$COLLATION_NAME AS RF_COLLATION,
                        {nestedDims},
                        FF.RDB$DIMENSIONS AS FF_DIMENSION,
                         G.*, 
                        F_CS.RDB$CHARACTER_SET_QUOTED, 
                        F_OL.RDB$COLLATION_NAME,
                        RF.RDB$DESCRIPTION AS RF_DESCRIPTION, 
                        RF.RDB$GENERATOR_NAME
                  FROM RDB$RELATION_FIELDS RF
                  JOIN RDB$RELATIONS R ON RF.RDB$RELATION_NAME = R.RDB$RELATION_NAME 
                  JOIN RDB$FIELDS FF ON FF.RDB$FIELD_NAME = RF.RDB$FIELD_SOURCE
                  LEFT OUTER JOIN RDB$COLLATIONS F_OL ON FF.RDB$COLLATION_ID = F_OL.RDB$COLLATION_ID AND FF.RDB$CHARACTER_SET_ID = F_OL.RDB$CHARACTER_SET_ID
                  LEFT OUTER JOIN RDB$CHARACTER_SETS F_CS ON FF.RDB$CHARACTER_SET_ID = F_CS.RDB$CHARACTER_SET_ID
                  LEFT OUTER JOIN RDB$GENERATORS AS G ON RF.RDB$GENERATOR_NAME = G.RDB$GENERATOR_NAME
                  WHERE (R.RDB$SYSTEM_FLAG IS DISTINCT FROM 1) {tableFilter}
                  ORDER BY RF.RDB$RELATION_NAME, RF.RDB$FIELD_POSITION";
   }

   /// <summary>
   /// Reads one column row into the column: flags, comment, type, default, computed expression,
   /// user type and array bounds. For multi-dimension arrays it advances the shared reader itself,
   /// so the calling loop continues after the rows it consumed.
   /// </summary>
   private void FetchColumnData(TableColumn column, IDataReader rdr) {
      // Incrementing is taken from RDB$NULL_FLAG here, and NotNull from RF_NOT_NULL; a null value
      // counts as false for both.
      var incrementing = (rdr["RDB$NULL_FLAG"].ToNullableBoolean() ?? false);
      var notnull = (rdr["RF_NOT_NULL"].ToNullableBoolean() ?? false);
      var sDefVal = rdr["RF_DEFAULT"].ToNullableString()?.Trim();
      var sComp = rdr["RF_COMPUTED"].ToNullableString()?.Trim();
      var sUserType = rdr["RF_BASE_FIELD"].ToNullableString()?.Trim();
      var sComment = rdr["RF_DESCRIPTION"].ToNullableString()?.TrimEnd();

      column.Incrementing = incrementing;
      column.NotNull = notnull;
      column.Comment = sComment;

      // Passes the reader's field names so GetColumnType can test for the optional RF_PRECISION
      // column before it indexes it.
      GetColumnType(rdr, column, ReaderFieldNames(rdr));

      if (sDefVal != null) {
         // Strips the eight-character prefix, e.g. "DEFAULT 'N'" becomes "'N'".
         if (sDefVal.StartsWithSimple("DEFAULT ")) {
            sDefVal = sDefVal.Substring(8);
         }
         // This runs after GetColumnType because the default is parsed against the column type
         // that call sets.
         column.Default = Engine.ParseDefaultValue(sDefVal, column.DataType.ColumnType);
      }

      column.ComputeExpression = sComp;
      // Base-field names starting with RDB$ are not kept as a user type; a name such as D_AMOUNT
      // is kept.
      if (sUserType != null && !sUserType.StartsWithSimple("RDB$")) {
         column.DataType.UserTypeName = new QualifiedName(sUserType, false);
      }

      // The first row supplies the dimension count and the bounds of one dimension. With
      // Dimensions = 3, the loop calls Read twice more and takes the bounds of the other two
      // dimensions from the next two rows.
      if (rdr["RF_DIMENSION"] is not DBNull) {
         column.Dimensions = Convert.ToInt32(rdr["RF_DIMENSION"]);
         // The same dims value is refilled and added once per dimension, keyed by the
         // RDB$DIMENSION number.
         TableColumn.ArrayBounds dims = default;
         dims.LowerBound = Convert.ToInt32(rdr["RDB$LOWER_BOUND"]);
         dims.UpperBound = Convert.ToInt32(rdr["RDB$UPPER_BOUND"]);

         column.ColumnArray.Add(Convert.ToInt32(rdr["RDB$DIMENSION"]), dims);
         for (int j = 1; j < column.Dimensions; j++) {
            rdr.Read();
            dims.LowerBound = Convert.ToInt32(rdr["RDB$LOWER_BOUND"]);
            dims.UpperBound = Convert.ToInt32(rdr["RDB$UPPER_BOUND"]);
            column.ColumnArray.Add(Convert.ToInt32(rdr["RDB$DIMENSION"]), dims);
         }
      }
   }

   /// <summary>
   /// Passing null makes FetchIndexData resolve each row's table by name.
   /// </summary>
   public override void FetchAllIndexesAtOnce() {
      Tables.ForEach(t => t.ClearIndexes());
      var sql = GetIndexSql(null);
      using var rdr = GetReader(sql);
      while (rdr.Read()) {
         FetchIndexData(null, rdr);
      }
   }

   public override void FetchSingleTableIndexes(Table table) {
      table.ClearIndexes();
      var sql = GetIndexSql(table);
      using var rdr = GetReader(sql);
      while (rdr.Read()) {
         FetchIndexData(table, rdr);
      }
   }

   /// <summary>
   /// Each row is one index segment. GetOrAddIndex gathers rows that share an index name into one
   /// Index and adds columns in row order; the type is recomputed on every row.
   /// </summary>
   private void FetchIndexData(Table? table, IDataReader rdr) {
      var tblName = rdr["RDB$RELATION_NAME"].ToString()?.Trim();
      var idxName = rdr["RDB$INDEX_NAME"].ToString()?.Trim();
      var cnstName = rdr["RDB$CONSTRAINT_NAME"].ToNullableString();
      var unique = rdr["RDB$UNIQUE_FLAG"].ToNullableInteger() ?? 0;
      var direction = rdr["RDB$DIRECTION"].ToNullableInteger() ?? 0;
      var fldName = rdr["RDB$FIELD_NAME"].ToString()?.Trim();

      // Per-table calls pass their table; all-at-once calls resolve it by name and drop rows for
      // tables that were not loaded.
      table ??= FindTable(tblName);
      if (table is null) return;
      var index = table.GetOrAddIndex(idxName);
      // Only the literal constraint name "PRIMARY KEY" marks a primary index. Otherwise a unique
      // flag of 1 gives Unique, and anything else, including null read as 0, gives a plain Index.
      if (cnstName == "PRIMARY KEY") {
         index.Type = IndexType.Primary;
      } else {
         index.Type = unique == 1 ? IndexType.Unique : IndexType.Index;
      }

      // Direction 1 is descending; 0 or null is ascending.
      var direct = direction == 1 ? Index.IndexDirection.Descending : Index.IndexDirection.Ascending;
      index.AddColumn(fldName, direct);
   }

   private static string GetIndexSql(Table? table) {
      // A null filter interpolates as an empty string, which leaves the query unfiltered.
      var sFFilter = table != null ? $@"AND (RF.RDB$RELATION_NAME = '{table.Name.Name.Replace("'", "''")}')" : null;
      return @$"SELECT TRIM(RF.RDB$RELATION_NAME) AS RDB$RELATION_NAME, RF.RDB$INDEX_NAME, RF.RDB$FOREIGN_KEY, RF.RDB$UNIQUE_FLAG, 
                       IE.RDB$FIELD_NAME, IE.RDB$FIELD_POSITION, IE.RDB$DESCRIPTION, IE.RDB$DESCRIPTION,C.RDB$CONSTRAINT_NAME, r.RDB$DESCRIPTION, 
                       RF.RDB$INDEX_INACTIVE, RF.RDB$DESCRIPTION, RF.RDB$EXPRESSION_SOURCE, RF.RDB$STATISTICS, RF.RDB$DEACTIVATE, RF.RDB$EXPRESSION_INDEX, 
                       RF.RDB$SEGMENT_COUNT, IE.RDB$FIELD_POSITION, IE.RDB$FIELD_NAME, IE.RDB$FIELD_POSITION, RF.RDB$INDEX_TYPE, RF.RDB$DEACTIVATE,
                       RF.RDB$CONDITION_SOURCE, IE.RDB$DESCRIPTION, R.RDB$CONSTRAINT_NAME, IE.RDB$DESCRIPTION, C.RDB$INDEX_NAME, C.RDB$ENTRY_NUMBER, RF.RDB$SEGMENT_COUNT
                  FROM RDB$INDEX_SEGMENTS AS IE,
                       RDB$INDICES AS RF 
                  LEFT OUTER JOIN RDB$RELATION_CONSTRAINTS R ON RF.RDB$INDEX_NAME = R.RDB$INDEX_NAME AND RF.RDB$RELATION_NAME = R.RDB$RELATION_NAME
                  LEFT OUTER JOIN RDB$CHECK_CONSTRAINTS C ON C.RDB$CONSTRAINT_NAME = R.RDB$CONSTRAINT_NAME
                  WHERE (R.RDB$SYSTEM_FLAG IS DISTINCT FROM 1) {sFFilter} 
                  ORDER BY RF.RDB$RELATION_NAME";
   }

   /// <summary>
   /// Lists indexes that back no relation constraint and are not system indexes. IndexInfos is
   /// reset and refilled, and an array copy of it is returned.
   /// </summary>
   public override TableIndexInfo[] FetchAllIndexes() {
      IndexInfos.Clear();
      const string sql = @"SELECT RDB$INDICES.RDB$INDEX_NAME, RDB$INDICES.RDB$RELATION_NAME
                           FROM RDB$INDICES
                           WHERE (RDB$INDICES.RDB$INDEX_NAME NOT IN (SELECT C.RDB$INDEX_NAME
                              FROM RDB$RELATION_CONSTRAINTS AS C)) AND 
                              (RDB$INDICES.RDB$SYSTEM_FLAG IS DISTINCT FROM 1) 
                           ORDER BY RDB$INDICES.RDB$INDEX_NAME";

      using var rdr = GetReader(sql, 0);
      while (rdr.Read()) {
         IndexInfos.Add(new TableIndexInfo {
            IndexName = rdr["RDB$INDEX_NAME"].ToString()?.TrimEnd(),
            TableName = new QualifiedName(rdr["RDB$RELATION_NAME"].ToString()?.TrimEnd(), false)
         });
      }

      return IndexInfos.ToArray();
   }

   /// <summary>
   /// Constraints of every table are cleared first, and each row is then matched to its table by
   /// name.
   /// </summary>
   public override void FetchAllConstraintsAtOnce() {
      Tables.ForEach(t => t.ClearConstraints());
      var sql = GetConstraintSql(null);
      using var rdr = GetReader(sql);
      while (rdr.Read()) {
         FetchConstraintData(null, rdr);
      }
   }

   public override void FetchSingleTableConstraints(Table table) {
      table.ClearConstraints();
      var sql = GetConstraintSql(table);
      using var rdr = GetReader(sql);
      while (rdr.Read()) {
         FetchConstraintData(table, rdr);
      }
   }

   /// <summary>
   /// Each row is one foreign key segment. The row at field position 0 creates the constraint and
   /// later positions look it up by name, so the position-0 row must be read before the others of
   /// the same constraint.
   /// </summary>
   private void FetchConstraintData(Table? table, IDataReader rdr) {
      var fkPos = Convert.ToInt32(rdr["RDB$FIELD_POSITION"]);
      var cnstName = ((string)rdr["RETIC_CONSTRAINT_NAME"]).Trim();
      var tblName = ((string)rdr["RDB$RELATION_NAME"]).Trim();

      table ??= FindTable(tblName);
      // Rows whose table isn't loaded are ignored.
      if (table is null) return;
      var constraint = fkPos == 0 ? table.AddConstraint(cnstName) : table.FindConstraint(cnstName);
      constraint.Type = ConstraintType.ForeignKey;
      // If the relation named in RETIC_RELATION_NAME isn't in Tables, a plain Exception is thrown
      // and the rest of the fetch stops.
      var ft = FindTable(((string)rdr["RETIC_RELATION_NAME"]).Trim());
      if (ft is null) {
         throw new Exception("foreign table is null");
      }

      constraint.ForeignTableName = ft.Name;

      // The first column name comes from SEGIS, the segments of the UNIQUE constraint's index. The
      // second comes from SEGMEN, the segments of the foreign key's index.
      constraint.AddFkColumn(((string)rdr["SEGIS_FIELD_NAME"]).Trim(), ((string)rdr["SEGMEN_FIELD_NAME"]).Trim());
      var delRule = Util.Helper.AsString(rdr["RFC_DELETE_RULE"]);
      var updRule = Util.Helper.AsString(rdr["RFC_UPDATE_RULE"]);
      // Rule text such as CASCADE is parsed into the model's action for delete and update.
      constraint.DeleteAction = Constraint.ParseForeignKeyActionWithoutRestrict(delRule);
      constraint.UpdateAction = Constraint.ParseForeignKeyActionWithoutRestrict(updRule);
   }

   private static string GetConstraintSql(Table? table) {
      // The optional table filter is matched against SEGMEN's relation name, with quotes doubled.
      var s = table != null ? $@"AND (SEGMEN.RDB$RELATION_NAME = '{table.Name.Name.Replace("'", "''")}')" : null;
      return @$"SELECT RETIC.RDB$RELATION_NAME, RETIC.RDB$CONSTRAINT_NAME, RETIC_FC.RDB$RELATION_NAME, 
                     RETIC_F.RDB$FIELD_NAME, RETIC_P.RDB$FIELD_NAME, RFC.RDB$UPDATE_RULE, RFC.RDB$DELETE_RULE, RFC.RDB$MATCH_OPTION, 
                     SEGMEN.RDB$FIELD_POSITION, RETIC_FC.RDB$CONSTRAINT_NAME AS RETIC_CONSTRAINT_NAME, RETIC_FC.RDB$RELATION_NAME AS RETIC_RELATION_NAME, 
                     RFC.RDB$CONST_NAME_UQ, SEGMEN.RDB$FIELD_NAME AS SEGMEN_FIELD_NAME, SEGIS.RDB$FIELD_NAME AS SEGIS_FIELD_NAME 
               FROM RDB$RELATION_CONSTRAINTS AS RETIC, 
                    RDB$INDEX_SEGMENTS AS SEGIS, 
                    RDB$INDEX_SEGMENTS AS SEGMEN, 
                    RDB$RELATION_CONSTRAINTS AS RETIC_FC, 
                    RDB$REF_CONSTRAINTS AS RFC, 
                    RDB$RELATION_CONSTRAINTS AS RETIC_P
               WHERE (RETIC.RDB$CONSTRAINT_TYPE = 'UNIQUE') AND (RETIC.RDB$INDEX_NAME = SEGIS.RDB$INDEX_NAME)                 
                     AND (SEGMEN.RDB$INDEX_NAME = RETIC_FC.RDB$INDEX_NAME) AND (RFC.RDB$CONSTRAINT_NAME = RETIC_FC.RDB$CONSTRAINT_NAME)
                     AND (RETIC_FC.RDB$CONSTRAINT_TYPE = 'FOREIGN KEY') AND (RFC.RDB$CONST_NAME_UQ = RETIC_P.RDB$CONSTRAINT_NAME) 
                     {s}
               ORDER BY RETIC.RDB$RELATION_NAME, RETIC.RDB$CONSTRAINT_NAME";
   }

   /// <summary>
   /// Lists each foreign key with its owning table (RETIC_FC) and the table holding the referenced
   /// primary key or unique constraint (RETIC), excluding system relations. FkInfos is reset and
   /// refilled, and an array copy is returned.
   /// </summary>
   public override TableFkInfo[] FetchAllForeignKeys() {
      FkInfos.Clear();

      const string sql = @"SELECT RETIC_FC.RDB$CONSTRAINT_NAME, RETIC_FC.RDB$RELATION_NAME, RETIC.RDB$RELATION_NAME
                           FROM RDB$RELATION_CONSTRAINTS AS RETIC, 
                                RDB$REF_CONSTRAINTS AS RFC, 
                                RDB$RELATION_CONSTRAINTS AS RETIC_FC, 
                                RDB$RELATIONS AS R
                           WHERE (RFC.RDB$CONST_NAME_UQ = RETIC.RDB$CONSTRAINT_NAME) 
                               AND (R.RDB$RELATION_NAME = RETIC_FC.RDB$RELATION_NAME)
                               AND (RETIC.RDB$CONSTRAINT_TYPE IN ('PRIMARY KEY', 'UNIQUE')) 
                               AND (RFC.RDB$CONSTRAINT_NAME = RETIC_FC.RDB$CONSTRAINT_NAME)
                               AND (RETIC_FC.RDB$CONSTRAINT_TYPE = 'FOREIGN KEY') 
                               AND (R.RDB$SYSTEM_FLAG IS DISTINCT FROM 1)
                           ORDER BY RETIC_FC.RDB$RELATION_NAME";

      using var rdr = GetReader(sql, 0);
      while (rdr.Read()) {
         var relationName = new QualifiedName(rdr[1].ToString()?.TrimEnd(), false);
         var refRelationName = new QualifiedName(rdr[2].ToString()?.TrimEnd(), false);
         // The constraint name uses NameComparisonMode, while both table names are built with
         // false.
         var constraintName = new QualifiedName(rdr[0].ToString()?.TrimEnd(), NameComparisonMode);

         FkInfos.Add(new TableFkInfo { ConstraintName = constraintName, TableName = relationName, ForeignTableName = refRelationName });
      }

      return FkInfos.ToArray();
   }

   /// <summary>
   /// Builds the text that follows the index name, e.g. a unique index on ID and NAME descending
   /// gives " UNIQUE (ID, NAME DESC)". A plain index gives "  (ID)". IsPrimary is checked before
   /// IsUnique.
   /// </summary>
   public override string GetIndexDdl(Index index) {
      var unique = index.IsPrimary switch {
         true => "PRIMARY KEY",
         _ when index.IsUnique => "UNIQUE",
         _ => string.Empty
      };
      var sbCols = new StringBuilder();
      for (var c = 0; c < index.Columns.Length; c++) {
         if (c > 0) sbCols.Append(", ");
         sbCols.Append($"{Expanded(new QualifiedName(index.Columns[c].Name, false))}");
         if (index.Columns[c].SortDirection == Index.IndexDirection.Descending) sbCols.Append(" DESC");
      }

      return $" {unique} ({sbCols})";
   }

   #endregion

   #endregion

   #region Methods

   /// <summary>
   /// Reads all non-system triggers and builds their CREATE TRIGGER text. Tables must be loaded
   /// first because each trigger is tied to its table by name.
   /// </summary>
   protected void FetchTriggers() {
      ClearTriggers();
      var sqlTr = $@"SELECT TRIM(RDB$TRIGGER_NAME) AS RDB$TRIGGER_NAME, TRIM(RDB$RELATION_NAME) AS RDB$RELATION_NAME, RDB$ENTRY_NUMBER, RDB$TRIGGER_TYPE, RDB$TRIGGER_SOURCE, RDB$TRIGGER_SEQUENCE, RDB$TRIGGER_INACTIVE
                     FROM RDB$TRIGGERS WHERE (RDB$SYSTEM_FLAG IS DISTINCT FROM 1)";

      using var rd = GetReader(sqlTr);
      while (rd.Read()) {
         var trgSrc = Util.Helper.AsString(rd["RDB$TRIGGER_SOURCE"]);
         // Triggers whose source begins with ALTER, in any case and after trimming, are skipped.
         if (trgSrc.ToUpper().Trim().StartsWith("ALTER")) continue;
         var trgName = Util.Helper.AsString(rd["RDB$TRIGGER_NAME"]).Trim();
         var tabName = Util.Helper.AsString(rd["RDB$RELATION_NAME"]).Trim();
         // The trigger is added before its table is looked up. When the table isn't found, it
         // stays in the list with only its name and the current time set.
         var trigger = AddTrigger(new QualifiedName(trgName, false), DateTime.Now, DateTime.Now);
         var prevTable = FindTable(tabName);
         if (prevTable is null) continue;
         trigger.TableName = prevTable.Name;
         trigger.IsDisabled = Convert.ToBoolean(rd["RDB$TRIGGER_INACTIVE"]);
         trigger.SequenceNumber = Convert.ToInt32(rd["RDB$TRIGGER_SEQUENCE"]);
         // The raw type is shifted by one before bit decoding, e.g. raw 1 becomes 2 (binary 10).
         var trgType = Convert.ToInt32(rd["RDB$TRIGGER_TYPE"]) + 1;
         GetTriggerAction(trgType, trigger);
         trigger.TriggerTime = GetTriggerTime(trgType);
         trigger.Body = trgSrc;


         // The definition uses expanded names, the time text from StrTime and the formatted
         // activation list.
         trigger.Definition = CreateTriggerDdl(Expanded(trigger.Name), Expanded(trigger.TableName), trigger.IsDisabled, trigger.StrTime,
            SqlGenerator.FormatTriggerActivation(trigger.ActivatesOn),
            trigger.SequenceNumber, trigger.Body);
      }
   }

   /// <summary>
   /// Produces, for example, "CREATE TRIGGER", then "T1 FOR EMP", "ACTIVE BEFORE INSERT", "POSITION
   /// 0", the body and ";" on separate lines, ending with a blank line.
   /// </summary>
   public static string CreateTriggerDdl(string triggerName, string tableName, bool isDisabled, string trigTime, string trigActivates, int seqNum, string body) {
      var trig = new StringBuilder("CREATE TRIGGER ");
      trig.AppendLine();
      trig.AppendLine($@"{triggerName} FOR {tableName}");
      trig.Append(isDisabled ? "INACTIVE " : "ACTIVE ");
      trig.Append($@"{trigTime} {trigActivates}{Environment.NewLine}");
      trig.Append($@"POSITION {seqNum}{Environment.NewLine}");
      trig.Append($@"{body}{Environment.NewLine}");
      trig.AppendLine(";");
      trig.Append(Environment.NewLine);
      return trig.ToString();
   }

   /// <summary>Returns the time the trigger is active (before or after)</summary>
   /// <param name="trigType">Internal code which specifies when and for what type of modification the trigger is invoked</param>
   private static TriggerTime GetTriggerTime(int trigType) {
      // Only the last binary digit decides: raw type 1 becomes 2 ("10"), giving BeforeStatement,
      // and raw type 2 becomes 3 ("11"), giving AfterStatement.
      var binaryStr = Convert.ToString(trigType, 2);
      if (binaryStr[binaryStr.Length - 1] != '0') {
         return TriggerTime.AfterStatement;
      }

      return TriggerTime.BeforeStatement;
   }

   /// <summary>Gets the action the trigger performs</summary>
   /// <param name="trigType">Internal code which specifies when and for what type of modification the trigger is invoked</param>
   /// <param name="trig">Trigger instance being parsed</param>
   private static void GetTriggerAction(int trigType, Trigger trig) {
      // The code is padded to 8 digits and split into the pairs above the lowest bit. Raw 1
      // becomes 2 ("00000010"), whose lower pair "01" gives Insert. Raw 3 becomes 4, whose lower
      // pair "10" gives Update. Raw 5 becomes 6, whose lower pair "11" gives Delete.
      var binaryStr = Convert.ToString(trigType, 2).PadLeft(8, '0');
      var opLower = binaryStr.Substring(binaryStr.Length - 3, 2);
      var opMiddle = binaryStr.Substring(binaryStr.Length - 5, 2);
      var opTemp = binaryStr.Substring(binaryStr.Length - 7, 2);
      EnableTriggerActions(opLower, trig);
      // The middle and upper pairs are applied only when they are nonzero, because
      // EnableTriggerActions has no arm for 0; the lower pair is always applied.
      if (GetTriggerCode(opMiddle) > 0) EnableTriggerActions(opMiddle, trig);
      if (GetTriggerCode(opTemp) > 0) EnableTriggerActions(opTemp, trig);
   }

   public override DbCommandBuilder GetCommandBuilder(DbDataAdapter adapter) {
      // The cast throws InvalidCastException if the adapter isn't an OleDbDataAdapter.
      return new OleDbCommandBuilder((OleDbDataAdapter)adapter);
   }

   /// <summary>
   /// Commands run on the shared NativeConnection; the timeout is in seconds.
   /// </summary>
   public override DbCommand GetCommand(string sql, int timeout = 30) {
      return new OleDbCommand {
         CommandText = sql,
         Connection = this.NativeConnection,
         CommandTimeout = timeout
      };
   }

   public override DbParameter GetParameter(CommandParameter parameter) {
      return new OleDbParameter(parameter.Name, parameter.Value);
   }

   /// <summary>
   /// OLE DB uses positional "?" markers whatever the index, so parameters must be added in the
   /// order their markers appear.
   /// </summary>
   public override string ParameterPlaceholder(int index) {
      return "?";
   }

   public Task<string[]> GetDatabaseList() {
      return Array.Empty<string>().ToTask();
   }

   public Task<bool> DatabaseExists() {
      // && binds tighter than ||. A non-empty server that isn't localhost yields true without
      // checking anything; otherwise the database path must be on a local drive and the file must
      // exist.
      return (Info.Server.HasContent() && !Util.Helper.IsLocalhost(Info.Server) || Util.Helper.IsPathOnLocalDrive(Info.Database) && File.Exists(Info.Database)).ToTask();
   }

   #endregion

   #region Fields

   public InterbaseDomain[] Domains => _domains.Values.ToArray();

   public InterbaseException[] Exceptions => _exceptions.Values.ToArray();

   public InterbaseGenerator[] Generators => _generators.Values.ToArray();

   /// <summary>
   /// The cast throws if the server's connection isn't an OleDbConnection.
   /// </summary>
   public OleDbConnection NativeConnection => (OleDbConnection)ParentServer.Connection.DbConnection;

   public string Charset => ParentServer.Connection.Charset;

   public int Dialect => ParentServer.Connection.Dialect;

   #endregion

   #region Methods

   /// <summary>
   /// TEXT values that arrive as byte[] are decoded with GetEncodedBlob using Info.Charset; every
   /// other value is returned as read, and precision has no effect here.
   /// </summary>
   public override object GetValueSource(IDataReader reader, int fieldIndex, ColumnType columnType, int? precision = null) {
      var value = reader.GetValue(fieldIndex);
      if (columnType == ColumnType.TEXT && value is byte[] blob) {
         value = Meta.Engines.FirebirdEngine.GetEncodedBlob(blob, Info.Charset);
      }

      return value;
   }

   /// <summary>
   /// Applies the same TEXT blob decoding to values headed for this database.
   /// </summary>
   public override object GetValueTargetPrepare(object data, ColumnType columnType) {
      if (columnType == ColumnType.TEXT && data is byte[] blob) {
         data = Meta.Engines.FirebirdEngine.GetEncodedBlob(blob, Info.Charset);
      }

      return data;
   }

   #endregion

   #region IDatabase derivation

   public override DbDataAdapter GetAdapter(string sql) {
      return new OleDbDataAdapter(sql, NativeConnection);
   }

   #endregion

   #region Methods

   /// <summary>
   /// Produces, for example, DROP EXTERNAL FUNCTION followed by the expanded name and ";".
   /// </summary>
   public override string DropFunctionDdl(QualifiedName funcName) {
      return $@"DROP EXTERNAL FUNCTION {Expanded(funcName)};";
   }

   /// <summary>
   /// Sets Scale, Precision and ColumnType on column.DataType from one catalog row. rdrFields must
   /// hold the reader's field names so that optional columns can be tested for.
   /// </summary>
   protected void GetColumnType(IDataReader rdr, TableColumn column, string[] rdrFields) {
      var fSub = rdr["RDB$FIELD_SUB_TYPE"];
      var dataType = column.DataType;
      if (fSub is not DBNull) {
         // Scale is the negated sub-type, e.g. sub-type 2 gives Scale -2; a null sub-type leaves
         // Scale as it was.
         dataType.Scale = -Convert.ToInt32(fSub);
      }

      // The type code is compared as text, e.g. "8".
      var type = rdr["RDB$FIELD_TYPE"].ToString().Trim();
      var length = 1;
      if (!rdr["RDB$FIELD_LENGTH"].IsDbNull()) {
         length = Convert.ToInt32(rdr["RDB$FIELD_LENGTH"]);
      }

      // Precision is taken from a positive RF_PRECISION if there is one, else 15 for "BOOLEAN",
      // else the field length, which is 1 when null.
      var hasPrec = rdrFields.Contains("RF_PRECISION") && !rdr["RF_PRECISION"].IsDbNull();
      if (hasPrec && Convert.ToInt32(rdr["RF_PRECISION"]) > 0) {
         dataType.Precision = Convert.ToInt32(rdr["RF_PRECISION"]);
      } else if (type == "BOOLEAN")      {
         dataType.Precision = 15;         
      } else {
         dataType.Precision = length;
      }

      // Any nonzero scale gives DECIMAL and skips the type switch. When scale exceeds precision,
      // e.g. precision 10 and scale 12, precision becomes 22, is capped at 38, and scale is then
      // limited to precision.
      if (dataType.Scale != 0) {
         dataType.ColumnType = ColumnType.DECIMAL;
         if (dataType.Scale > dataType.Precision) {
            dataType.Precision = dataType.Precision + dataType.Scale;
            dataType.PrecisionLimit(38);
            dataType.ScaleLimitToPrecision();
         }
      } else {
         switch (type) {
            case "16":
               // For "16", RDB$FIELD_SCALE decides: 0 gives I2, and any other value gives
               // Currency_fireb.
               dataType.ColumnType = Convert.ToInt32(rdr["RDB$FIELD_SCALE"].ToString().Trim()) == 0 ? ColumnType.I2 : ColumnType.Currency_fireb;
               break;
            case "8":
               dataType.ColumnType = ColumnType.I4;
               break;
            case "7":
               dataType.ColumnType = ColumnType.I2;
               break;
            case "BOOLEAN":
               // BIT only when a usable RF_PRECISION above 8 was read; otherwise BOOLEAN.
               dataType.ColumnType = hasPrec && dataType.Precision > 8 ? ColumnType.BIT : ColumnType.BOOLEAN;
               break;
            default:
            {
               // Unboxes the raw code as short, then passes it, the dialect and the
               // RDB$FIELD_SCALE number to TypeToName; ParseTypeName sets the column type from the
               // returned name.
               var subType = (short)rdr["RDB$FIELD_TYPE"];
               var fieldTypeName = this.TypeToName(subType, Dialect, ToSubTypeNum(rdr["RDB$FIELD_SCALE"]));
               column.ParseTypeName(fieldTypeName);
               break;
            }
         }
      }
   }

   /// <summary>
   /// In dialect 1 names are never expanded; in other dialects the base rule decides.
   /// </summary>
   protected override bool ShouldExpand(string name) {
      return Dialect != 1 && base.ShouldExpand(name);
   }


   /// <summary>
   /// DBNull.ToString() is an empty string, so a null column gives null. Other values are trimmed
   /// and converted, e.g. "-2" gives -2; non-numeric text throws FormatException.
   /// </summary>
   private static long? ToSubTypeNum(object a) {
      if (a.ToString() == string.Empty) return null;
      return Convert.ToInt32(a.ToString().Trim());
   }

   /// <summary>
   /// Each procedure row triggers a further parameter query in CreateProcedureDdl while this reader
   /// is still open.
   /// </summary>
   protected void FetchProcedures() {
      ClearProcedures();
      var sqlSp = $@"SELECT TRIM(RDB$PROCEDURE_NAME) AS RDB$PROCEDURE_NAME, TRIM(RDB$PROCEDURE_SOURCE) AS RDB$PROCEDURE_SOURCE, RDB$PROCEDURE_ID
                  FROM RDB$PROCEDURES WHERE (RDB$SYSTEM_FLAG = 0 OR RDB$SYSTEM_FLAG is null) ORDER BY RDB$PROCEDURE_NAME";
      using var rd = GetReader(sqlSp);
      while (rd.Read()) {
         var spName = Util.Helper.AsString(rd["RDB$PROCEDURE_NAME"]).Trim();
         var spSource = Util.Helper.AsString(rd["RDB$PROCEDURE_SOURCE"]).Trim();
         var sp = AddProcedure(new QualifiedName(spName, false));

         sp.Definition = CreateProcedureDdl(sp, spSource);
      }
   }

   /// <summary>
   /// Loads the procedure's parameters and writes, for example, "CREATE PROCEDURE P", "(A
   /// INTEGER,", "B VARCHAR(10))", "RETURNS (X INTEGER)", "AS" and the source. The procedure name
   /// is written unexpanded.
   /// </summary>
   private string CreateProcedureDdl(Procedure sp, string spSource) {
      var def = new StringBuilder();
      def.AppendLine($@"CREATE PROCEDURE {sp.Name.Name}");

      var sqlPars = $"SELECT RDB$PARAMETER_NAME, RDB$PARAMETER_TYPE, RDB$FIELD_SOURCE, RDB$FIELD_LENGTH FROM RDB$PROCEDURE_PARAMETERS " +
                       $"WHERE (RDB$PROCEDURE_NAME = '{sp.Name.Name.Replace("'", "''")}') ORDER BY RDB$PARAMETER_TYPE, RDB$PARAMETER_NUMBER";


      using (var rp = GetReader(sqlPars)) {
         while (rp.Read()) {
            var pName = Util.Helper.AsString(rp[0]).Trim();
            var prm = sp.AddParameter(pName);
            // RDB$PARAMETER_TYPE 0 marks an input; any nonzero value marks an output.
            prm.Output = Convert.ToBoolean(rp[1]);

            // The parameter's field source name is mapped to a model type through the Firebird
            // definitions. A TEXT type with a positive length becomes CHAR, and the length is
            // stored as precision.
            var firebDef = ColumnDataTypeDef.FindDefinition(Util.Helper.AsString(rp[2]).Trim(), DatabaseTypes.Firebird);
            prm.Type = firebDef.ColumnType;
            var firebFieldLen = Convert.ToInt32(rp[3]);
            if (prm.Type == ColumnType.TEXT && firebFieldLen > 0) {
               prm.Type = ColumnType.CHAR;
            }

            prm.Precision = firebFieldLen;
         }
      }

      // Inputs form one parenthesized list separated by a comma and a newline; hasIn decides
      // whether a newline precedes RETURNS.
      var ps = Array.FindAll(sp.Parameters, ex => ex.Output == false);
      var hasIn = ps.Length != 0;
      for (var c = 0; c < ps.Length; c++) {
         var cp = ps[c];
         if (c == 0) def.Append('(');

         var strType = ColumnDataTypeDef.FindDefinition(cp.Type, DatabaseTypes.Firebird);
         def.Append($@"{cp.Name} {strType.Name}");

         // The size suffix is written only for a positive precision on types whose format isn't
         // Standalone.
         if (cp.Precision > 0 && strType.Format != DataTypeSizeFormat.Standalone) {
            def.Append($"({cp.Precision})");
         }

         if (c < ps.Length - 1) {
            def.Append($@",{Environment.NewLine}");
         }

         if (c == ps.Length - 1) def.Append(')');
      }

      // Outputs form "RETURNS (a T, b T)", joined by ", ".
      var rps = Array.FindAll(sp.Parameters, ex => ex.Output);
      for (var c = 0; c < rps.Length; c++) {
         var p = rps[c];
         if (c == 0) {
            def.Append($"{(hasIn ? Environment.NewLine : string.Empty)}RETURNS (");
         }

         var strType = ColumnDataTypeDef.FindDefinition(p.Type, DatabaseTypes.Firebird);
         def.Append($@"{p.Name} {strType.Name}");

         if (p.Precision > 0 && strType.Format != DataTypeSizeFormat.Standalone) {
            def.Append($"({p.Precision})");
         }

         if (c < rps.Length - 1) def.Append(", ");
         if (c == rps.Length - 1) def.Append(')');
      }

      def.Append($@"{Environment.NewLine}AS{Environment.NewLine}");
      def.Append(spSource);
      return def.ToString();
   }

   /// <summary>
   /// The OLE DB type comes from NativeDataType, so unmapped column types throw there.
   /// </summary>
   protected override DbParameter GetParameter(string name, ParameterDirection direction, ColumnType dataType, int size) {
      return new OleDbParameter {
         ParameterName = name,
         Direction = direction,
         Size = size,
         OleDbType = NativeDataType(dataType)
      };
   }

   /// <summary>
   /// The switch has no default arm, so a ColumnType not listed throws SwitchExpressionException.
   /// For example, DECIMAL maps to Decimal and TEXT maps to LongVarChar.
   /// </summary>
   protected static OleDbType NativeDataType(ColumnType type) {
      return type switch {
         ColumnType.I1 => OleDbType.TinyInt,
         ColumnType.UI1 => OleDbType.UnsignedTinyInt,
         ColumnType.I2 => OleDbType.SmallInt,
         ColumnType.UI2 => OleDbType.UnsignedSmallInt,
         ColumnType.I3 or ColumnType.UI3 or ColumnType.I4 or ColumnType.YEAR => OleDbType.Integer,
         ColumnType.UI4 => OleDbType.UnsignedInt,
         ColumnType.I8 => OleDbType.BigInt,
         ColumnType.UI8 => OleDbType.UnsignedBigInt,
         ColumnType.FLOAT or ColumnType.DOUBLE or ColumnType.TIMESPAN or ColumnType.INTERVAL => OleDbType.Double,
         ColumnType.MONEY_FRAC4 or ColumnType.MONEY_FRAC2 or ColumnType.SMALLMONEY_mssql => OleDbType.Currency,
         ColumnType.DECIMAL => OleDbType.Decimal,
         ColumnType.DATE => OleDbType.DBDate,
         ColumnType.DATETIME or ColumnType.DATETIME2_mssql or ColumnType.SMALLDATETIME_mssql => OleDbType.Date,
         ColumnType.TIME => OleDbType.DBTime,
         ColumnType.TIMESTAMP or ColumnType.TIMESTAMP_BIN => OleDbType.DBTimeStamp,
         ColumnType.CHAR or ColumnType.NCHAR => OleDbType.Char,
         ColumnType.ROWID_ora or ColumnType.UROWID_ora => OleDbType.Char,
         ColumnType.VARCHAR or ColumnType.NVARCHAR or ColumnType.ENUM or ColumnType.SET_mysql => OleDbType.VarChar,
         ColumnType.BIT or ColumnType.BOOLEAN => OleDbType.Boolean,
         ColumnType.BINARY or ColumnType.IMAGE_mssql or ColumnType.BLOB or ColumnType.TINYBLOB_mysql or ColumnType.MEDIUMBLOB_mysql
            or ColumnType.LONGBLOB_mysql or ColumnType.RAW_ora or ColumnType.LONG_RAW_ora => OleDbType.Binary,
         ColumnType.VARBINARY or ColumnType.VARBINARYMAX_mssql => OleDbType.LongVarBinary,
         ColumnType.VARCHARMAX_mssql or ColumnType.TEXT or ColumnType.TINYTEXT_mysql or ColumnType.MEDIUMTEXT_mysql or ColumnType.LONGTEXT_mysql or ColumnType.XML
            or ColumnType.LONG_ora => OleDbType.LongVarChar,
         ColumnType.NVARCHARMAX_mssql or ColumnType.NTEXT => OleDbType.LongVarWChar,
         ColumnType.GUID => OleDbType.Guid,
      };
   }

   /// <summary>
   /// Reads user domains, skipping system ones and names starting with RDB$. It parses each type
   /// through GetColumnType and stores the domains by name.
   /// </summary>
   protected void FetchDomains() {
      _domains.Clear();
      var sql = $@"SELECT FF.RDB$FIELD_NAME, FF.RDB$FIELD_TYPE, FF.RDB$FIELD_LENGTH, FF.RDB$FIELD_SCALE,  FF.RDB$FIELD_SUB_TYPE, 
                     FF.RDB$NULL_FLAG, FF.RDB$VALIDATION_SOURCE, FF.RDB$DEFAULT_SOURCE, FF.RDB$COMPUTED_SOURCE, CH.RDB$CHARACTER_SET_NAME, OL.RDB$COLLATION_NAME, 
                     OL.RDB$CHARACTER_SET_ID, FF.RDB$CHARACTER_SET_ID AS RDB_CHARACT 
                  FROM RDB$FIELDS FF
                     LEFT OUTER JOIN RDB$COLLATIONS OL ON FF.RDB$COLLATION_ID = OL.RDB$COLLATION_ID AND FF.RDB$CHARACTER_SET_ID = OL.RDB$CHARACTER_SET_ID
                     LEFT OUTER JOIN RDB$CHARACTER_SETS CH ON FF.RDB$CHARACTER_SET_ID = CH.RDB$CHARACTER_SET_ID
                  WHERE (FF.RDB$CLASS = N'RDB$FIELD') AND (FF.RDB$SYSTEM_FLAG IS DISTINCT FROM 1)
                        AND (FF.RDB$FIELD_NAME NOT STARTING WITH 'RDB$')
                  ORDER BY FF.RDB$FIELD_NAME";

      using var rdr = GetReader(sql);
      // One column object is reused for every row; each domain keeps its own copy of the type as
      // text from DataType.ToString().
      var col = new InterbaseColumn("RDB$FIELD_TYPE", Engine);
      while (rdr.Read()) {
         var name = Util.Helper.AsString(rdr["RDB$FIELD_NAME"]).Trim();
         GetColumnType(rdr, col, ReaderFieldNames(rdr));
         var dom = new InterbaseDomain(name, col.DataType.ToString());
         // NotNull, validation and default are set only when the catalog value isn't null.
         if (rdr["RDB$NULL_FLAG"] is not DBNull) {
            dom.NotNull = Convert.ToBoolean(rdr["RDB$NULL_FLAG"]);
         }

         if (rdr["RDB$VALIDATION_SOURCE"] is not DBNull) {
            dom.Validation = Util.Helper.AsString(rdr["RDB$VALIDATION_SOURCE"]).Trim();
         }

         if (rdr["RDB$DEFAULT_SOURCE"] is not DBNull) {
            dom.Default = Util.Helper.AsString(rdr["RDB$DEFAULT_SOURCE"]).Trim();
         }

         var chSet = rdr["RDB$CHARACTER_SET_NAME"];
         if (chSet is DBNull) {
            dom.Charset = null;
         } else {
            dom.Charset = Util.Helper.AsString(chSet);
         }

         var coll = rdr["RDB$COLLATION_NAME"];
         if (coll is DBNull) {
            dom.Collation = null;
         } else {
            dom.Collation = Util.Helper.AsString(coll).Trim();
         }

         // Add throws on a duplicate name, so the dictionary must be empty, which the Clear above
         // ensures.
         _domains.Add(dom.Name, dom);
      }
   }

   /// <summary>
   /// Reads generator names only and stores them by name after clearing the previous set.
   /// </summary>
   protected void FetchGenerators() {
      _generators.Clear();

      var sql = @$"SELECT TRIM(RDB$GENERATOR_NAME) AS RDB$GENERATOR_NAME
                  FROM RDB$GENERATORS WHERE RDB$SYSTEM_FLAG IS DISTINCT FROM 1 ORDER BY RDB$GENERATOR_NAME";
      using var rdr = GetReader(sql);
      while (rdr.Read()) {
         var g = new InterbaseGenerator(Util.Helper.AsString(rdr["RDB$GENERATOR_NAME"]).Trim());
         _generators.Add(g.Name, g);
      }
   }

   protected void FetchExceptions() {
      _exceptions.Clear();
      var sql = @$"SELECT RDB$EXCEPTION_NAME , RDB$EXCEPTION_NUMBER , RDB$MESSAGE  , RDB$DESCRIPTION 
                  FROM RDB$EXCEPTIONS WHERE RDB$SYSTEM_FLAG IS DISTINCT FROM 1 ORDER BY RDB$EXCEPTION_NAME";
      using var rdr = GetReader(sql);
      while (rdr.Read()) {
         var name = Util.Helper.AsString(rdr["RDB$EXCEPTION_NAME"]).Trim();
         var num = Convert.ToInt32(rdr["RDB$EXCEPTION_NUMBER"]);
         var msg = Util.Helper.AsString(rdr["RDB$MESSAGE"]).Trim();
         // The description stays untrimmed and becomes null when the column is null.
         var descr = !(rdr["RDB$DESCRIPTION"] is DBNull) ? Util.Helper.AsString(rdr["RDB$DESCRIPTION"]) : null;
         var ex = new InterbaseException(name, num, msg, descr);
         _exceptions.Add(name, ex);
      }
   }

   /// <summary>
   /// Rows come sorted by view and field position. Consecutive rows of one view are collected into
   /// cols, and the view's DDL is built when the next view starts.
   /// </summary>
   protected void FetchViews() {
      ClearViews();

      var sql = $@"SELECT TRIM(RF.RDB$VIEW_NAME) AS RDB$RELATION_NAME, TRIM(RF.RDB$FIELD_NAME) AS RDB$FIELD_NAME, RF.RDB$FIELD_POSITION, RF.RDB$DESCRIPTION, R.RDB$VIEW_SOURCE FROM RDB$VIEW_RELATIONS RF
                   JOIN RDB$RELATIONS R ON RF.RDB$VIEW_NAME = R.RDB$RELATION_NAME 
                  JOIN RDB$FIELDS FF ON RF.RDB$FIELD_SOURCE = FF.RDB$FIELD_NAME
                   WHERE (R.RDB$SYSTEM_FLAG IS DISTINCT FROM 1) AND R.RDB$VIEW_SOURCE IS NOT NULL
                   ORDER By RF.RDB$VIEW_NAME, RF.RDB$FIELD_POSITION";

      using var rdr = GetReader(sql);
      var cols = new List<string>();
      Meta.Model.View? prevView = null;
      while (rdr.Read()) {
         var viewName = Util.Helper.AsString(rdr["RDB$RELATION_NAME"]).Trim();
         var view = FindView(new QualifiedName(viewName, false));
         // Because ClearViews ran first and each view is added once, a failed lookup marks the
         // first row of a new view; the previous view is finished with the columns collected so
         // far.
         if (view == null) {
            if (prevView != null) {
               prevView.Definition = CreateViewDdl(cols, prevView);
            }

            cols.Clear();
            view = new Meta.Model.View(new QualifiedName(viewName, false)) {
               Source = Util.Helper.AsString(rdr["RDB$VIEW_SOURCE"]).Trim()
            };
            AddView(view);
         }

         // Column names are collected in field position order for CreateViewDdl.
         cols.Add(Util.Helper.AsString(rdr["RDB$FIELD_NAME"]).Trim());
         prevView = view;
      }

      // The last view is finished after the loop; with no rows prevView stays null and nothing
      // happens.
      prevView?.Definition = CreateViewDdl(cols, prevView);
   }

   /// <summary>Returns a sum of powers of 2 for binary number denoted by the string</summary>
   /// <param name="a">Binary number denoted by the string</param>
   /// <returns>Sum of powers of two for specified binary number</returns>
   private static int GetTriggerCode(string a) {
      // Reads the string as binary from its last character, e.g. "11" gives 1·1 + 1·2 = 3; a
      // non-digit character throws FormatException.
      var pow = 1;
      var res = 0;
      for (var i = a.Length - 1; i >= 0; i--) {
         var cur = Convert.ToInt16(a[i].ToString());
         res = res + cur * pow;
         pow = pow * 2;
      }

      return res;
   }

   /// <summary>
   /// Builds DECLARE EXTERNAL FUNCTION text: the argument types with charsets, a RETURNS clause,
   /// and the entry point and module lines.
   /// </summary>
   protected string CreateFuncDdl(Function func) {
      var def = new StringBuilder();
      def.AppendLine($@"DECLARE EXTERNAL FUNCTION {Expanded(func.Name)}");

      var i = 0;
      var returnParam = func.ReturnParam;
      // Without a return parameter, parameter 0 is the return type, so the argument list starts at
      // 1.
      if (returnParam == null) {
         i = 1;
      }

      for (var c = i; c < func.ParametersCount; c++) {
         if (c > i) def.Append(", ");
         def.Append($"{func.Parameters(c).StrType}{FuncParamCharset(func, c)}");
      }

      def.Append(Environment.NewLine);

      if (returnParam != null) {
         // When a return parameter exists, every parameter is listed and RETURNS PARAMETER names
         // its index from ParameterIndex.
         def.AppendLine($"RETURNS PARAMETER {func.ParameterIndex(returnParam)}");
      } else {
         // BY VALUE is appended only in this branch and only for the ByValue mechanism.
         var retType = func.Parameters(0).StrType;
         def.AppendLine(
            $"RETURNS {retType}{FuncParamCharset(func, 0)}{(func.Mechanism == (int)FunctionMechanism.ByValue ? " BY VALUE" : string.Empty)}");
      }

      def.AppendLine($"ENTRY_POINT '{func.EntryPoint}';");
      def.AppendLine($"MODULE_NAME '{func.ModuleName}';");

      return def.ToString();
   }

   private static string FuncParamCharset(Function a, int c) {
      // Gives " CHARACTER SET X" for a parameter charset X, or an empty string when the charset
      // has no content.
      if (!a.Parameters(c).Charset.HasContent()) return string.Empty;
      return " CHARACTER SET " + a.Parameters(c).Charset;
   }

   public static string[] ReaderFieldNames(IDataReader rdr) {
      // Returns the reader's column names in ordinal order.
      return Enumerable.Range(0, rdr.FieldCount).Select(rdr.GetName).ToArray();
   }

   #endregion

   /// <summary>Enables on the trigger the action denoted by the binary trigger type code</summary>
   /// <param name="bits">Binary number value represented by a string</param>
   /// <param name="trigger">Trigger being parsed</param>
   internal static void EnableTriggerActions(string bits, Trigger trigger) {
      // Code 1 gives Insert, 2 gives Update and 3 gives Delete; any other code, including 0, makes
      // the switch expression throw SwitchExpressionException.
      trigger.EnableAction(GetTriggerCode(bits) switch {
         1 => TriggerActivates.Insert,
         2 => TriggerActivates.Update,
         3 => TriggerActivates.Delete,
      });
   }
}
