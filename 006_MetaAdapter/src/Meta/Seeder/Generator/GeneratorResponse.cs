/*
 * Wraps the list of table groups that a generation run produces, exposing it through a read-only
 * property.
 */
using System.Collections.Generic;

namespace Meta.Seeder.Generator;

public class GeneratorResponse
{
    List<SeederTableGroup> tableGroups = [];
    public GeneratorResponse() { }

    public List<SeederTableGroup> TableGroups => tableGroups;
    private void SetTableGroups(List<SeederTableGroup> tableGroups)
    {
        this.tableGroups = tableGroups;
    }

    /// <summary>
    /// Stores the caller's list by reference without copying, so later changes to that list show
    /// through TableGroups.
    /// </summary>
    public static GeneratorResponse Build(List<SeederTableGroup> tableGroups)
    {
        GeneratorResponse result = new();
        result.SetTableGroups(tableGroups);
        return result;
    }
}
