/*
 * Holds the schema objects of one database in concurrent dictionaries. Callers fill them through
 * the Add methods and read them through the Find methods and the enumeration properties. Most
 * object kinds are keyed by their QualifiedName directly. Tables are instead stored under a ulong
 * hash of their name, computed with the database's comparison mode, and four extra dictionaries
 * map alternative hashes back to that primary hash. FindTableExisting walks those alternatives in
 * a fixed order when an exact lookup misses. Index and foreign-key details sit in plain lists that
 * are handed out by reference.
 */
using System.Collections.Concurrent;
using Meta.Interfaces;
using Meta.Model;
using Util;

namespace Meta {

	public partial class MetadataContainer {
		/// <summary>
		/// Supplies the name comparison mode used for table hashing, creates new tables, and
		/// decides whether DatabaseObjects includes functions, views and procedures.
		/// </summary>
		private readonly Database db;

		private readonly ConcurrentDictionary<string, Schema> schemaDict;
		private readonly ConcurrentDictionary<QualifiedName, UserDataType> userDataTypeDict;

		/// <summary>
		/// Primary table store, keyed by GetObjectHash of the table name, so whether two names land
		/// on the same entry depends on the database's NameComparisonMode.
		/// </summary>
		private readonly ConcurrentDictionary<ulong, Table> tableDict;
		/// <summary>
		/// These four dictionaries map an alternative key to the primary tableDict key rather than
		/// to the table, so a lookup takes two steps and an entry whose primary key is gone simply
		/// misses; when two tables share an alternative key, the one added last wins.
		/// </summary>
		private readonly ConcurrentDictionary<ulong, ulong> tableFindByQualifiedNameDict;
		private readonly ConcurrentDictionary<ulong, ulong> tableFindByWithoutParentDict;
		private readonly ConcurrentDictionary<ulong, ulong> tableFindByWithoutUnderscoresDict;
		private readonly ConcurrentDictionary<ulong, ulong> tableFindByWithoutUnderscoresInsensitiveDict;
		private readonly ConcurrentDictionary<QualifiedName, View> viewDict;

		private readonly ConcurrentDictionary<QualifiedName, Trigger> triggerDict;

		private readonly ConcurrentDictionary<QualifiedName, Procedure> procDict;
		private readonly ConcurrentDictionary<QualifiedName, Function> functionDict;
		private readonly ConcurrentDictionary<QualifiedName, Sequence> sequenceDict;
		/// <summary>
		/// These are plain lists, unlike the dictionaries; callers fill them through IndexInfos and
		/// ForeignKeyInfos.
		/// </summary>
		private readonly List<TableIndexInfo> indexInfoList;
		private readonly List<TableFkInfo> fkInfoList;

		/// <summary>
		/// Every collection starts empty and nothing is read from db here, so the container holds
		/// only what callers add afterwards.
		/// </summary>
		public MetadataContainer(Database db) {
			this.db = db;

			this.schemaDict = new ConcurrentDictionary<string, Schema>();
			this.userDataTypeDict = new ConcurrentDictionary<QualifiedName, UserDataType>();
			this.tableDict = new ConcurrentDictionary<ulong, Table>();
			this.tableFindByQualifiedNameDict = new ConcurrentDictionary<ulong, ulong>();
			this.tableFindByWithoutParentDict = new ConcurrentDictionary<ulong, ulong>();
			this.tableFindByWithoutUnderscoresDict = new ConcurrentDictionary<ulong, ulong>();
			this.tableFindByWithoutUnderscoresInsensitiveDict = new ConcurrentDictionary<ulong, ulong>();
			this.viewDict = new ConcurrentDictionary<QualifiedName, View>();
			this.triggerDict = new ConcurrentDictionary<QualifiedName, Trigger>();
			this.procDict = new ConcurrentDictionary<QualifiedName, Procedure>();
			this.functionDict = new ConcurrentDictionary<QualifiedName, Function>();
			this.sequenceDict = new ConcurrentDictionary<QualifiedName, Sequence>();
			this.indexInfoList = new List<TableIndexInfo>();
			this.fkInfoList = new List<TableFkInfo>();
		}

		private Database Database() { return db; }

		public QualifiedName DatabaseName => Database().Name;

		#region Schema

		public IEnumerable<Schema> Schemas => schemaDict.Values;
		public int SchemaCount => schemaDict.Count;

