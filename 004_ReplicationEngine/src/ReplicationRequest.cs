/*
 * Carries one replication request: source and target table, column list, table names and a filter,
 * with value-style equality, cloning and a text form. DatabaseReplicator reads it in three ways.
 * The table count chooses the count or script path, the first table and column feed the count, and
 * the columns index the row read from the script.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;
using Meta;

public sealed class ReplicationRequest : IEquatable<ReplicationRequest>
{
	private QualifiedName sourceTable;
	private QualifiedName targetTable;
	private String[] columns;
	private String[] tableNames;
	private String filter;
	public ReplicationRequest ()
	{
	}

	/// <summary>
	/// This is a shallow copy: a Clone result shares the columns and tableNames arrays with the
	/// original, so changing an element in one changes it in both.
	/// </summary>
	protected ReplicationRequest (ReplicationRequest original)
	{
		sourceTable = original.sourceTable;
		targetTable = original.targetTable;
		columns = original.columns;
		tableNames = original.tableNames;
		filter = original.filter;
	}

	protected Type EqualityType ()
	{
		return typeof (ReplicationRequest);
	}

	public QualifiedName GetSourceTable ()
	{
		return sourceTable;
	}

	public void SetSourceTable (QualifiedName value)
	{
		sourceTable = value;
	}

	public QualifiedName GetTargetTable ()
	{
		return targetTable;
	}

	public void SetTargetTable (QualifiedName value)
	{
		targetTable = value;
	}

	/// <summary>
	/// Returns the stored array, not a copy, and null until SetColumns is called.
	/// </summary>
	public String [] GetColumns ()
	{
		return columns;
	}


	public void SetColumns (String [] value)
	{
		columns = value;
	}


	/// <summary>
	/// The replicator branches on this array's length, so it must be set before replication.
	/// </summary>
	public String [] GetTableNames ()
	{
		return tableNames;
	}


	public void SetTableNames (String [] value)
	{
		tableNames = value;
	}


	public String GetFilter ()
	{
		return filter;
	}

	public void SetFilter (String value)
	{
		filter = value;
	}


	public override String ToString ()
	{
		StringBuilder builder = new StringBuilder (ResourceStrings.GetString (-1948837572));

		builder.Append (ResourceStrings.GetString (-1948799053));
		if (AppendMembers (builder))
			builder.Append (' ');

		builder.Append ('}');
		return builder.ToString ();
	}


	/// <summary>
	/// Arrays are appended through their own ToString, which gives the array type name rather than
	/// the elements.
	/// </summary>
	protected Boolean AppendMembers (StringBuilder builder)
	{
		RuntimeHelpers.EnsureSufficientExecutionStack ();
		builder.Append (ResourceStrings.GetString (-1948842286));
		builder.Append ((Object) GetSourceTable ());
		builder.Append (ResourceStrings.GetString (-1948842641));
		builder.Append ((Object) GetTargetTable ());
		builder.Append (ResourceStrings.GetString (-1948836129));
		builder.Append ((Object) GetColumns ());
		builder.Append (ResourceStrings.GetString (-1948836097));
		builder.Append ((Object) GetTableNames ());
		builder.Append (ResourceStrings.GetString (-1948836193));
		builder.Append ((Object) GetFilter ());
		return true;
	}


	public static Boolean operator != (ReplicationRequest left, ReplicationRequest right)
	{
		return !(left == right);
	}


	public static Boolean operator == (ReplicationRequest left, ReplicationRequest right)
	{
		return ReferenceEquals (left, right) || (left is not null && left.Equals (right));
	}


	public override Int32 GetHashCode ()
	{
		unchecked
		{
			// unchecked lets the multiply-and-add chain wrap on overflow instead of throwing under
			// a checked build.
			Int32 hash = ((((EqualityComparer <Type>.Default.GetHashCode (EqualityType ()) * -1521134295 + EqualityComparer <QualifiedName>.Default.GetHashCode (sourceTable)) * -1521134295 + EqualityComparer <QualifiedName>.Default.GetHashCode (targetTable)) * -1521134295 + EqualityComparer <String[]>.Default.GetHashCode (columns)) * -1521134295 + EqualityComparer <String[]>.Default.GetHashCode (tableNames)) * -1521134295 + EqualityComparer <String>.Default.GetHashCode (filter);

			return hash;
		}
	}


	public override Boolean Equals (Object other)
	{
		return this.Equals (other as ReplicationRequest);
	}


	public Boolean Equals (ReplicationRequest other)
	{
		// Arrays are compared with the default comparer, which for arrays is reference equality.
		// Two requests with the same column names held in separate arrays are therefore not equal.
		return ReferenceEquals (this, other) || (other is not null && EqualityType () == other.EqualityType () && EqualityComparer <QualifiedName>.Default.Equals (sourceTable, other.sourceTable) && EqualityComparer <QualifiedName>.Default.Equals (targetTable, other.targetTable) && EqualityComparer <String[]>.Default.Equals (columns, other.columns) && EqualityComparer <String[]>.Default.Equals (tableNames, other.tableNames) && EqualityComparer <String>.Default.Equals (filter, other.filter));
	}


	public ReplicationRequest Clone ()
	{
		return new ReplicationRequest (this);
	}

}
