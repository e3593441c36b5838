/// <summary>
/// Immutable pairing of a name and a double, exposed through read-only Name and Value.
/// </summary>
public sealed class NamedValue
{
	public NamedValue( string name, double numericValue )
	{
		Name = name;
		this.numericValue = numericValue;
	}

	public string Name
	{
		get => name;
		private set => name = value;
	}

	public double Value => numericValue;

	private string name;

	private readonly double numericValue;
}
