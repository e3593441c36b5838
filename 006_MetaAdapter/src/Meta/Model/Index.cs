/*
 * Holds one index: its name, table, kind, subtype and flags, and its columns keyed by name with a
 * sort direction each, so a column appears at most once. Columns enter through AddColumn, which
 * keeps an existing entry, or AddOrUpdateColumn, which replaces it; SetColumns rebuilds the whole
 * set with ascending columns. Static helpers turn IndexType and IndexSubType into text and back,
 * and IndexColumn carries one column's name and direction.
 */
using System.Collections.Generic;
using System.Linq;
using Util.Extensions;

namespace Meta.Model
{
	/// <summary>
	/// Our representation of a SQL index.
	/// </summary>
	public class Index
	{
		private string name;
		private QualifiedName tableName;
		/// <summary>
		/// New indexes start as Standard, so IsPrimary and IsUnique are false until Type is set.
		/// </summary>
		private IndexType type = IndexType.Standard;
		private IndexSubType subType;
		private bool fullText;
		private bool ordered;
		private readonly IDictionary<string, IndexColumn> columns = new Dictionary<string, IndexColumn>();

		public Index()
		{
		}

		// Constructor
		public Index(string name, QualifiedName tableName, IndexType type = IndexType.Standard)
		{
			this.Name = name;
			this.TableName = tableName;
			this.Type = type;
		}


		public string Name
		{
			get { return name; }
			set { name = value; }
		}

		public QualifiedName TableName
		{
			get { return tableName; }
			set { tableName = value; }
		}

		public IndexType Type
		{
			get { return type; }
			set { type = value; }
		}

		public IndexSubType SubType
		{
			get { return subType; }
			set { subType = value; }
		}


		public bool FullText
		{
			// Designates a full-text index.
			get { return fullText; }
			set { fullText = value; }
		}

		public bool Ordered
		{
			get { return ordered; }
			set { ordered = value; }
		}

		/// <summary>
		/// True only for Primary; unlike the IsPrimary extension, PrimaryClustered does not count
		/// here, and IsUnique likewise sees only Unique.
		/// </summary>
		public bool IsPrimary
		{
			get { return Type == IndexType.Primary; }
		}

		public bool IsUnique
		{
			get { return Type == IndexType.Unique; }
		}

		public int ColumnCount
		{
			get { return columns.Count; }
		}

		public string[] ColumnNames
		{
			get { return columns.Keys.ToArray(); }
		}

		public IndexColumn[] Columns
		{
			get { return columns.Values.ToArray(); }
		}

		/// <summary>
		/// Copies the name and direction into a new entry; the instance passed in is not stored.
		/// </summary>
		public void AddColumn(IndexColumn indexColumn)
		{
			AddColumn(indexColumn.Name, indexColumn.SortDirection);
		}

		/// <summary>
		/// A null name is logged and returns null without touching the set; a new name is stored
		/// and its stored entry returned; a name already present keeps its stored entry and
		/// direction unchanged.
		/// </summary>
		public IndexColumn AddColumn(string newColumn, IndexDirection direction)
		{
			if (newColumn == null)
			{
				_ = Util.Helper.DebugLog("NULL column Name !", "AddColumn: Name is NULL for " + Name + ".");
				return null;
			}

			var indexColumn = new IndexColumn(newColumn, direction);

			if (!columns.TryAdd(newColumn, indexColumn))
			{
				_ = Util.Helper.DebugLog("NULL column Name !", $"AddOrUpdateColumn: Name is NULL for [{indexColumn.Name}.{Name}].");
				indexColumn = columns[newColumn];
			}
			else
			{
				indexColumn = columns[newColumn];
			}

			return indexColumn;
		}

		/// <summary>
		/// Unlike AddColumn, this overwrites any existing entry, so it is how a column's direction
		/// changes; a null name is logged and ignored.
		/// </summary>
		public void AddOrUpdateColumn(string columnName, IndexDirection direction = IndexDirection.Ascending)
		{
			if (columnName == null)
			{
				_ = Util.Helper.DebugLog("NULL column Name !", "AddOrUpdateColumn: Name is NULL for " + Name + ".");
				return;
			}

			var indexCol = new IndexColumn(columnName, direction);
			columns[columnName] = indexCol;
		}

		public IndexColumn AddColumn([System.Diagnostics.CodeAnalysis.AllowNull] string colName)
		{
			return AddColumn(colName, IndexDirection.Ascending);
		}

		/// <summary>
		/// Clears first, then adds each name as ascending; repeated names keep one entry, and null
		/// names are logged and skipped.
		/// </summary>
		public void SetColumns(IEnumerable<string> cols)
		{
			columns.Clear();

			cols.ForEach(a => AddColumn(a));
		}

