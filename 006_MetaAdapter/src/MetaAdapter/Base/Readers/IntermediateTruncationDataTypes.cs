/*
 * The labels of the kinds of data that ValueTransformer's truncation warning names.
 */
namespace MetaAdapter.Base.Readers;

internal static class IntermediateTruncationDataTypes
{
    public const string Text = "Text";
    public const string Binary = "Binary";
}
