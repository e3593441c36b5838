/*
 * Groups the built-in, high-cost, grant and sequence references gathered in one harvest. ToString
 * prints each list after a fixed label text inside braces and always adds a space before the
 * closing brace. The lists go through StringBuilder.Append(object), so each list's own ToString is
 * written, not its elements.
 */
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Parser.Base;

public readonly record struct CombinedHarvestResult(List<BuiltInReference> BuiltIns, List<HighCostReference> HighCost, List<GrantReference> Grants, List<SequenceReference> Sequences)
{
    public override string ToString()
    {
        var result = new StringBuilder("OutEndedSomeEscape");
        result.Append('{');
        if (PrintMembers(result))
            result.Append(' ');

        result.Append('}');
        return result.ToString();
    }

    bool PrintMembers(StringBuilder builder)
    {
        builder.Append("SkewedEast");
        builder.Append(BuiltIns);
        builder.Append("AcreCommune");
        builder.Append(HighCost);
        builder.Append("CanvasCommon");
        builder.Append(Grants);
        builder.Append("AcreCommune");
        builder.Append(Sequences);
        return true;
    }
}
