/*
 * A record for one table's ordinal, name, offsets, sizes, checksum, columns and constraints.
 * Ordinal, qualified name and labels are set only at creation.
 */
using Meta;

public sealed record TableMetadata
{
	public int Ordinal { get; init; }

	public QualifiedName QualifiedName { get; init; }

	public string Alias { get; set; }

	public long StartOffset { get; set; }

	public long EndOffset { get; set; }

	public long Length { get; set; }

	public long Capacity { get; set; }

	public long Checksum { get; set; }

	public List<string[]> KeyColumns { get; set; }

	public List<string[]> IndexColumns { get; set; }

	public List<(string[], string[], bool[], bool[])> Constraints { get; set; }

	public int Flags { get; set; }

	public string[] Tags { get; set; }

	/// <summary>
	/// Defaults to an empty array, while the other lists and arrays stay null unless set.
	/// </summary>
	public string[] Labels { get; init; } = Array.Empty<string>();
}
