/*
 * Turns one source row at a time into SQL text for bulk loading. Fill copies cell values from a
 * TransformingReader into the reusable Values array. GetCommaSeparatedValues then formats those
 * values per column through the engine into a shared StringBuilder. CommaSeparatedBindings is
 * built once, in the constructor, for the parameterized form of the same row. Values and the
 * builder are reused across rows, so each row must be filled and its builder used before the next
 * row is filled.
 */
using System.Text;
using Meta.Interfaces;
using Meta.Loader;
using MetaAdapter.Base.Readers;
using Util;

namespace ReplicationEngine;

/// <summary>
/// Container for loading rows in bulk-loading scenarios.
/// </summary>
internal class LoaderRow {

	#region Properties

	private readonly IDatabase _db;

	private readonly IEngine _engine;

	private readonly LoaderColumnInfo[] _columns;

	private readonly int _columnsCommaLength;

	/// <summary>
	/// All parameter bindings that would be used in an SQL DML command for this row from its designated table.
	/// </summary>
	internal string CommaSeparatedBindings { get; }

	internal object[] Values { get; }

	#endregion

	#region Constructors

	/// <param name="db">
	/// The database involved.
	/// </param>
	/// <param name="columns">
	/// All columns from the target table.
	/// </param>
	internal LoaderRow(IDatabase db, LoaderColumnInfo[] columns) {
		_sb = new(2048);
		_db = db;
		_columns = columns;
		// One less than the column count, because a separator goes after every value except the
		// last; with 3 columns it is 2, so separators follow indices 0 and 1 only.
		_columnsCommaLength = _columns.Length - 1;
		_engine = db.Engine;
		Values = new object[_columns.Length];
		// Builds one placeholder per column index 0..n-1 through db.ParameterPlaceholder and joins
		// them with the resource separator, once per table.
		CommaSeparatedBindings = string.Join(ResourceStrings.GetString(-1948797320), Enumerable.Range(0, _columns.Length).Select(db.ParameterPlaceholder));
	}

	#endregion

	/// <summary>
	/// Fills all <see cref="Values"/> from <paramref name="reader"/>, respectively.
	/// </summary>
	/// <param name="reader">
	/// A specialized <see cref="TransformingReader"/> capable of determining what SQL parameter value should be used
	/// per database record cell.
	/// </param>
	internal void Fill(TransformingReader reader) {
		// Walks the reader's fields, not the columns, so FieldCount must not exceed the column
		// count, and slots past FieldCount keep the previous row's values.
		for (int i = 0; i < reader.FieldCount; i++) {
			try {
				Values[i] = reader.GetValue(i);
			} catch (Exception ex) {
				Helper.DebugLog(ex, null, ResourceStrings.GetString(-1948797705));
				// A cell that cannot be read falls back to the type's not-null default for this
				// engine when the column forbids NULL, and to null otherwise.
				Values[i] = _columns[i].NotNull ? _columns[i].DataType.DefaultNotNullExpression(_db.Engine.Type) : null;
			}
		}
	}

	private readonly StringBuilder _sb;

	/// <summary>
	/// Applies the <see cref="Values"/> to get a string with comma-separated
	/// SQL-ready database values that can be used in an DML command, such as an <c>INSERT ... VALUES ({X})</c> in SQL.
	/// </summary>
	internal StringBuilder GetCommaSeparatedValues() {
		// The same builder is returned on every call, so the previous row's text is cleared here
		// and the caller must use it before calling again.
		_sb.Clear();
		for (int i = 0; i < _columns.Length; i++) {
			LoaderColumnInfo column = _columns[i];
			string value;
			try {
				value = _engine.SqlValue(column.DataType, column.NotNull, Values[i]);
			} catch (Exception ex) {
				Helper.DebugLog(ex, null, ResourceStrings.GetString(-1948797718));
				object nullValue = column.NotNull ? column.DataType.DefaultNotNullExpression(_db.Engine.Type) : null;
				// If formatting fails, the fallback value is formatted instead; an exception from
				// this second call is not caught.
				value = _engine.SqlValue(column.DataType, column.NotNull, nullValue);
			}
			_sb.Append(value);
			if (i < _columnsCommaLength) {
				_sb.Append(',');
			}
		}
		return _sb;
	}
}
