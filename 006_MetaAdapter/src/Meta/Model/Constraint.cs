/*
 * Holds one table constraint (primary key, unique, foreign key, check or default) and renders it
 * as one line of a table definition. Local columns live in an ordered list, while a foreign key
 * also maps each local column to the column it references, so the two-argument AddFkColumn must
 * add a pair before the params overload can change its target. Ddl reads Type, Clustered, both
 * column lists and the two actions, and passes every name through the database's Expanded method;
 * the static helpers turn foreign-key actions into text and back.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Meta.Interfaces;

namespace Meta.Model
{
	public class Constraint : IColumnConstraint, IDatabaseObject
	{
		private ConstraintType type;
		private QualifiedName name;
		private QualifiedName tableName;
		private QualifiedName foreignTableName;
		private string definition;
		private string definitionMapped;
		private bool disabled;
		/// <summary>
		/// Starts true, so a new constraint counts as trusted until this is cleared.
		/// </summary>
		private bool trusted = true;
		/// <summary>
		/// Starts true, so Ddl writes Clustered for a primary key unless this is set false.
		/// </summary>
		private bool clustered = true;
		private readonly List<string> localColumns = new List<string>();
		/// <summary>
		/// Maps each foreign-key local column to its referenced column; only the two-argument
		/// AddFkColumn adds keys, so columns added through AddColumns have no entry here.
		/// </summary>
		private readonly IDictionary<string, string> fgnColumns = new Dictionary<string, string>();
		private ForeignKeyAction updateAction;
		private ForeignKeyAction deleteAction;

		#region Constructors
		public Constraint()
		{
		}

		public Constraint(string name)
		{
			Name = new QualifiedName(name);
		}

		public Constraint(QualifiedName constraintName, QualifiedName tableName, ConstraintType type = ConstraintType.Unknown)
		{
			Name = constraintName;
			TableName = tableName;
			Type = type;
		}

		public Constraint(string name, QualifiedName tableName, ConstraintType type = ConstraintType.Unknown) : this(new QualifiedName(name), tableName, type)
		{
		}
		#endregion Constructors  

		public ConstraintType Type
		{
			get { return type; }
			set { type = value; }
		}

		public QualifiedName Name
		{
			get { return name; }
			set { name = value; }
		}

		public string ConstraintName
		{
			get { return Name.Name; }
		}

		public QualifiedName TableName
		{
			get { return tableName; }
			set { tableName = value; }
		}

		public QualifiedName ForeignTableName
		{
			get { return foreignTableName; }
			set { foreignTableName = value; }
		}

		public string Definition
		{
			get { return definition; }
			set { definition = value; }
		}

		public string DefinitionMapped
		{
			get { return definitionMapped; }
			set { definitionMapped = value; }
		}

		public bool Disabled
		{
			get { return disabled; }
			set { disabled = value; }
		}

		public bool Trusted
		{
			get { return trusted; }
			set { trusted = value; }
		}

		public bool Clustered
		{
			get { return clustered; }
			set { clustered = value; }
		}

		public void ColumnsClear()
		{
			localColumns.Clear();
			fgnColumns.Clear();
		}

		public void AddColumns(params string[] ixColumnNames)
		{
			localColumns.AddRange(ixColumnNames);
		}

		public string[] Columns
		{
			get { return localColumns.ToArray(); }
		}

		public string[] ForeignColumns
		{
			get { return fgnColumns.Values.ToArray(); }
		}

		/// <summary>
		/// Throws KeyNotFoundException for a column never passed to AddFkColumn(localCol, fgnCol).
		/// </summary>
		public string ReferencedColumn(string column)
		{
			return fgnColumns[column];
		}

		/// <summary>
		/// Pairs local and foreign columns by position and pads with null when there are fewer
		/// foreign columns: Columns [A, B] with ForeignColumns [X] gives (A, X), (B, null).
		/// </summary>
		public (string fgn, string fkCol)[] FkCombinedColumns
		{
			get
			{
				return Columns.Select((a, b) =>
				                             (a, ForeignColumns.Length > b
					                              ? ForeignColumns[b]
					                              : null)).ToArray();
			}
		}

		/// <summary>
		/// Adding the same local column again lists it twice in Columns but keeps one mapping, the
		/// later one.
		/// </summary>
		public void AddFkColumn(string localCol, string fgnCol)
		{
			localColumns.Add(localCol)            ;
			fgnColumns[localCol] = fgnCol                ;
		}


		/// <summary>
		/// Overwrites the referenced column of existing entries in dictionary order, one array item
		/// per entry; extra items are ignored, entries past the end of the array keep their value,
		/// and any exception is logged, not rethrown.
		/// </summary>
		public void AddFkColumn(params string[] fgnCol)
		{
			try
			{
				int i = 0;
				foreach (var cols in fgnColumns)
				{
					if (i >= fgnCol.Length)
					{
						break;
					}

					fgnColumns[cols.Key] = fgnCol[i++];
				}
			}
			catch (Exception ex)
			{
				_ = Util.Helper.DebugLog(ex, null, nameof(AddFkColumn) + " :~_" );
			}
		}

		/// <summary>
		/// True only for a foreign key whose table name equals its referenced table name under
		/// QualifiedName's == operator.
		/// </summary>
		public bool IsSelfReferencing()
		{
			return type == ConstraintType.ForeignKey && tableName == foreignTableName;
		}

		public ForeignKeyAction UpdateAction
		{
			get { return updateAction; }
			set { updateAction = value; }
		}

		public ForeignKeyAction DeleteAction
		{
			get { return deleteAction; }
			set { deleteAction = value; }
		}

		public enum ForeignKeyActionType
		{
			None,
			Delete,
			Update,
		}

		public static string StrForeignKeyAction(ForeignKeyActionType actionType, ForeignKeyAction action)
		{
			// NoAction adds no clause, so no bare ON UPDATE / ON DELETE is left behind.
			return action == ForeignKeyAction.NoAction ? string.Empty : (actionType switch
			{
				ForeignKeyActionType.None => string.Empty,
				ForeignKeyActionType.Delete => "ON DELETE",
				ForeignKeyActionType.Update => "ON UPDATE",
			}) + " " + StrForeignKeyAction(action);
		}


		/// <summary>
		/// NoAction gives an empty string, so it adds no clause text; a value outside the listed
		/// cases throws SwitchExpressionException.
		/// </summary>
		public static string StrForeignKeyAction(ForeignKeyAction action)
		{
			return action switch
			{
				ForeignKeyAction.NoAction => string.Empty,
				ForeignKeyAction.Cascade => "CASCADE",
				ForeignKeyAction.SetNull => "SET NULL",
				ForeignKeyAction.SetDefault => "SET DEFAULT",
				ForeignKeyAction.Restrict => "RESTRICT",
			};
		}

		/// <summary>
		/// Matching is exact and case-sensitive after trimming, and unknown text falls back to
		/// NoAction: " CASCADE " gives Cascade, but "cascade" gives NoAction.
		/// </summary>
		public static ForeignKeyAction ParseForeignKeyAction(string strAction)
		{
			return strAction.Trim() switch
			{
				"NO ACTION" => ForeignKeyAction.NoAction,
				"CASCADE" => ForeignKeyAction.Cascade,
				"SET NULL" => ForeignKeyAction.SetNull,
				"SET DEFAULT" => ForeignKeyAction.SetDefault,
				"RESTRICT" => ForeignKeyAction.Restrict,
				_ => ForeignKeyAction.NoAction,
			};
		}


		/// <summary>
		/// Same as ParseForeignKeyAction except that RESTRICT also yields NoAction, so Restrict
		/// never comes out of it.
		/// </summary>
		public static ForeignKeyAction ParseForeignKeyActionWithoutRestrict(string strAction)
		{
			return strAction.Trim() switch
			{
				"NO ACTION" => ForeignKeyAction.NoAction,
				"CASCADE" => ForeignKeyAction.Cascade,
				"SET NULL" => ForeignKeyAction.SetNull,
				"SET DEFAULT" => ForeignKeyAction.SetDefault,
				"RESTRICT" => ForeignKeyAction.NoAction,
				_ => ForeignKeyAction.NoAction,
			};
		}

		/// <summary>
		/// One flag controls both the update and the delete clause.
		/// </summary>
		public string Ddl(IDatabase db, bool restrictActions = true)
		{
			return Ddl(db, restrictActions, restrictActions);
		}

		/// <summary>
		/// The two flags only decide whether the update and delete action texts are appended; a
		/// Default constraint renders as an empty string, and any other unlisted type throws
		/// SwitchExpressionException.
		/// </summary>
		public string Ddl(IDatabase db, bool updateAction, bool deleteAction)
		{
			var columns = string.Join(", ", Columns.Select(db.Expanded));
			switch (Type)
			{
				case ConstraintType.PrimaryKey:
					// A null adds nothing, so a clustered key reads "Clustered Primary Key" and a
					// non-clustered one "Non-Clustered Primary Key".
					var strC = Clustered ? null : "Non-";
					return $"    Constraint {db.Expanded(Name)} {strC}Clustered Primary Key ({columns}),";
				case ConstraintType.UniqueKey:
					return $"    Constraint {db.Expanded(Name)} Unique ({columns}),";
				case ConstraintType.ForeignKey:
					var fgnCols = string.Join(", ", ForeignColumns.Select(db.Expanded));
					var updAction = updateAction ? " " + Constraint.StrForeignKeyAction(Constraint.ForeignKeyActionType.Update, UpdateAction) : null;
					var delAction = deleteAction ? " " + Constraint.StrForeignKeyAction(Constraint.ForeignKeyActionType.Delete, DeleteAction) : null;
					return $"    Constraint {db.Expanded(Name)} Foreign Key ({columns}) References {db.Expanded(ForeignTableName)} ({fgnCols}){updAction}{delAction},";
				case ConstraintType.Check:
					return $"    Constraint {db.Expanded(Name)} Check ({Definition}),";
				case ConstraintType.Default:
					return string.Empty;
				default:
					throw new SwitchExpressionException(Type);
			}
		}

		public string ToReport()
		{
			return "Constraint: ";
		}
	}
}
