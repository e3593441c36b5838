/*
 * Table model for Firebird databases: columns added by name are created as FirebirdColumn with the
 * parent database's engine.
 */
using System;

using Meta;
using Meta.Interfaces;
using Meta.Model;



namespace MetaAdapter.Dbs.Firebird;

#region Using directives

#endregion

public class FirebirdTable : Meta.Model.Table
{
	/// <summary>
	/// Instances come from FirebirdDatabase.NewTable, which passes itself as db.
	/// </summary>
	public FirebirdTable(QualifiedName        name, FirebirdDatabase db) : base(name, db) { }

	/// <exception cref="T:System.ArgumentNullException"><paramref name="colName" /> is <see langword="null" />.</exception>
	/// <exception cref="ArgumentOutOfRangeException"></exception>
	/// <exception cref="InvalidOperationException"></exception>
	public override TableColumn AddColumn(string colName)
		=> AddColumn(new FirebirdColumn(colName, ParentDatabase.Engine));
}
