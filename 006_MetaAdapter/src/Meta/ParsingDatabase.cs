/*
 * An abstract database that keeps views, procedures and functions in its Metadata store and builds
 * the SQL that drops or alters them. The list, count, find, add and clear members all pass
 * straight to Metadata. The GetOrAdd methods call Find first and create and register a new object
 * only when it returns null. The virtual Fetch methods here only empty their collection and return
 * a finished task; derived engines can override them. The alter DDL is always a drop statement
 * followed by the stored definition.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data.Common;
using System.Threading.Tasks;

using Meta.Interfaces;
using System.Diagnostics.CodeAnalysis;
using Meta.Model;

namespace Meta
{
	public abstract class ParsingDatabase  
		: Database,
      	IParsingDatabase
	{
		protected ParsingDatabase(Server parentServer, string? name = null) : base(parentServer, name)
        {
        }

		/// <summary>
		/// All four capability flags are true by default; derived classes can override them to
		/// report false.
		/// </summary>
		public virtual bool SupportsViews
		{
			get
			{
				return true;
			}
		}

		public virtual bool SupportsTriggers
		{
			get
			{
				return true;
			}
		}

		public virtual bool SupportsFunctions
		{
			get
			{
				return true;
			}
		}

		public virtual bool SupportsProcedures
		{
			get
			{
				return true;
			}
		}

		#region Views

		public IEnumerable<View> Views
		{
			get
			{
				return this.Metadata.Views;
			}
		}

		public int ViewCount
		{
			get
			{
				return this.Metadata.ViewCount;
			}
		}

		public void ClearViews()
		{
			this.Metadata.ClearViews();
		}

		public void AddView(View item)
		{
			this.Metadata.AddView(item);
		}

		/// <summary>
		/// Does no lookup of its own, so whether a second view with the same name is kept depends
		/// on Metadata.
		/// </summary>
		public View AddView(QualifiedName name)
		{
			View entry = new View(name);
			this.Metadata.AddView(entry);
			return entry;
		}
		
		public View GetOrAddView(QualifiedName name)
		{
			View? entry = FindView(name);

			if (entry == null)
				return AddView(name);

			return entry;
		}

		public View? FindView(QualifiedName name)
		{
			return this.Metadata.FindView(name);
		}

		public virtual Task FetchViewsDdl()
		{
			ClearViews();

			return Task.CompletedTask;
		}

		public virtual String GetAlterViewDdl(View item)
		{
			StringBuilder sb = new StringBuilder();
			// Puts the drop statement for the item's name on its own line, then its Definition. A
			// null definition gives just an empty line after the drop.
			sb.AppendLine(DropViewDdl(item.Name));
			sb.AppendLine(item.Definition);
			return sb.ToString();
		}

		public virtual String DropViewDdl(QualifiedName name)
		{
			// Joins the constant, a space, the engine-expanded name and the engine's delimiter.
			return StandardSqlConsts.DROP_VIEW + " " + Expanded(name) + Engine.StatementDelimiter;
		}
		#endregion

		#region Procedures

		public IEnumerable<Procedure> Procedures
		{
			get
			{
				return this.Metadata.Procedures;
			}
		}

		public int ProcedureCount
		{
			get
			{
				return this.Metadata.ProcedureCount;
			}
		}

		public void ClearProcedures()
		{
			this.Metadata.ClearProcedures();
		}

		public void AddProcedure(Procedure item)
		{
			this.Metadata.AddProcedure(item);
		}

		public Procedure AddProcedure(QualifiedName name)
		{
			Procedure entry = new Procedure(name);
			this.Metadata.AddProcedure(entry);
			return entry;
		}
		
		public Procedure GetOrAddProcedure(QualifiedName name)
		{
			Procedure? entry = FindProcedure(name);

			if (entry == null)
				return AddProcedure(name);

			return entry;
		}

		public Procedure? FindProcedure(QualifiedName name)
		{
			return this.Metadata.FindProcedure(name);
		}

		public virtual Task FetchProceduresDdl()
		{
			ClearProcedures();

			return Task.CompletedTask;
		}

		public virtual String DropProcedureDdl(QualifiedName name)
		{
			return StandardSqlConsts.DROP_PROCEDURE + " " + Expanded(name) + Engine.StatementDelimiter;
		}

		public virtual String GetAlterProcedureDdl(Procedure item)
		{
			StringBuilder sb = new StringBuilder();
			sb.AppendLine(DropProcedureDdl(item.Name));
			sb.AppendLine(item.Definition);
			return sb.ToString();
		}

		#endregion

		#region Functions

		public IEnumerable<Function> Functions
		{
			get
			{
				return this.Metadata.Functions;
			}
		}

		public int FunctionCount
		{
			get
			{
				return this.Metadata.FunctionCount;
			}
		}

		public void ClearFunctions()
		{
			this.Metadata.ClearFunctions();
		}

		public void AddFunction(Function item)
		{
			this.Metadata.AddFunction(item);
		}

		public Function AddFunction(QualifiedName name)
		{
			Function entry = new Function(name);
			this.Metadata.AddFunction(entry);
			return entry;
		}
		
		public Function GetOrAddFunction(QualifiedName name)
		{
			Function? entry = FindFunction(name);

			if (entry == null)
				return AddFunction(name);

			return entry;
		}

		public Function? FindFunction(QualifiedName name)
		{
			return this.Metadata.FindFunction(name);
		}

		public virtual Task FetchFunctionsDdl()
		{
			ClearFunctions();
			
			return Task.CompletedTask;
		}
		
		/// <summary>
		/// The base version acts like the other Fetch methods: it only clears the trigger list.
		/// </summary>
		public virtual Task FetchTriggersDdl()
		{
			ClearTriggers();
			
			return Task.CompletedTask;
		}

		public virtual String DropFunctionDdl(QualifiedName name)
		{
			return StandardSqlConsts.DROP_FUNCTION + " " + Expanded(name) + Engine.StatementDelimiter;
		}

		public virtual String GetAlterFunctionDdl(Function item)
		{
			StringBuilder sb = new StringBuilder();
			sb.AppendLine(DropFunctionDdl(item.Name));
			sb.AppendLine(item.Definition);
			return sb.ToString();
		}
		#endregion

		public override int ObjectsCount
		{
			get
			{
				// Adds up seven per-kind counts. For example, 2 types, 10 tables, 3 views, 1
				// trigger, 4 functions, 5 procedures and 0 sequences give 25.
				return UserDataTypeCount + TableCount + ViewCount + TriggerCount
					+ FunctionCount + ProcedureCount + SequenceCount;
			}
		}
	}
}
