/// <summary>
/// Produces numbered table and column aliases from two independent counters, each starting at 1 and
/// rising by one per call.
/// </summary>
internal sealed class NameGenerator
{
	private int _tableAliasCounter = 1;
	private int _columnAliasCounter = 1;

	public NameGenerator()
	{
	}

	public string NextTableAlias() => $"{StringResolver.GetString(-322505201)}{_tableAliasCounter++}";

	public string NextColumnAlias() => $"{StringResolver.GetString(-322505214)}{_columnAliasCounter++}";
}
