/// <summary>
/// An immutable record naming a model with its schema, database, server and endpoint. Describe
/// interleaves these five values with resource strings to form one text.
/// </summary>
public sealed record ModelDescriptor
{
	public string Model { get; init; }

	public string Schema { get; init; }

	public string Database { get; init; }

	public string Server { get; init; }

	public string Endpoint { get; init; }

	public string Describe()
	{
		return $"{StringResources.GetString(-1029192546)}{Model}{StringResources.GetString(-1029192576)}{Schema}{StringResources.GetString(-1029192541)}{Database}{StringResources.GetString(-1029192450)}{Server}{StringResources.GetString(-1029191909)}{Endpoint}{StringResources.GetString(-1029191887)}";
	}
}
