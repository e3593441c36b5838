/*
 * Describes one index column by name and sort direction and converts it both ways to IndexColumn,
 * mapping null to null.
 */
using System.ComponentModel;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using Meta.Model;
using Index = Meta.Model.Index;

namespace MetaAdapter.Base.Model;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public record IndexColumnModel
{
	public IndexColumnModel()
	{
	}

	public string Name { get; init; }

	/// <summary>
	/// The attribute does not set the property; an unset Direction holds the enum's default value.
	/// </summary>
	[DefaultValue(Index.IndexDirection.Ascending)]
	public Index.IndexDirection Direction { get; init; }

	private string DebuggerDisplay => $"{StringResolver.GetString(1332241974)}{StringResolver.GetString(1332326976)}{Name}{StringResolver.GetString(1332343630)}{Direction}";

	[return:NotNullIfNotNull(nameof(model))]
	public static implicit operator IndexColumn(IndexColumnModel model)
	{
		if (model == null)
			return null;

		// The initializer overwrites the constructor's Ascending, so the result always carries the
		// model's Direction.
		return new(model.Name, Index.IndexDirection.Ascending)
		{
			SortDirection = model.Direction
		};
	}

	[return: NotNullIfNotNull(nameof(item))]
	public static implicit operator IndexColumnModel(IndexColumn item)
	{
		if (item == null)
			return null;

		return new()
		{
			Name = item.Name,
			Direction = item.SortDirection
		};
	}
}
