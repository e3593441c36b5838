/*
 * Represents a foreign key constraint as a value object: its name, the referenced (primary key)
 * table, the referencing table, the update and delete actions, the constraint type and the column
 * pairs. Implicit operators map it to and from Constraint, where FkTableName becomes TableName and
 * PkTableName becomes ForeignTableName. Equality compares every scalar member plus the column set,
 * ignoring column order.
 */
using System.Collections.Immutable;
using System.ComponentModel;
using System.Diagnostics;

using Meta.Model;

using Util.Extensions;

using Constraint = Meta.Model.Constraint;


namespace MetaAdapter.Base.Model;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public class FkModel : IEquatable<FkModel>
{
	public FkModel()
	{
	}

	public QualifiedNameModel Name {get; init;}

	public QualifiedNameModel PkTableName {get; init;}

	public QualifiedNameModel FkTableName {get; init;}

	[DefaultValue(ForeignKeyAction.NoAction)]
	public ForeignKeyAction UpdateAction { get; init; }

	[DefaultValue(ForeignKeyAction.NoAction)]
	public ForeignKeyAction DeleteAction { get; init; }

	public ImmutableArray<FkColumnModel> Columns { get; init; } = [];

	public ConstraintType Type { get; init; }

	private string DebuggerDisplay => $"{StringResolver.GetString(1332242010)}{StringResolver.GetString(1332326976)}{Name}{StringResolver.GetString(1332240784)}{PkTableName}{StringResolver.GetString(1332240860)}{FkTableName}";

	/// <summary>
	/// Returns null for a null model; otherwise it copies the scalars, then adds each column pair
	/// through AddFkColumn in array order, primary key column first.
	/// </summary>
	public static implicit operator Constraint(FkModel model)
	{
		if (model == null)
			return null;

		Constraint result = new()
		{
			Name = model.Name,
			Type = model.Type,
			TableName = model.FkTableName,
			ForeignTableName = model.PkTableName,
			UpdateAction = model.UpdateAction,
			DeleteAction = model.DeleteAction
		};
		model.Columns.ForEach(item => result.AddFkColumn(item.PkColumnName, item.FkColumnName));

		return result;
	}

	public static implicit operator FkModel(Constraint item)
	{
		if (item == null)
			return null;

		var items = new List<FkColumnModel>();
		// Each combined tuple holds the primary key column in Item1 and the foreign key column in
		// Item2; a null FkCombinedColumns gives an empty Columns array.
		item.FkCombinedColumns?.ForEach(x => { items.Add(new() { FkColumnName = x.Item2, PkColumnName = x.Item1 }); });

		return new()
		{
			Name = item.Name,
			PkTableName = item.ForeignTableName,
			FkTableName = item.TableName,
			UpdateAction = item.UpdateAction,
			DeleteAction = item.DeleteAction,
			Columns = [.. items],
			Type = item.Type
		};
	}

	public static bool operator ==(FkModel left, FkModel right) => Equals(left, right);

	public static bool operator !=(FkModel left, FkModel right) => !Equals(left, right);

	public virtual bool Equals(FkModel other)
	{
		if (other is null)
			return false;

		return ReferenceEquals(this, other) || HasEqualMembers(other);
	}

	public override bool Equals(object obj)
	{
		if (obj is null)
			return false;

		if (ReferenceEquals(this, obj))
			return true;

		// Requires the exact same runtime type, so through this overload a derived instance never
		// equals a base one.
		return GetType() == obj.GetType() && HasEqualMembers((FkModel)obj);
	}

	public override int GetHashCode()
	{
		int hash = Name?.GetHashCode() ?? 0;
		// Multiplying by 397 before each XOR makes member order matter. Columns is left out of the
		// hash, which still agrees with equality because equal models share all these scalars.
		hash = hash * 397 ^ (PkTableName?.GetHashCode() ?? 0);
		hash = hash * 397 ^ (FkTableName?.GetHashCode() ?? 0);
		hash = hash * 397 ^ UpdateAction.GetHashCode();
		hash = hash * 397 ^ DeleteAction.GetHashCode();
		hash = hash * 397 ^ Type.GetHashCode();
		hash = hash * 397 ^ (DebuggerDisplay?.GetHashCode() ?? 0);
		return hash;
	}

	private bool HasEqualMembers(FkModel other)
	{
		return Equals(Name, other.Name)
			&& Equals(PkTableName, other.PkTableName)
			&& Equals(FkTableName, other.FkTableName)
			&& UpdateAction == other.UpdateAction
			&& DeleteAction == other.DeleteAction
			&& Type == other.Type
			&& Equals(DebuggerDisplay, other.DebuggerDisplay)
			&& HasSameColumns(other);
	}

	private bool HasSameColumns(FkModel other)
	{
		// Column order is ignored: [a,b] and [b,a] have the same length and an empty Except, so
		// they match.
		return Columns.Length == other.Columns.Length && !Columns.Except(other.Columns).Any();
	}
}
