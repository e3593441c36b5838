/*
 * Holds just the identity of a foreign key (constraint name, referenced table and referencing
 * table) and converts it both ways to TableFkInfo, mapping null to null. As a record, two
 * instances with the same three names compare equal.
 */
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;

using Meta;

namespace MetaAdapter.Base.Model;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public record FkInfoModel
{
	/// <summary>
	/// Initializes a new instance of the <see cref="FkInfoModel"/> class.
	/// </summary>
	public FkInfoModel()
	{
	}

	public QualifiedNameModel Name { get; init; }

	public QualifiedNameModel PkTableName { get; init; }

	public QualifiedNameModel FkTableName { get; init; }

	private string DebuggerDisplay => $"{StringResolver.GetString(1332240774)}{StringResolver.GetString(1332326976)}{Name}{StringResolver.GetString(1332240784)}{PkTableName}{StringResolver.GetString(1332240860)}{FkTableName}";

	[return: NotNullIfNotNull(nameof(item))]
	public static implicit operator FkInfoModel(TableFkInfo item)
	{
		if (item == null)
			return null;

		return new()
		{
			Name = item.ConstraintName,
			PkTableName = item.ForeignTableName,
			FkTableName = item.TableName
		};
	}

	/// <summary>
	/// ConstraintName comes from Name; the referencing table goes to TableName and the referenced
	/// one to ForeignTableName, the reverse of the other operator.
	/// </summary>
	[return: NotNullIfNotNull(nameof(model))]
	public static implicit operator TableFkInfo(FkInfoModel model)
	{
		if (model == null)
			return null;

		return new()
		{
			ConstraintName = model.Name,
			TableName = model.FkTableName,
			ForeignTableName = model.PkTableName
		};
	}
}
