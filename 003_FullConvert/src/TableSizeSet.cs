/*
 * Positional record holding the size information for a set of tables.
 */
using Meta;

public sealed record TableSizeSet(TableSizeInformation[] TableSizes);
