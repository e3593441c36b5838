/*
 * Names a table by a qualified database name, a table name and an optional alias, with value
 * equality over those three fields and the runtime type. Clone copies the three fields through the
 * protected copy constructor, and Deconstruct returns them in constructor order.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;
using MetaAdapter.Base.Model;

public sealed class TableReference3 : IEquatable<TableReference3>
{
	private QualifiedNameModel qualifiedName;

	private string tableName;

	private string alias;

	/// <summary>
	/// The parameters land in differently named fields: databaseAlias goes to qualifiedName, schema
	/// to tableName, and name to alias, which stays null when omitted.
	/// </summary>
	public TableReference3(QualifiedNameModel databaseAlias, string schema, string name = null)
	{
		qualifiedName = databaseAlias;
		tableName = schema;
		alias = name;
	}

	protected TableReference3(TableReference3 other)
	{
		qualifiedName = other.qualifiedName;
		tableName = other.tableName;
		alias = other.alias;
	}

	protected Type EqualityContract()
	{
		return typeof(TableReference3);
	}

	public QualifiedNameModel GetQualifiedName()
	{
		return qualifiedName;
	}

	public void SetQualifiedName(QualifiedNameModel value)
	{
		qualifiedName = value;
	}

	public string GetTableName()
	{
		return tableName;
	}

	public void SetTableName(string value)
	{
		tableName = value;
	}

	/// <summary>
	/// Alias can be set only at construction or in an object initializer, while the other two
	/// fields have setters; changing those on an instance used as a dictionary key alters its hash.
	/// </summary>
	public string Alias
	{
		get
		{
			return alias;
		}
		init
		{
			alias = value;
		}
	}

	public override string ToString()
	{
		// Printed under the name QualifiedNameOptions with DatabaseAlias, Schema and Name labels,
		// which match the constructor parameters rather than the fields.
		StringBuilder stringBuilder = new StringBuilder("QualifiedNameOptions");
		stringBuilder.Append(" { ");
		if (PrintMembers(stringBuilder))
		{
			stringBuilder.Append(' ');
		}
		stringBuilder.Append('}');
		return stringBuilder.ToString();
	}

	protected bool PrintMembers(StringBuilder builder)
	{
		RuntimeHelpers.EnsureSufficientExecutionStack();
		builder.Append("DatabaseAlias = ");
		builder.Append((object)GetQualifiedName());
		builder.Append(", Schema = ");
		builder.Append((object)GetTableName());
		builder.Append(", Name = ");
		builder.Append((object)Alias);
		return true;
	}

	public static bool operator !=(TableReference3 left, TableReference3 right)
	{
		return !(left == right);
	}

	public static bool operator ==(TableReference3 left, TableReference3 right)
	{
		return (object)left == right || ((object)left != null && left.Equals(right));
	}

	public override int GetHashCode()
	{
		return (((EqualityComparer<Type>.Default.GetHashCode(EqualityContract()) * -1521134295) + EqualityComparer<QualifiedNameModel>.Default.GetHashCode(qualifiedName)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(tableName)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(alias);
	}

	public override bool Equals(object other)
	{
		return Equals(other as TableReference3);
	}

	public bool Equals(TableReference3 other)
	{
		// Strings compare with the default comparer, which is ordinal and case-sensitive, so dbo
		// and DBO differ.
		return (object)this == other || ((object)other != null && EqualityContract() == other.EqualityContract() && EqualityComparer<QualifiedNameModel>.Default.Equals(qualifiedName, other.qualifiedName) && EqualityComparer<string>.Default.Equals(tableName, other.tableName) && EqualityComparer<string>.Default.Equals(alias, other.alias));
	}

	public TableReference3 Clone()
	{
		return new TableReference3(this);
	}

	public void Deconstruct(out QualifiedNameModel databaseAlias, out string schema, out string name)
	{
		databaseAlias = GetQualifiedName();
		schema = GetTableName();
		name = Alias;
	}
}
