/*
 * Orders items so each comes after what it depends on, or splits them into levels whose members
 * can be handled together. SortByDependencies sorts the input for a fixed start order and walks it
 * depth-first through Visit, which appends each node after its dependencies. GroupByDependencies
 * counts each node's unmet dependencies and peels off zero-count nodes level by level. When every
 * remaining node still waits, it forces one node out.
 */
using System.Collections.Frozen;
using System.Runtime.CompilerServices;

namespace Util;

public static class DependencyExtensions
{
    /// <summary>
    /// A visited node missing from output is still on the current path, which marks a cycle.
    /// Without throwOnCycle the walk just returns, so when A and B depend on each other the output
    /// is B, A.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private static void Visit<T>(
        T               node,
        HashSet<T>      visited,
        List<T>         output,
        Func<T, IEnumerable<T>> depsFunc,
        bool            throwOnCycle)
    {
        if (!visited.Add(node))
        {
            if (throwOnCycle && !output.Contains(node))
                throw new InvalidOperationException("Dependency cycle detected");
            return;
        }

        foreach (var dep in depsFunc(node))
            Visit(dep, visited, output, depsFunc, throwOnCycle);

        output.Add(node);
    }

    /// <summary>
    /// Array.Sort uses the default comparer, so T must be comparable. The result also holds
    /// dependencies absent from source: A depending on B and B on C gives C, B, A.
    /// </summary>
    public static IEnumerable<T> SortByDependencies<T>(
        this IEnumerable<T> source,
        Func<T, IEnumerable<T>> dependencies,
        bool throwOnCycle = false)
    {
        // 1) Pre-size lists:
        var output  = new List<T>(512);
        var visited = new HashSet<T>(512);

        // 2) Turn source into an array so we can sort it in-place:
        var items = source.ToArray();
        Array.Sort(items);

        // 3) Visit each node (no per-call closure → no delegate alloc):
        foreach (var node in items)
            Visit(node, visited, output, dependencies, throwOnCycle);

        return output;
    }
    /// <summary>
    /// Example: B depends on A, and C on A and B, gives counts A0, B1, C2 and levels {A}, {B}, {C},
    /// reversed to {C}, {B}, {A} when isCreate is false. When objects is non-empty, only source
    /// items in it are grouped.
    /// </summary>
    public static List<HashSet<T>> GroupByDependencies<T>(
        this IEnumerable<T> source,
        Func<T, IEnumerable<T>> dependencies,
        bool isCreate,
        FrozenSet<T>? objects = null)
    {

        HashSet<T> srcSet = source as HashSet<T> ?? [.. source];

        if (srcSet.Count == 0)
            return [];

        HashSet<T> items;
        if (objects != null && objects.Count > 0) {
            items = new HashSet<T>(srcSet.Count);
            foreach (var x in srcSet)
                if (objects.Contains(x)) items.Add(x);
        } else items = [.. srcSet];

        int n = items.Count;
        if (n == 0) 
            return [];

        // 1) local remaining-count per node (for nodes in `items` only)
        var remaining = new Dictionary<T, int>(n);
        // 2) adjacency: for Kahn’s
        var dependents = new Dictionary<T, List<T>>(n);

        foreach (var o in items)
        {
            int cnt = 0;
            foreach (var d in dependencies(o))
            {
                bool inItems = items.Contains(d);

                // deps in the source but outside this group count as satisfied
                if (!inItems && srcSet.Contains(d))
                    continue;

                // A dependency outside source is counted but gets no reverse edge, so its node
                // only leaves through the forced pick below.
                cnt++;
                // build reverse-edge only for intra-group deps
                if (inItems)
                {
                    if (!dependents.TryGetValue(d, out var list))
                    {
                        list = [];
                        dependents[d] = list;
                    }
                    list.Add(o);
                }
            }
            remaining[o] = cnt;
        }

        // 3) seed level-0: those with zero remaining
        List<T> current = [];
        foreach (var kv in remaining)
            if (kv.Value == 0)
                current.Add(kv.Key);

        
        // 4) iterative Kahn’s by level
        var levels         = new List<HashSet<T>>();
        int processedCount = 0;
        while (processedCount < n)
        {
            // Every remaining node still waits, as in a cycle. The one with the fewest unmet
            // dependencies is forced out alone; ties go to the first in dictionary order, and a
            // count of 1 ends the search. With A and B depending on each other, one is picked and
            // the other follows at the next level.
            if (current.Count == 0)
            {
                // jiggle fix: pick one node with smallest non-zero remaining
                T pick = default!;
                int min = int.MaxValue;
                foreach (var kv in remaining) {
                    var node = kv.Key;
                    var cnt = kv.Value;
                    if (cnt > 0 && cnt < min)
                    {
                        pick = node;
                        min  = cnt;
                        if (min == 1) 
                            break;
                    }
                }
                current.Add(pick);
                remaining[pick] = 0;
                // proceed; neighbors will decrement
            }

            // record this frontier
            levels.Add([.. current]);

            // gather next frontier
            var next = new List<T>();

            foreach (var o in current)
            {
                remaining.Remove(o);
                processedCount++;

                if (dependents.TryGetValue(o, out var deps))
                {
                    foreach (var childObj in deps)
                    {
                        if (remaining.TryGetValue(childObj, out int cnt))
                        {
                            cnt--;
                            remaining[childObj] = cnt;
                            if (cnt == 0)
                                next.Add(childObj);
                        }
                    }
                }
            }
            current = next;
        }

        if (!isCreate)
            levels.Reverse();
        return levels;
    }
}
