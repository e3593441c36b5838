/*
 * Holds a schema's name, definition script and extended properties. Implicit operators convert it
 * to and from the core schema object, and they copy only the name and the definition. Each
 * conversion builds a new object, which starts with its own empty extended properties set.
 */
using System.Diagnostics;
using System.Text;
using Util.Extended;

namespace MetaAdapter.Base.Model;

/// <summary>
/// Represents a modeled database schema.
/// </summary>
[DebuggerDisplay("{debuggerDisplay,nq}")]
public record SchemaModel(string Name)
{
	/// <summary>
	/// Gets the name of the schema.
	/// </summary>
	public string Name { get; init; } = Name;
	/// <summary>
	/// Gets or sets the definition script of the schema.
	/// </summary>
	public string? Definition { get; set; }

	/// <summary>
	/// Converts the modeled schema into a <see cref="Meta.Model.Schema">model schema</see>.
	/// </summary>
	/// <param name="item">The modeled schema to convert.</param>
	public static implicit operator Meta.Model.Schema?(SchemaModel? item)
	{
		return item is null ? null : new Meta.Model.Schema(item.Name)
		{
			Definition = item.Definition
		};
	}
	/// <summary>
	/// Converts a <see cref="Meta.Model.Schema">model schema</see> into a modeled schema.
	/// </summary>
	/// <param name="item">The model schema to convert.</param>
	public static implicit operator SchemaModel?(Meta.Model.Schema? item)
	{
		// The core name is kept only in its string form, through ToString.
		return item is null ? null : new SchemaModel(item.Name.ToString())
		{
			Definition = item.Definition
		};
	}

	/// <summary>
	/// Gets the extended properties of the schema.
	/// </summary>
	public ExtendedProperties ExtendedProperties { get; } = new ExtendedProperties();

	private string debuggerDisplay => $"Model: {Name}";

	/// <inheritdoc/>
	public override string ToString()
	{
		var builder = new StringBuilder(nameof(SchemaModel));

		builder.Append(" { ");
		// PrintMembers is the record's synthesized printer of public members. It returns false
		// when it wrote nothing, and then the extra space is skipped.
		if (PrintMembers(builder))
			builder.Append(' ');
		builder.Append('}');

		return builder.ToString();
	}
}
