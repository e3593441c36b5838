/*
 * Gives names a unique, case-insensitive identity. It remembers the lowercase form of every name
 * it has seen and, when a new name collides, appends the next free number. An instance keeps that
 * memory in a concurrent bag: AddExistingNames seeds it, GetDeduplicatedName checks each name and
 * then records the result, and Clear forgets everything. Process wraps one seeded instance for a
 * single name. DeduplicateCollection works separately on a whole array: it compares names exactly
 * and numbers repeats from the highest trailing number already used for the same prefix.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using Util.Extensions;

namespace Meta.Deduplicator;

/// <summary>
///     Deduplicates a string so that it is not equivalent to any other previous string.
/// 
///     Example requests and responses:
///         Given "Name" and "name" (collision)
///         - "Name"  -> "Name"
///         - "name"  -> "name1"
///         
///         Given "Name" and ""NAME"" (non-collision)
///         - "Name"  -> "Name"
///         - ""NAME"" ->  ""NAME""
/// </summary>
public class StringDeduplicator
{
    private readonly int _lengthLimit;
    /// <summary>
    /// Holds only lowercase forms, so membership checks ignore case; the surrounding quotes of a
    /// quoted name are kept in the stored form, so "NAME" in quotes and Name do not collide.
    /// </summary>
    private readonly ConcurrentBag<string> _names = [];

    public StringDeduplicator(int lengthLimit)
    {
        // A zero or negative limit means no limit at all.
        _lengthLimit = lengthLimit > 0 ? lengthLimit : int.MaxValue;
    }

    /// <summary>
    /// Returns the live bag of stored lowercase forms, not the names as they were given.
    /// </summary>
    public IEnumerable<string> GetNames()
    {
        return _names;
    }

    public void AddExistingNames(params string[] names)
    {
        AddExistingNames((IEnumerable<string>)names);
    }

    public void AddExistingNames(IEnumerable<string> names)
    {
        var names1 = _names;
        // Stored lowercased so that they compare the same way as the lowercased results recorded
        // by GetDeduplicatedName.
        names1.Add(names?.Select(a => a.ToLowerInvariant()));
    }

    /// <summary>
    ///     Clear de-duplication memory
    /// </summary>
    public void Clear()
    {
        _names.Clear();
    }

    /// <summary>
    ///     If same name already exists, returns a new unique name.
    /// </summary>
    /// <returns>A new unique name.</returns>
    [return: NotNullIfNotNull("name")]
    public string? GetDeduplicatedName(string? name)
    {
        if (name is null)
        {
            return null;
        }

        // A name wrapped in double quotes is a token. Only its inner text is limited and numbered,
        // and the quotes are put back afterwards, so they never count toward the limit. A lone
        // quote character has length 1 and is handled as plain text.
        var isToken = name.Length > 1 && name[0] == '"' && name[name.Length - 1] == '"';
        var nameTxt = isToken ? name.Substring(1, name.Length - 2) : name;
        nameTxt = nameTxt.LimitLength(_lengthLimit);
        var newName = isToken ? $@"""{nameTxt}""" : nameTxt;

        var nr = 0;
        // Example with limit 5 and "names" already stored: "Names" collides, nr 1 gives "Name1",
        // which is free and is returned. Each retry rebuilds from the limited text, so numbers
        // replace each other rather than pile up.
        while (_names.Contains(newName.ToLowerInvariant()))
        {
            nr++;
            newName = AppendTrailingNumber(nameTxt, nr, _lengthLimit);
            if (isToken)
            {
                newName = $@"""{newName}""";
            }
        }

        _names.Add(newName.ToLowerInvariant());
        return newName;
    }

    /// <summary>
    ///     Update the name providing the given collision number
    /// </summary>
    /// <param name="txt">the text to update</param>
    /// <param name="number">the number to add to the text</param>
    /// <param name="maxLength">the maximum text length</param>
    /// <returns></returns>
    public static string AppendTrailingNumber(string txt, int number, int maxLength)
    {
        var sNum = number.ToString(CultureInfo.InvariantCulture);
        // Example: "Column" with number 12 and limit 7 exceeds the limit by one, so the text is
        // cut to "Colum" and the result is "Colum12".
        if (txt.Length + sNum.Length > maxLength)
        {
            // truncate the text only if needed
            // This may happen when the final size of the column (number of digits) happens to exceed our limit
            txt = txt.Substring(0, maxLength - sNum.Length);
        }

        return $"{txt}{sNum}";
    }

    /// <summary>
    ///     Deduplicates a given name.
    /// 
    ///     If a given name already exists, appends a unique number to it.
    /// </summary>
    /// <param name="name">Name to deduplicate.</param>
    /// <param name="existingNames">Names that this new name must differ from.</param>
    /// <param name="lengthLimit">Truncate names if they exceed this length.</param>
    /// <returns>A deduplicated name.</returns>
    public static string Process(string name, IEnumerable<string> existingNames, int lengthLimit)
    {
        // A fresh instance per call, so nothing is remembered between calls.
        var processor = new StringDeduplicator(lengthLimit);
        processor.AddExistingNames(existingNames);

        var processedName = processor.GetDeduplicatedName(name);

        return processedName;
    }

    /// <summary>
    ///     Deduplicate a collection of strings
    /// </summary>
    /// <param name="names">the collection to deduplicate</param>
    /// <returns>a deduplicated array of strings</returns>
    public static string[] DeduplicateCollection(IEnumerable<string> names)
    {
        var names1 = names.ToArray();

        // GroupBy uses default string equality, so unlike the instance methods, "Name" and "name"
        // are not duplicates here.
        var duplicateDict = names1.GroupBy(a => a, a => a)
            .Where(a => a.Count() > 1)
            .Select(a => a.Key)
            .ToArray();

        for (var j = 0; j < duplicateDict.Length; j++)
        {
            var name = duplicateDict[j];
            // The first occurrence keeps its name; each later one is renamed until only one entry
            // with that value is left.
            var idx1 = Array.IndexOf(names1, name);
            while (names1.Count(a => a == name) > 1)
            {
                var idx2 = Array.IndexOf(names1, name, idx1 + 1);
                if (idx2 == -1)
                {
                    continue;
                }

                // Example: for ["col","col","col1"] the prefix is "col" and the trailing numbers
                // are [1], so the second "col" becomes "col2". Because the new name is written
                // back into names1, the next search sees it.
                var newName = LastIndexOrNumber(name, names1);
                names1[idx2] = newName;
            }
        }

        return names1;
    }

    private static string LastIndexOrNumber(string name, string[] names)
    {
        var (prefix, _) = SplitNamePrefixAndTrailingNumber(name);
        var numbers = names.Where(o => SplitNamePrefixAndTrailingNumber(o).Prefix == prefix)
            .Select(a => a.Substring(prefix.Length))
            .Where(a => a != string.Empty)
            .Select(int.Parse)
            .ToArray();
        var index = ArrayHelpers.HasElements(numbers) ? numbers.Max() + 1 : 1;
        return $"{prefix}{index}";
    }

    /// <summary>
    ///     Splits a string to its name part and its trailing number part
    /// </summary>
    /// <param name="text">the string to split</param>
    /// <returns>a tuple holding two parts - the name without the number and the number text as string</returns>
    private static (string Prefix, string Number) SplitNamePrefixAndTrailingNumber(string text)
    {
        // Walks back from the end for as long as the characters are digits: "abc12" gives
        // ("abc","12"), "abc" gives ("abc",""), and "123" gives ("","123").
        var prefix = text;
        var nr = string.Empty;
        for (var i = text.Length - 1; i >= 0; i--)
        {
            if (!char.IsDigit(text[i]))
            {
                break;
            }

            var c = text[i];
            nr = $"{c}{nr}";
            prefix = text.Substring(0, i);
        }

        return (prefix, nr);
    }
}
