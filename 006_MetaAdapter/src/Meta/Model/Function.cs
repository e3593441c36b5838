/*
 * Holds one routine's name, type, dates and source text, the entry point and module for
 * assembly-backed routines, and its parameters keyed by name. Access by position walks the
 * dictionary's values, so Parameters and ParameterIndex see the parameters in that enumeration
 * order. CompareTo orders routines by name, and EqualTo compares name plus trimmed source.
 */
using Meta.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;
using Util;


namespace Meta.Model
{
	/// <summary>
	/// Our representation of a SQL function.
	/// </summary>
	public class Function : IComparable, IDatabaseObject
	{
		private readonly QualifiedName name;
		private FunctionType type;
		private DateTime createDate;
		private DateTime modifyDate;
		private string definition;
		private string definitionMapped;
		private int mechanism;
		private string entryPoint;
		private string moduleName;
		/// <summary>
		/// Keyed by parameter name; AddParameter uses Add, so a repeated name throws
		/// ArgumentException.
		/// </summary>
		private readonly Dictionary<string, ProcedureParameter> parameters = new Dictionary<string, ProcedureParameter>();

		public Function(QualifiedName name)
		{
			this.name = name;
		}

		public QualifiedName Name
		{
			get { return name; }
		}

		public FunctionType Type
		{
			get { return type; }
			set { type = value; }
		}

		public DateTime CreateDate
		{
			get { return createDate; }
			set { createDate = value; }
		}

		public DateTime ModifyDate
		{
			get { return modifyDate; }
			set { modifyDate = value; }
		}

		public string Definition
		{
			// User code of the procedure, function, or trigger
			get { return definition; }
			set { definition = value; }
		}

		public string DefinitionMapped
		{
			get { return definitionMapped; }
			set { definitionMapped = value; }
		}

		public int Mechanism
		{
			get { return mechanism; }
			set { mechanism = value; }
		}

		public string EntryPoint
		{
			// Name of the class_name.method_name that is specified when creating the assembly. 
			get { return entryPoint; }
			set { entryPoint = value; }
		}

		public string ModuleName
		{
			// Name of the assembly specified when creating the assembly. 
			get { return moduleName; }
			set { moduleName = value; }
		}

		public string ToReport()
		{
			return Definition;
		}


		public IEnumerable<ProcedureParameter> ParameterValues
		{
			get { return parameters.Values; }
		}

		/// <summary>
		/// Returns the first parameter flagged ReturnParameter, or null when none is flagged.
		/// </summary>
		public ProcedureParameter ReturnParam
		{
			get { return ParameterValues.FirstOrDefault(t => t.ReturnParameter); }
		}

		public int ParametersCount
		{
			get { return parameters.Count; }
		}

		public ProcedureParameter AddParameter(string name)
		{
			var parm = new ProcedureParameter(name);
			parameters.Add(name, parm);
			return parm;
		}

		/// <summary>
		/// Walks the values on every call and returns null for a negative or too-large index.
		/// </summary>
		public ProcedureParameter Parameters(int i)
		{
			var ix = 0;
			foreach (var item in ParameterValues)
			{
				if (ix == i)
				{
					return item;
				}

				ix++;
			}

			return null;
		}

		/// <summary>
		/// Returns a one-based position, calling Parameters for each step, and throws when no
		/// parameter matches param under ==.
		/// </summary>
		public int ParameterIndex(ProcedureParameter param)
		{
			for (int i = 0; i < ParametersCount; i++)
			{
				if (Parameters(i) == param)
				{
					return i + 1;
				}
			}

			throw new Exception("Failed in ParameterIndex.");
		}

		/// <summary>
		/// Anything that is not a Function, null included, returns 1, so this instance sorts after
		/// it; two Functions order by an ordinal comparison of Name.ToString().
		/// </summary>
		public int CompareTo(object obj)
		{
			if (obj is not Function reference)
			{
				return 1;
			}

			return string.Compare(Name.ToString(), reference.Name.ToString(), StringComparison.Ordinal);
		}

		/// <summary>
		/// Names must match under ==, then definitions are compared after trimming, so only leading
		/// or trailing whitespace differences are ignored; a null Definition on either side throws.
		/// </summary>
		public bool EqualTo(Function reference)
		{
			if (Name != reference.Name)
			{
				return false;
			}

			return Definition.Trim() == reference.Definition.Trim();
		}
	}
}
