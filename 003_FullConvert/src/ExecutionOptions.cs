/*
 * Immutable run options. NeverCountRecords is required, so every initializer must set it.
 */
using Meta;
using Util;

public sealed record ExecutionOptions
{
    public AppName AppName { get; init; }
    public int MaxRetries { get; init; }
    public CasingMode Casing { get; init; }
    public bool Verbose { get; init; }
    public bool SkipValidation { get; init; }
    public required bool NeverCountRecords { get; init; }
}
