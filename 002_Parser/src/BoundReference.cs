/*
 * One variable of a function body bound for translation: its name (the reference), its declared
 * type, the values assigned to it (arguments), the range they cover and whether it is a parameter
 * bound by default. QueryTranslator groups these in LabeledRange and splits them with Clone.
 */
using Parser.Base;

internal sealed class BoundReference
{
    private SimpleName _reference;
    private DataTypeSpecifier _dataType;
    private SqlExpression[] _arguments;
    private TextRange _range;
    private bool _isDefault;

    public BoundReference(SimpleName reference, DataTypeSpecifier dataType, SqlExpression[] arguments, TextRange range, bool isDefault)
    {
        _reference = reference;
        _dataType = dataType;
        _arguments = arguments;
        _range = range;
        _isDefault = isDefault;
    }

    public SimpleName GetReference() => _reference;

    public DataTypeSpecifier GetDataType() => _dataType;

    public SqlExpression[] GetArguments() => _arguments;

    public void SetArguments(SqlExpression[] value) => _arguments = value;

    public TextRange GetRange() => _range;

    public void SetRange(TextRange value) => _range = value;

    public bool GetIsDefault() => _isDefault;

    /// <summary>A shallow copy: the clone shares the reference and the arguments array.</summary>
    public BoundReference Clone() => (BoundReference)MemberwiseClone();
}
