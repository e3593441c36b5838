/*
 * Immutable description of an Oracle sequence: name, value range, increment, cycle and order
 * flags, cache size and DDL, all fixed at construction.
 */
using Meta;

namespace MetaAdapter.Dbs.Oracle;
public class OracleSequence(QualifiedName name, decimal min, decimal max, decimal inc, bool cycle, bool order, int cache, string ddl)
{
    public QualifiedName Name { get; } = name;
    public decimal MinValue { get; } = min;
    public decimal MaxValue { get; } = max;
    public decimal Increment { get; } = inc;
    public bool Cycle { get; } = cycle;
    public bool Order { get; } = order;
    public int Cachesize { get; } = cache;
    public string Ddl { get; } = ddl;
}
