/*
 * Holds completed and total amounts for progress display only; no ratio is computed here, and only
 * this assembly creates or reads it.
 */
namespace Parser.Base;

/// <summary>
/// Note: This class is only meant for informational use, ie displaying loading percent.
/// </summary>
public class ParseProgress
{
    private readonly double _completed;
    private readonly double _total;

    internal ParseProgress(double completed, double total)
    {
        _completed = completed;
        _total = total;
    }

    internal double GetCompleted() => _completed;

    internal double GetTotal() => _total;
}