		/// <summary>
		/// The dictionary's default string comparer is ordinal, so this lookup is case-sensitive
		/// and needs the bare schema name that AddSchema keys on.
		/// </summary>
		public Schema? FindSchema(string schemaName) => (schemaDict.TryGetValue(schemaName, out var value) ? value : null);
		/// <summary>
		/// Keyed by the schema's bare Name.Name, not its qualified form.
		/// </summary>
		public void AddSchema(Schema schema) { schemaDict[schema.Name.Name] = schema; }
		public void ClearSchemas() { schemaDict.Clear(); }

		#endregion

		#region UserDataType

		public IEnumerable<UserDataType> UserDataTypes => userDataTypeDict.Values;
		public int UserDataTypeCount => userDataTypeDict.Count;

		/// <summary>
		/// Assigning through the indexer replaces any entry already stored under the same key;
		/// every Add method in this class behaves this way on duplicates.
		/// </summary>
		public void AddUserDataType(UserDataType o) { userDataTypeDict[o.Name] = o; }

		public UserDataType AddUserDataType(QualifiedName pTypeName, ColumnType baseType, int pPrecision, int pScale, bool pNullable) {
			var o = new UserDataType(pTypeName, baseType, pPrecision, pScale, pNullable);
			userDataTypeDict[o.Name] = o;
			return o;
		}

		public void ClearUserDataTypes() { userDataTypeDict.Clear(); }

		public bool UserDataTypeExists(QualifiedName dataTypeName) { return userDataTypeDict.ContainsKey(dataTypeName); }

		public UserDataType? FindUserDataType(QualifiedName name) {
			if (!userDataTypeDict.ContainsKey(name))
				return null;
			return userDataTypeDict[name];
		}

		#endregion

		#region Table

		/// <summary>
		/// ConcurrentDictionary.Values returns a snapshot, so tables added while a caller iterates
		/// are not seen by that enumeration, and the order is unspecified.
		/// </summary>
		public IEnumerable<Table> Tables => tableDict.Values;
		public int TableCount => tableDict.Count;

		public Table AddTable(QualifiedName tableName) {
			// The name is normalised with the database's comparison mode before the database
			// builds the table, and the overload below then indexes it under all five keys.
			var o = Database().NewTable(QualifiedName.ParsedCaseSensitivity(tableName, Database().NameComparisonMode));
			AddTable(o);
			return o;
		}

		public void AddTable(Table table) {
			// A null table is ignored without an error.
			if (table == null)
				return;
			// The primary key follows the database mode, key1, key2 and key4 are always
			// case-insensitive, and key3 applies the database mode to the underscore-free name;
			// RemoveTable must build the same five keys to clear every entry.
			var key = GetObjectHash(table.Name);
			this.tableDict[key] = table;
			var key1 = GetObjectFindKey(table.Name, IdentifierComparisonMode.AlwaysInsensitive);
			this.tableFindByQualifiedNameDict[key1] = key;
			var key2 = GetObjectFindKey(table.Name.WithoutParent(), IdentifierComparisonMode.AlwaysInsensitive);
			this.tableFindByWithoutParentDict[key2] = key;
			var key3 = GetObjectHash(table.Name.WithoutUnderscores());
			this.tableFindByWithoutUnderscoresDict[key3] = key;
			var key4 = GetObjectFindKey(table.Name.WithoutUnderscores(), IdentifierComparisonMode.AlwaysInsensitive);
			this.tableFindByWithoutUnderscoresInsensitiveDict[key4] = key;
		}

		public void RemoveTable(QualifiedName tableName) {
			if (tableName == null)
				return;
			// Each key is rebuilt exactly as in AddTable; a lookup entry is removed only while it
			// still maps to this primary key, so removing an unknown name changes nothing.
			var key = GetObjectHash(tableName);
			tableDict.TryRemove(key, out _);
			var key1 = GetObjectFindKey(tableName, IdentifierComparisonMode.AlwaysInsensitive);
			tableFindByQualifiedNameDict.TryRemove(new KeyValuePair<ulong, ulong>(key1, key));
			var key2 = GetObjectFindKey(tableName.WithoutParent(), IdentifierComparisonMode.AlwaysInsensitive);
			tableFindByWithoutParentDict.TryRemove(new KeyValuePair<ulong, ulong>(key2, key));
			var key3 = GetObjectHash(tableName.WithoutUnderscores());
			tableFindByWithoutUnderscoresDict.TryRemove(new KeyValuePair<ulong, ulong>(key3, key));
			var key4 = GetObjectFindKey(tableName.WithoutUnderscores(), IdentifierComparisonMode.AlwaysInsensitive);
			tableFindByWithoutUnderscoresInsensitiveDict.TryRemove(new KeyValuePair<ulong, ulong>(key4, key));
		}

