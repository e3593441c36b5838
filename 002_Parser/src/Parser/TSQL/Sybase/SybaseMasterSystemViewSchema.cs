/*
 * Supplies the fixed set of master-database system view names as a string array, so references to
 * those views can be recognised without querying a server. The class holds no state. Its one
 * method builds the list on demand. It does not hold the names as literals here but looks each one
 * up through StringResolver.GetString by an integer key.
 */
namespace Parser.TSQL.Sybase;

/// <summary>
/// Built-in catalogue of Sybase ASE master-database system views.
/// </summary>
public static class SybaseMasterSystemViewSchema
{
    /// <summary>
    /// Each call allocates a new array and performs one StringResolver.GetString lookup per entry,
    /// 69 in all. Callers therefore own their copy and may sort or change it without affecting
    /// later callers, but frequent callers pay the full lookup cost every time. Nothing here
    /// removes duplicates or normalises casing, so case-insensitive or set-based matching is left
    /// to the consumer.
    /// </summary>
    internal static string[] GetSystemViewNames() => new[]
    {
        StringResolver.GetString(-322576278), StringResolver.GetString(-322575745),
        StringResolver.GetString(-322575026), StringResolver.GetString(-322574339),
        StringResolver.GetString(-322574835), StringResolver.GetString(-322578062),
        StringResolver.GetString(-322578347), StringResolver.GetString(-322577422),
        StringResolver.GetString(-322577827), StringResolver.GetString(-322577152),
        StringResolver.GetString(-322577363), StringResolver.GetString(-322576542),
        StringResolver.GetString(-322580287), StringResolver.GetString(-322579850),
        StringResolver.GetString(-322579308), StringResolver.GetString(-322579417),
        StringResolver.GetString(-322578648), StringResolver.GetString(-322578764),
        StringResolver.GetString(-322582112), StringResolver.GetString(-322582341),
        StringResolver.GetString(-322582482), StringResolver.GetString(-322581559),
        StringResolver.GetString(-322581650), StringResolver.GetString(-322581049),
        StringResolver.GetString(-322581149), StringResolver.GetString(-322581277),
        StringResolver.GetString(-322580864), StringResolver.GetString(-322584535),
        StringResolver.GetString(-322583851), StringResolver.GetString(-322583159),
        StringResolver.GetString(-322583331), StringResolver.GetString(-322582569),
        StringResolver.GetString(-322582809), StringResolver.GetString(-322586350),
        StringResolver.GetString(-322585977), StringResolver.GetString(-322586079),
        StringResolver.GetString(-322585205), StringResolver.GetString(-322585328),
        StringResolver.GetString(-322585376), StringResolver.GetString(-322584583),
        StringResolver.GetString(-322584984), StringResolver.GetString(-322588332),
        StringResolver.GetString(-322588653), StringResolver.GetString(-322587885),
        StringResolver.GetString(-322588124), StringResolver.GetString(-322587408),
        StringResolver.GetString(-322586745), StringResolver.GetString(-322586839),
        StringResolver.GetString(-322587097), StringResolver.GetString(-322590218),
        StringResolver.GetString(-322590510), StringResolver.GetString(-322589802),
        StringResolver.GetString(-322589844), StringResolver.GetString(-322589531),
        StringResolver.GetString(-322588911), StringResolver.GetString(-322589145),
        StringResolver.GetString(-322592331), StringResolver.GetString(-322592594),
        StringResolver.GetString(-322592125), StringResolver.GetString(-322591344),
        StringResolver.GetString(-322591681), StringResolver.GetString(-322590933),
        StringResolver.GetString(-322594418), StringResolver.GetString(-322594597),
        StringResolver.GetString(-322593378), StringResolver.GetString(-322593290),
        StringResolver.GetString(-322593625), StringResolver.GetString(-322592854),
        StringResolver.GetString(-322593072),
    };
}
