/*
 * Describes a sequence: its name, data type, start, step, bounds, cycling and caching settings,
 * and definition script. It moves between the model and the core sequence object. A core sequence
 * becomes a model through the implicit operator. FromModel goes the other way and needs an engine
 * type, because the data type is converted per engine; a null DataType there yields a null core
 * data type. CloneWithoutDefinitions uses a record `with` copy, which shares the name and data
 * type objects. Because record equality compares every property, two clones that differ only in
 * their script compare equal.
 */
using System.Diagnostics;
using System.Text;

namespace MetaAdapter.Base.Model;

/// <summary>
/// Represents a modeled database sequence.
/// </summary>
[DebuggerDisplay("{debuggerDisplay,nq}")]
public record SequenceModel(QualifiedNameModel Name, DataTypeModel DataType)
{
	/// <summary>
	/// Gets the name of the sequence.
	/// </summary>
	public QualifiedNameModel Name { get; init; } = Name;
	/// <summary>
	/// Gets the data type of the sequence.
	/// </summary>
	public DataTypeModel DataType { get; init; } = DataType;
	/// <summary>
	/// Gets or sets the starting value of the sequence.
	/// </summary>
	public long Start { get; set; }
	/// <summary>
	/// Gets or sets the interval of increment of the current value of the sequence.
	/// </summary>
	public long Increment { get; set; }
	/// <summary>
	/// Gets or sets the minumum value of the sequence.
	/// </summary>
	public long? Min { get; set; }
	/// <summary>
	/// Gets or sets the maximum value of the sequence.
	/// </summary>
	public long? Max { get; set; }
	/// <summary>
	/// Gets or sets whether the sequence is cycling or not.
	/// </summary>
	public bool IsCycling { get; set; }
	/// <summary>
	/// Gets or sets whether the sequence is cached or not.
	/// </summary>
	public bool IsCached { get; set; }
	/// <summary>
	/// Gets or sets the number of values in cache.
	/// </summary>
	public int? CacheSize { get; set; }
	/// <summary>
	/// Gets or sets the definition script of the sequence.
	/// </summary>
	public string? Definition { get; set; }

	/// <summary>
	/// Creates a clone of the given object without the <see cref="Definition"/>.
	/// </summary>
	/// <returns>A clond of the sequence without the original <see cref="Definition"/>.</returns>
	public SequenceModel CloneWithoutDefinitions() => this with
	{
		Definition = null,
	};

	/// <summary>
	/// Converts a <see cref="Meta.Model.Sequence">model sequence</see> into a <see cref="SequenceModel">modeled sequence</see>.
	/// </summary>
	/// <param name="item">The model sequence to convert.</param>
	public static implicit operator SequenceModel?(Meta.Model.Sequence? item)
	{
		// A null core sequence yields null instead of a model with empty values.
		return item is null ? null : new SequenceModel(item.Name, item.DataType)
		{
			Start = item.Start,
			Increment = item.Increment,
			Min = item.Min,
			Max = item.Max,
			IsCycling = item.IsCycling,
			IsCached = item.IsCached,
			Definition = item.Definition,
		};
	}

	/// <summary>
	/// Converts the modeled sequence into a <see cref="Meta.Model.Sequence">model sequence</see>.
	/// </summary>
	/// <param name="engineType">The engine type to convert the data type for.</param>
	public Meta.Model.Sequence? FromModel(Meta.EngineType engineType) => new Meta.Model.Sequence(Name)
	{
		DataType = DataType?.FromModel(engineType),
		Start = Start,
		Increment = Increment,
		Min = Min,
		Max = Max,
		IsCycling = IsCycling,
		IsCached = IsCached,
		Definition = Definition,
	};

	/// <summary>
	/// The DebuggerDisplay attribute shows this text in the debugger. nq drops the surrounding
	/// quotes, and Name is formatted by its own ToString.
	/// </summary>
	private string debuggerDisplay => $"Model: {Name}";

	/// <inheritdoc/>
	public override string ToString()
	{
		var builder = new StringBuilder(nameof(SequenceModel));

		builder.Append(" { ");
		// The synthesized PrintMembers lists every public property, Definition included, in the
		// form SequenceModel { Name = ..., ... }.
		if (PrintMembers(builder))
			builder.Append(' ');
		builder.Append('}');

		return builder.ToString();
	}
}