		public void ClearTables() {
			tableDict.Clear();
			tableFindByQualifiedNameDict.Clear();
			tableFindByWithoutParentDict.Clear();
			tableFindByWithoutUnderscoresDict.Clear();
			tableFindByWithoutUnderscoresInsensitiveDict.Clear();
		}

		/// <summary>
		/// This is exact only by the database's NameComparisonMode: under AlwaysInsensitive,
		/// Dbo.Orders and dbo.orders hash alike and both find the table.
		/// </summary>
		public Table? FindTable(QualifiedName tableName) {
			tableDict.TryGetValue(GetObjectHash(tableName), out var table);
			return table;
		}

		/// <summary>
		/// Table lookup with a fallback chain through the lookup dictionaries.
		/// </summary>
		public Table? FindTableExisting(QualifiedName tableName, string parentFallback) {
			if (tableName == null)
				return null;
			
			// The chain tries the database-mode hash, the case-insensitive full name, the
			// underscore-free name in database mode, and then the underscore-free name
			// case-insensitively. Each step runs only after all earlier ones missed, so a stricter
			// match always takes precedence.
			Table? value = FindTable(tableName);
			if (value == null) {
				var key = GetObjectFindKey(tableName, IdentifierComparisonMode.AlwaysInsensitive);
				if (tableFindByQualifiedNameDict.TryGetValue(key, out var value2))
					tableDict.TryGetValue(value2, out value);
			}
			if (value == null) {
				var key3 = GetObjectHash(tableName.WithoutUnderscores());
				if (tableFindByWithoutUnderscoresDict.TryGetValue(key3, out var value4))
					tableDict.TryGetValue(value4, out value);
			}
			if (value == null) {
				var key5 = GetObjectFindKey(tableName.WithoutUnderscores(), IdentifierComparisonMode.AlwaysInsensitive);
				if (tableFindByWithoutUnderscoresInsensitiveDict.TryGetValue(key5, out var value6))
					tableDict.TryGetValue(value6, out value);
			}
			// The schema is dropped only when the name already sits under parentFallback; the
			// match is then case-insensitive against the schema-less keys, so a table stored under
			// any schema can be returned.
			if (value == null && tableName.ParentIs(parentFallback)) {
				var key7 = GetObjectFindKey(tableName.WithoutParent(), IdentifierComparisonMode.AlwaysInsensitive);
				if (this.tableFindByWithoutParentDict.TryGetValue(key7, out var value8))
					tableDict.TryGetValue(value8, out value);
			}
			// A name under some other parent is looked up again through the whole chain, moved
			// under parentFallback (an empty parent when that is null) and given an empty
			// fallback. This lets a name qualified with the wrong schema still match a table
			// stored under the fallback schema.
			if (value == null && !tableName.ParentIs(parentFallback))
				return FindTableExisting(tableName.WithParent(parentFallback ?? string.Empty), string.Empty);
			return value;
		}

		/// <summary>
		/// Performs table lookup without any fallback.
		/// </summary>
		public Table? FindTableExistingExact(QualifiedName tableName) {
			if (tableName == null)
				return null;
			return FindTable(tableName);
		}

		#endregion

		#region View

		public IEnumerable<View> Views => viewDict.Values;

		public int ViewCount => viewDict.Count;

		/// <summary>
		/// The snapshot is taken when the property is read, and the names are projected from it
		/// lazily on enumeration.
		/// </summary>
		public IEnumerable<QualifiedName> ViewNames => viewDict.Values.Select(a => a.Name);

		public void AddView(View o) { viewDict[o.Name] = o; }
		
		public void ClearViews() { viewDict.Clear(); }

		public View? FindView(QualifiedName name) {
			// Matching here relies on QualifiedName's own equality, so none of the table fallbacks
			// apply to views, triggers, procedures, functions or sequences.
			if (!viewDict.ContainsKey(name))
				return null;
			return viewDict[name];
		}

		#endregion

		#region Trigger

		public IEnumerable<Trigger> Triggers => triggerDict.Values;
		public int TriggerCount => triggerDict.Count;

		public void AddTrigger(Trigger o) { triggerDict[o.Name] = o; }

		public Trigger AddTrigger(QualifiedName name) {
			var o = new Trigger(name, Database());
			triggerDict[o.Name] = o;
			return o;
		}

