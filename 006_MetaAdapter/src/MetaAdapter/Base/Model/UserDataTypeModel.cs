/*
 * Converts user-defined data type records between the core Meta.Model.UserDataType and this
 * adapter's model in both directions. The core's -1 for precision and scale becomes null here, and
 * its Nullable flag becomes the inverted NotNull flag, so a round trip gives back the same values.
 * A null input converts to null either way.
 */
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using UserDataType = Meta.Model.UserDataType;

namespace MetaAdapter.Base.Model;

[DebuggerDisplay("{debuggerDisplay,nq}")]
public record UserDataTypeModel
{
	public UserDataTypeModel() { }

	/// <summary>
	/// Used by with-expressions; DataTypeModel is copied by reference, so the copy and the original
	/// share one DataTypeModel instance.
	/// </summary>
	protected UserDataTypeModel(UserDataTypeModel original)
	{
		Name = original.Name;
		NotNull = original.NotNull;
		DataTypeModel = original.DataTypeModel;
		Definition = original.Definition;
		DefinitionMapped = original.DefinitionMapped;
	}

	public QualifiedNameModel Name { get; init; } = null!;

	public bool NotNull { get; init; }

	public DataTypeModel DataTypeModel { get; init; } = null!;

	public string? Definition { get; set; }

	public string? DefinitionMapped { get; set; }

	[return: NotNullIfNotNull("item")]
	public static implicit operator UserDataTypeModel(UserDataType item)
	{
		if (item == null) return null!;

		// Example: core Precision 18 and Scale -1 become Precision 18 and Scale null here.
		var dataType = new DataTypeModel
		{
			Type = item.SystemType,
			Precision = item.Precision == -1 ? null : item.Precision,
			Scale = item.Scale == -1 ? null : item.Scale
		};

		return new UserDataTypeModel
		{
			Name = item.Name,
			NotNull = !item.Nullable,
			DataTypeModel = dataType,
			Definition = item.Definition,
			DefinitionMapped = item.DefinitionMapped
		};
	}

	public static implicit operator UserDataType([NotNullIfNotNull("model")] UserDataTypeModel model)
	{
		if (model == null!) return null!;

		// A null precision or scale goes back as -1, and NotNull is inverted again into the
		// nullable flag.
		return new UserDataType(model.Name, model.DataTypeModel.Type,
			model.DataTypeModel.Precision ?? -1,
			model.DataTypeModel.Scale ?? -1, !model.NotNull)
		{
			Definition = model.Definition,
			DefinitionMapped = model.DefinitionMapped
		};
	}

	string debuggerDisplay => $"{Name} | {DataTypeModel?.Type}";
}
