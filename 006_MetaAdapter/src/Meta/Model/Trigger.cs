/*
 * Models one database trigger and builds the SQL that drops or alters it. ParseTime and
 * EnableAction turn SQL keywords into the trigger's timing and activating events, and StrTime and
 * StrActivates turn them back into keywords. AlterTriggerDDL and DropTriggerDDL get the engine
 * type, the statement delimiter and the name expansion from the parent database given to the
 * constructor, so that database must be non-null before either is read.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using Meta.Interfaces;

namespace Meta.Model
{
    public class Trigger
        : IDatabaseObject
    {
	    /// <summary>
	    /// Only EnableAction writes here and it only stores true, so each key present is an active
	    /// event. Enabling the same event twice changes nothing.
	    /// </summary>
	    private readonly Dictionary<TriggerActivates, bool> _activates
		    = new Dictionary<TriggerActivates, bool>();

		public Trigger(QualifiedName name, Database parentDB)
		{
			_parentDB = parentDB;
			_name = name;
		}

		/// <summary>
		/// The dates have internal setters only, so code outside the assembly can set them only
		/// through this constructor.
		/// </summary>
		public Trigger(
			QualifiedName name,
			DateTime pCreate, 
			DateTime pModify, 
			Database parentDB) : this(name, parentDB)
		{
			SetCreateDate(pCreate);
			SetModifyDate(pModify);
		}

		private DateTime _create;
		public DateTime CreateDate
		{
			get
			{
				return _create;
			}
		}
		
		internal void SetCreateDate( DateTime a )
		{
			_create = a;
		}


		private DateTime _modify;
		public DateTime ModifyDate
		{
			get
			{
				return _modify;
			}
		}

		internal void SetModifyDate(DateTime a)
		{
			_modify = a;
		}
		
		private QualifiedName _tableName;
		public QualifiedName TableName
		{
			get
			{
				return _tableName;
			}
			set
			{
				_tableName = value;
			}
		}

		private readonly QualifiedName _name;
		public QualifiedName Name
		{
			get
			{
				return _name;
			}
		}

		private string _definition;
		public string Definition
		{
			get
			{
				return _definition;
			}
			set
			{
				_definition = value;
			}
		}
		
		private string _definition_mapped;
		public string DefinitionMapped
		{
			get
			{
				return _definition_mapped;
			}
			set
			{
				_definition_mapped = value;
			}
		}

		private string _user;
		public string User
		{
			get
			{
				return _user;
			}
			set
			{
				_user = value;
			}
		}

		private int _sqno;
		public int SequenceNumber
		{
			get
			{
				return _sqno;
			}
			set
			{
				_sqno = value;
			}
		}

		private readonly IDatabase _parentDB;
		public IDatabase ParentDatabase
		{
			get
			{
				return _parentDB;
			}
		}

		private bool _disabled = false;
		public bool IsDisabled
		{
			get
			{
				return _disabled;
			}
			set
			{
				_disabled = value;
			}
		}
		
		private bool _forreplication = false;
		public bool IsForReplication
		{
			get
			{
				return _forreplication;
			}
			set
			{
				_forreplication = value;
			}
		}

		private string _body;
		public string Body
		{
			get
			{
				return _body;
			}
			set
			{
				_body = value;
			}
		}

		/// <summary>
		/// Builds a new array on each read, in dictionary enumeration order, which is why EqualTo
		/// sorts both sides before comparing them.
		/// </summary>
		public TriggerActivates[] ActivatesOn
		{
			get
			{
				return _activates
					.Where(static a=> a.Value)
					.Select(static a=> a.Key)
					.ToArray();
			}
		}

		public string AlterTriggerDDL
		{
			get
			{
				// On SQL Server this finds CREATE in the definition and puts the ALTER prefix
				// before the text from a fixed offset past that point. Other engines get a DROP
				// TRIGGER for the expanded name, then the whole stored definition on the next
				// line.
				if (ParentDatabase.Engine.Type == EngineType.SQLServer)
				{
					int i = Definition.IndexOf(SqlConsts.CREATE);
					if (i == -1)
						i = 0;

					return Meta.StandardSqlConsts.ALTER_ + Definition.Substring(i +  6);
				}

				StringBuilder sb = new StringBuilder();
				sb.AppendLine($"DROP TRIGGER {ParentDatabase.Expanded(Name)}{ParentDatabase.Engine.StatementDelimiter}");
				sb.AppendLine(Definition);

				return sb.ToString();
			}
		}

		public void EnableAction(TriggerActivates activates)
		{
			_activates[activates] = true;
		}

		/// <summary>
		/// Upper-cases the input before matching, so lower-case forms of the three event keywords
		/// are accepted. Any other text throws SwitchExpressionException with the input.
		/// </summary>
		public void EnableAction(string action)
		{
			switch( action.ToUpperInvariant() )
			{
				case SqlConsts.INSERT:
					EnableAction(TriggerActivates.Insert);
					break;
				case SqlConsts.UPDATE:
					EnableAction(TriggerActivates.Update);
					break;
				case SqlConsts.DELETE:
					EnableAction(TriggerActivates.Delete);
					break;
				default:
					throw new SwitchExpressionException(action);
			}
		}

		public String StrTime
		{
			get
			{
				// Keeps only the before, after or instead-of part. BeforeEachRow and BeforeEvent
				// both give BEFORE, and ParseTime reads BEFORE back as BeforeStatement.
				return this.TriggerTime switch
				{
					TriggerTime.BeforeStatement => SqlConsts.BEFORE,
					TriggerTime.AfterStatement => SqlConsts.AFTER,
					TriggerTime.BeforeEachRow => SqlConsts.BEFORE,
					TriggerTime.AfterEachRow => SqlConsts.AFTER,
					TriggerTime.BeforeEvent => SqlConsts.BEFORE,
					TriggerTime.AfterEvent => SqlConsts.AFTER,
					TriggerTime.InsteadOf => SqlConsts.INSTEAD_OF,
					_ => throw new SwitchExpressionException(TriggerTime)
				};

			}
		}

		private TriggerTime _time;
		public TriggerTime TriggerTime
		{
			get
			{
				return _time;
			}
			set
			{
				_time = value;
			}
		}

		/// <summary>
		/// Compares name, user, timing, the set of activating events in any order, and body.
		/// Definition, table, dates, sequence number and the disabled and replication flags play no
		/// part. A null user on either side counts as an empty string.
		/// </summary>
		public bool EqualTo(Trigger reference)
		{
			string b = reference.User ?? String.Empty;

			if (Name != reference.Name)
				return false;

			if ((User ?? String.Empty) != b)
				return false;

			if (TriggerTime != reference.TriggerTime)
				return false;

			if (!ActivatesOn.OrderBy(static a => a).SequenceEqual(reference.ActivatesOn.OrderBy(static a => a)))
				return false;

			if (Body != reference.Body)
				return false;

			return true;
		}

		public bool NameEqualTo(Trigger reference)
		{
			return Name == reference.Name;
		}

		/// <summary>
		/// Matches the text exactly, without the case folding that EnableAction does. Bare BEFORE
		/// and AFTER become statement-level timing, and unknown text throws
		/// SwitchExpressionException.
		/// </summary>
		public void ParseTime( string s )
		{
			switch (s)
			{
				case SqlConsts.BEFORE:
				case SqlConsts.BEFORE_STATEMENT:
					this.TriggerTime = TriggerTime.BeforeStatement;
					break;
				case SqlConsts.AFTER:
				case SqlConsts.AFTER_STATEMENT:
					this.TriggerTime = TriggerTime.AfterStatement;
					break;
				case SqlConsts.BEFORE_EACH_ROW:
					this.TriggerTime = TriggerTime.BeforeEachRow;
					break;
				case SqlConsts.AFTER_EACH_ROW:
					this.TriggerTime = TriggerTime.AfterEachRow;
					break;
				case SqlConsts.BEFORE_EVENT:
					this.TriggerTime = TriggerTime.BeforeEvent;
					break;
				case SqlConsts.AFTER_EVENT:
					this.TriggerTime = TriggerTime.AfterEvent;
					break;
				case SqlConsts.INSTEAD_OF:
					this.TriggerTime = TriggerTime.InsteadOf;
					break;
				default:
					throw new SwitchExpressionException(s);
			}
		}

		public static String StrActivates( TriggerActivates activates )
		{
			return activates switch
			{
				TriggerActivates.Insert => SqlConsts.INSERT,
				TriggerActivates.Update => SqlConsts.UPDATE,
				TriggerActivates.Delete => SqlConsts.DELETE,
				_ => throw new SwitchExpressionException(activates)
			};

		}

		/// <summary>
		/// The doubled braces survive interpolation as a {0} placeholder, which String.Format then
		/// fills with the expanded name. The delimiter goes in during interpolation.
		/// </summary>
		public String DropTriggerDDL => String.Format($"DROP TRIGGER {{0}}{ParentDatabase.Engine.StatementDelimiter}",
															  ParentDatabase.Expanded(Name));

		public QualifiedName ObjectName
		{
			get
			{
				return Name;
			}
		}

		public IDatabaseObject[] SubObjects
		{
			get
			{
				return new IDatabaseObject[0];
			}
		}

		public string ToReport()
		{
			return StandardSqlConsts.TRIGGER;
		}
	}
}
