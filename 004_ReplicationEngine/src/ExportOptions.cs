/// <summary>
/// Bundles the data source, batch and page sizes, cancellation token, per-item callbacks, drain
/// function and loggers. TableExportRunner reads Source, OnExportItem and DrainAsync from it.
/// </summary>
public sealed record ExportOptions
{
    public required DataSource Source { get; init; }
    public required int BatchSize { get; init; }

    public required int PageSize { get; init; }

    public required CancellationToken CancellationToken { get; init; }

    public required Action<WorkItemState> OnExportItem { get; init; }
    public required Action<WorkItemState> OnImportItem { get; init; }
    public required Action<WorkItemState> OnCompactItem { get; init; }

    public required Action<WorkItemState> OnVerifyItem { get; init; }

    /// <summary>
    /// Awaited once after every export item has been passed to OnExportItem.
    /// </summary>
    public required Func<Task> DrainAsync { get; init; }

    public required Action<int?, string?, Exception?> ErrorLogger { get; init; }

    public required Action<int?, string?> InfoLogger { get; init; }
}
