/*
 * Stores a stored function's name, type, creation and modification times and definition text, and
 * converts both ways to Function, mapping null to null.
 */
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;

using Meta.Model;

namespace MetaAdapter.Base.Model;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public record FunctionModel
{
	public FunctionModel()
	{
	}

	public QualifiedNameModel Name { get; init; }

	public FunctionType Type { get; init; }

	public DateTime CreateDate {get; init;}

	public DateTime ModifyDate {get; init;}

	/// <summary>
	/// Unlike the other members, this has a setter, so the definition can be replaced after
	/// construction.
	/// </summary>
	public string Definition { get; set; }

	private string DebuggerDisplay => $"{StringResolver.GetString(1332242024)}{StringResolver.GetString(1332326976)}{Name.DatabaseAlias}{StringResolver.GetString(1332343630)}{Name}";

	[return: NotNullIfNotNull(nameof(item))]
	public static implicit operator FunctionModel(Function item)
	{
		if (item == null)
			return null;

		return new()
		{
			Name = item.Name,
			Type = item.Type,
			CreateDate = item.CreateDate,
			ModifyDate = item.ModifyDate,
			Definition = item.Definition
		};
	}

	[return: NotNullIfNotNull(nameof(model))]
	public static implicit operator Function(FunctionModel model)
	{
		if (model == null)
			return null;

		// Function takes the name through its constructor; the remaining members are copied by
		// initializers.
		return new(model.Name)
		{
			Type = model.Type,
			CreateDate = model.CreateDate,
			ModifyDate = model.ModifyDate,
			Definition = model.Definition
		};
	}
}
