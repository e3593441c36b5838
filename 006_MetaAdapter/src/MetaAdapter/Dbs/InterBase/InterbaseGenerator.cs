/*
 * Holds a generator name and renders CREATE GENERATOR with the name inserted as is.
 */
namespace MetaAdapter.Dbs.InterBase;

public class InterbaseGenerator(string name)
{
    public string Name { get; } = name;

    public string CreateDdl => "CREATE GENERATOR " + Name + ";";
}