		/// <summary>
		/// The EnumMember values match the member names, so the serialized text is Ascending or
		/// Descending.
		/// </summary>
		public enum IndexDirection
		{
			[System.Runtime.Serialization.EnumMember(Value = "Ascending")]
			Ascending,
			[System.Runtime.Serialization.EnumMember(Value = "Descending")]
			Descending,
		}


		/// <summary>
		/// Covers only Standard, Primary and Unique; any other IndexType, such as PrimaryClustered,
		/// throws SwitchExpressionException, and ParseIndexType likewise throws for any other text,
		/// matching case-sensitively.
		/// </summary>
		public static string StrIndexType(IndexType type)
		{
			return type switch
			{
				IndexType.Standard => "Standard",
				IndexType.Primary => "Primary",
				IndexType.Unique => "Unique",
			};
		}

		public static IndexType ParseIndexType(string type)
		{
			return type switch
			{
				"Standard" => IndexType.Standard,
				"Primary" => IndexType.Primary,
				"Unique" => IndexType.Unique,
			};
		}

		/// <summary>
		/// Gives each subtype's member name, which is the same text ParseIndexSubType accepts back.
		/// </summary>
		public static string StrIndexSubType(IndexSubType subType)
		{
			return subType switch
			{
				IndexSubType.Invalid => nameof(IndexSubType.Invalid),
				IndexSubType.Clustered => nameof(IndexSubType.Clustered),
				IndexSubType.NonClustered => nameof(IndexSubType.NonClustered),
				IndexSubType.NonClusteredColumnStore => nameof(IndexSubType.NonClusteredColumnStore),
				IndexSubType.Xml => nameof(IndexSubType.Xml),
				IndexSubType.Btree => nameof(IndexSubType.Btree),
				IndexSubType.Hash => nameof(IndexSubType.Hash),
				IndexSubType.None => nameof(IndexSubType.None),
				IndexSubType.Rtree => nameof(IndexSubType.Rtree),
				IndexSubType.NonClusteredUnique => nameof(IndexSubType.NonClusteredUnique),
				IndexSubType.Spatial => nameof(IndexSubType.Spatial),
				IndexSubType.ClusteredColumnStore => nameof(IndexSubType.ClusteredColumnStore),
				IndexSubType.NonClusteredHash => nameof(IndexSubType.NonClusteredHash),
			};
		}

		/// <summary>
		/// Matching is exact and case-sensitive, and unknown text falls back to NonClustered:
		/// "Clustered" gives Clustered, but "clustered" gives NonClustered.
		/// </summary>
		public static IndexSubType ParseIndexSubType(string subType)
		{
			return subType switch
			{
				nameof(IndexSubType.Invalid) => IndexSubType.Invalid,
				nameof(IndexSubType.Clustered) => IndexSubType.Clustered,
				nameof(IndexSubType.NonClustered) => IndexSubType.NonClustered,
				nameof(IndexSubType.NonClusteredColumnStore) => IndexSubType.NonClusteredColumnStore,
				nameof(IndexSubType.Xml) => IndexSubType.Xml,
				nameof(IndexSubType.Btree) => IndexSubType.Btree,
				nameof(IndexSubType.Hash) => IndexSubType.Hash,
				nameof(IndexSubType.None) => IndexSubType.None,
				nameof(IndexSubType.Rtree) => IndexSubType.Rtree,
				nameof(IndexSubType.NonClusteredUnique) => IndexSubType.NonClusteredUnique,
				nameof(IndexSubType.Spatial) => IndexSubType.Spatial,
				nameof(IndexSubType.ClusteredColumnStore) => IndexSubType.ClusteredColumnStore,
				nameof(IndexSubType.NonClusteredHash) => IndexSubType.NonClusteredHash,
				_ => IndexSubType.NonClustered,
			};
		}


		public static string GetDefaultName(QualifiedName tableName)
		{
			return "IDX_" + tableName.ToIdentifierString();
		}
	}

	/// <summary>
	/// The name is fixed at construction; the parameterless constructor leaves it null with
	/// direction Ascending, the enum's first member.
	/// </summary>
	public class IndexColumn
	{
		private readonly string name;
		private Index.IndexDirection indexDirection;

		public IndexColumn()
		{
		}

		// Constructor
		public IndexColumn(string name, Index.IndexDirection direction = Index.IndexDirection.Ascending)
		{
			this.name = name;
			SortDirection = direction;
		}

		public string Name
		{
			get { return name; }
		}

		public Index.IndexDirection SortDirection
		{
			get { return indexDirection; }
			set { indexDirection = value; }
		}
		public bool IsDescending
		{
			get => indexDirection == Index.IndexDirection.Descending;
		}
	}
}
