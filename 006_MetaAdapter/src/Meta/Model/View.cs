/*
 * Holds a view's name, dates, source and definition texts, and whether it is materialized.
 * ToReport returns the stored Definition, which is null until one is set.
 */
using System;
using Meta.Interfaces;


namespace Meta.Model
{
    public class View 
        : IDatabaseObject
    {
		public View(QualifiedName name)
		{
			_name = name;
		}
		
		private readonly QualifiedName _name;
		public QualifiedName Name
		{
			get
			{
				return _name;
			}
		}

		private DateTime _create;
		public DateTime CreateDate
		{
			get
			{
				return _create;
			}
			set
			{
				_create = value;
			}
		}
		
		private DateTime _modify;
		public DateTime ModifyDate
		{
			get
			{
				return _modify;
			}
			set
			{
				_modify = value;
			}
		}

		private string? _source;
		public string? Source
		{
			get
			{
				return _source;
			}
			set
			{
				_source = value;
			}
		}

		private string? _definition;
		public string? Definition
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
		
		private string? _definition_mapped;
		public string? DefinitionMapped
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

		private bool _mzed;
		public bool IsMaterialized
		{
			get
			{
				return _mzed;
			}
			set
			{
				_mzed = value;
			}
		}

		/// <summary>
		/// No placeholder is built here, unlike UserDataType, so callers must handle a null report.
		/// </summary>
		public string? ToReport()
		{
			return Definition;
		}
	}
}