		public Trigger AddTrigger(QualifiedName name, DateTime pCreate, DateTime pModify) {
			// The trigger is registered before its dates are set; the dictionary holds the same
			// instance, so the stored trigger still ends up with both dates.
			var o = AddTrigger(name);
			o.SetCreateDate(pCreate);
			o.SetModifyDate(pModify);
			return o;
		}

		public void ClearTriggers() { triggerDict.Clear(); }

		public Trigger? FindTrigger(QualifiedName name) {
			if (!triggerDict.ContainsKey(name))
				return null;
			return triggerDict[name];
		}

		#endregion

		#region Procedure

		public IEnumerable<Procedure> Procedures => procDict.Values;
		public int ProcedureCount => procDict.Count;

		public void AddProcedure(Procedure o) { procDict[o.Name] = o; }

		public Procedure AddProcedure(QualifiedName name, DateTime createDate, DateTime modifyDate) {
			var o = new Procedure(name) { CreateDate = createDate, ModifyDate = modifyDate };
			procDict[o.Name] = o;
			return o;
		}

		public Procedure AddProcedure(QualifiedName procName) {
			var o = new Procedure(procName);
			procDict[procName] = o;
			return o;
		}

		public void ClearProcedures() { procDict.Clear(); }

		public Procedure? FindProcedure(QualifiedName name) {
			if (!procDict.ContainsKey(name))
				return null;
			return procDict[name];
		}

		#endregion

		#region Function

		public IEnumerable<Function> Functions => functionDict.Values;
		public int FunctionCount => functionDict.Count;

		public void AddFunction(Function o) { functionDict[o.Name] = o; }
		
		public void ClearFunctions() { functionDict.Clear(); }

		public Function? FindFunction(QualifiedName name) {
			if (!functionDict.ContainsKey(name))
				return null;
			return functionDict[name];
		}
		#endregion

		#region Sequence

		public IEnumerable<Sequence> Sequences => sequenceDict.Values;
		public int SequenceCount => sequenceDict.Count;

		public Sequence? FindSequence(QualifiedName name) => (sequenceDict.TryGetValue(name, out var sequence) ? sequence : null);

		public void AddSequence(Sequence item) { sequenceDict[item.Name] = item; }
		
		public void ClearSequences() { sequenceDict.Clear(); }

		#endregion

		#region Index and FK infos

		/// <summary>
		/// These return the live lists, so callers add and remove entries directly, and the lists
		/// have none of the dictionaries' built-in synchronisation.
		/// </summary>
		public List<TableIndexInfo> IndexInfos => this.indexInfoList;
		public List<TableFkInfo> ForeignKeyInfos => this.fkInfoList;

		#endregion

		/// <summary>
		/// Yields lazily in a fixed group order. Schemas, user types, sequences and tables always
		/// come first; functions, views and procedures follow only for a ParsingDatabase. Triggers
		/// are never included, and order within each group is unspecified.
		/// </summary>
		public IEnumerable<IDatabaseObject> DatabaseObjects {
			get {
				foreach (var item4 in Schemas)
					yield return item4;
				foreach (var item5 in UserDataTypes)
					yield return item5;
				foreach (var item6 in Sequences)
					yield return item6;
				foreach (var item7 in Tables)
					yield return item7;
				if (Database() is ParsingDatabase) {
					foreach (var item8 in Functions)
						yield return item8;
					foreach (var item9 in Views)
						yield return item9;
					foreach (var item10 in Procedures)
						yield return item10;
				}
				yield break;
			}
		}

		/// <summary>
		/// For the primary key, names are case-folded only when the database's own mode is
		/// AlwaysInsensitive.
		/// </summary>
		private ulong GetObjectHash(QualifiedName? a) { return GetObjectFindKey(a, Database().NameComparisonMode); }

		/// <summary>
		/// The name's string form goes through Util.Helper.KnuthHash, lowercased first under
		/// AlwaysInsensitive. Dbo.Orders and dbo.orders therefore share a key in that mode but not
		/// otherwise. A null name gives key 0.
		/// </summary>
		public static ulong GetObjectFindKey(QualifiedName? name, IdentifierComparisonMode cmpMode) {
			if (name == null)
				return 0uL;
			return Util.Helper.KnuthHash(cmpMode == IdentifierComparisonMode.AlwaysInsensitive
				? name.Lowercased().ToString() : name.ToString());
		}
	}
}
