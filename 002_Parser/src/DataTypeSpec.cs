/*
 * A data type written in a statement: the type of a BindingRecord, a function's return type.
 */
using Parser.Base;

internal sealed class DataTypeSpec : DataTypeReference
{
    public DataTypeSpec(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(DataTypeSpec);
}
