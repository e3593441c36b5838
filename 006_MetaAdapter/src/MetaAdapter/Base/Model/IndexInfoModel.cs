/*
 * Identifies an index by its name and owning table and converts it both ways to TableIndexInfo,
 * returning null for null input. As a record, it compares by these two values.
 */
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using Meta;

namespace MetaAdapter.Base.Model;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public record IndexInfoModel
{
	public IndexInfoModel()
	{
	}

	public string Name { get; init; }

	public QualifiedNameModel TableName { get; init; }

	private string DebuggerDisplay => $"{StringResolver.GetString(1332242154)}{StringResolver.GetString(1332326976)}{TableName}{StringResolver.GetString(1332343630)}{Name}";

	[return: NotNullIfNotNull(nameof(model))]
	public static implicit operator TableIndexInfo(IndexInfoModel model)
	{
		if (model is null)
			return null;

		return new()
		{
			IndexName = model.Name,
			TableName = model.TableName
		};
	}

	/// <summary>
	/// IndexName becomes Name, and TableName carries over unchanged in either direction.
	/// </summary>
	[return: NotNullIfNotNull(nameof(item))]
	public static implicit operator IndexInfoModel(TableIndexInfo item)
	{
		if (item is null)
			return null;

		return new()
		{
			Name = item.IndexName,
			TableName = item.TableName
		};
	}
}
