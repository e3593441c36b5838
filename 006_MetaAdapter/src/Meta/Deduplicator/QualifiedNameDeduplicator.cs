/*
 * Hands out qualified names that don't clash with names already seen, trimming each to a length
 * limit and appending a number until it is unique. Existing names are stored in a bag in their
 * comparison form, and every name handed out is added as well, so later calls avoid it. Clear
 * forgets all of them.
 */
using System.Collections.Concurrent;
using System.Diagnostics.CodeAnalysis;
using Util;
using Util.Extensions;

namespace Meta.Deduplicator;

public class QualifiedNameDeduplicator
{
    IdentifierComparisonMode comparisonMode;
    CasingMode casingMode;
    readonly ConcurrentBag<QualifiedName> alreadyExistingNames;
    /// <summary>
    /// Any value below 1 passed to the constructor becomes int.MaxValue, so no limit applies.
    /// </summary>
    readonly int lengthLimit;

    /// <param name="lengthLimit">&lt; 1 to disable the limit</param>
    public QualifiedNameDeduplicator(int lengthLimit, IdentifierComparisonMode comparisonMode, CasingMode casing)
    {
        this.comparisonMode = comparisonMode;
        this.casingMode = casing;
        alreadyExistingNames = [];
        this.lengthLimit = lengthLimit > 0 ? lengthLimit : int.MaxValue;
    }

    public void AddExistingNames(params QualifiedName?[]? names)
    {
        // A null list adds nothing. Names are stored in comparison form so that
        // GetDeduplicatedName can test against them directly.
        alreadyExistingNames.Add(names?.Select(AdjustNameForComparison) ?? []);
    }

    public void AddExistingNames(IEnumerable<QualifiedName?>? names)
    {
        alreadyExistingNames.Add(names?.Select(AdjustNameForComparison) ?? []);
    }

    public void Clear()
    {
        alreadyExistingNames.Clear();
    }

    [return: NotNullIfNotNull(nameof(name))]
    public QualifiedName? GetDeduplicatedName(QualifiedName? name)
    {
        if (name == null)
            return null;

        // Trimming comes first, so two long names that share their first lengthLimit characters
        // collide and the second one gets a number.
        var actualName = name.WithName(name.Name.LimitLength(lengthLimit));
        var originalName = actualName;
        var comparableName = AdjustNameForComparison(originalName);

        var index  = 0;
        // Contains scans the bag using value equality on the adjusted names. Each retry starts
        // again from the trimmed original, so numbers never stack: 1, 2, 3 are tried in turn, and
        // StringDeduplicator fits each result within lengthLimit.
        while (alreadyExistingNames.Contains(comparableName))
        {
            index++;
            var newName = StringDeduplicator.AppendTrailingNumber(originalName.Name, index, lengthLimit);
            actualName = actualName.WithName(newName);
            comparableName = AdjustNameForComparison(actualName);
        }

        // The returned name is recorded, so a second request for the same name gets the next free
        // number.
        alreadyExistingNames.Add(comparableName);

        return actualName;
    }

    /// <summary>
    /// When casing is AsIs, the comparison mode decides: both lowercasing insensitive modes compare
    /// in lowercase, UppercasedInsensitive compares in uppercase, and AlwaysSensitive leaves the
    /// name as it is. With any other casing, names are converted to that casing and the mode is
    /// ignored.
    /// </summary>
    static QualifiedName AdjustNameForComparison(QualifiedName name, IdentifierComparisonMode mode, CasingMode casing)
    {
        return casing == CasingMode.Unchanged? mode switch
                                     {
                                         IdentifierComparisonMode.AlwaysInsensitive => name.Lowercased(),
                                         IdentifierComparisonMode.AlwaysSensitive => name,
                                         IdentifierComparisonMode.LowercasedInsensitive => name.Lowercased(),
                                         IdentifierComparisonMode.UppercasedInsensitive => name.Uppercased(),
                                         _ => throw new System.Runtime.CompilerServices.SwitchExpressionException(mode)
                                     }: name.ToCasing(casing);
    }

    QualifiedName AdjustNameForComparison(QualifiedName name)=> AdjustNameForComparison(name, this.comparisonMode, casingMode);
}
