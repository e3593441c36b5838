/*
 * One slice of a progress or review chart: a label (a hidden-text key or a caption) and its amount.
 */
public sealed class ChartDatum
{
    public ChartDatum(string label, double value)
    {
        Label = label;
        Value = value;
    }

    public string Label { get; }

    public double Value { get; }
}
