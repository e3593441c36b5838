/*
 * Carries the generator's settings as an immutable record. The defaults are 10 records, 10
 * parallel operations, an empty delimiter and length 20. TargetTableNames stays null unless set in
 * an initializer.
 */
using System.Collections.Generic;

#nullable enable
namespace Meta.Seeder.Generator;
public record GeneratorOptions(int NumberOfRecords = 10, int MaxParallelOperations = 10, string CommandDelimiter = "", int MaxStringLength = 20)
{
    /// <summary>
    /// Maps source table names to their corresponding target table names for cross-database scenarios.
    /// </summary>
    public IReadOnlyDictionary<QualifiedName, QualifiedName>? TargetTableNames { get; init; }
}
