/// <summary>Houses the declaration type and optional length and/or precision of a specific variable or parameter</summary>
internal sealed class DataTypeSpec2
{
    #region Constructors

    /// <summary>Constructor</summary>
    /// <param name="dataType">Type of the declared data</param>
    /// <param name="length">Length of the declared data</param>
    /// <param name="precision">Precision of the declared data</param>
    public DataTypeSpec2(Parser.TSQL.Base.DataType dataType, int? length = null, int? precision = null)
    {
        // The length argument is what GetSize later returns and precision is what GetScale
        // returns. Either one stays null when it is left out, and neither is range-checked.
        _dataType = dataType;
        _length = length;
        _precision = precision;
    }

    #endregion

    #region Methods

    public Parser.TSQL.Base.DataType GetDataType()
    {
        return _dataType;
    }

    public void SetDataType(Parser.TSQL.Base.DataType value)
    {
        _dataType = value;
    }

    public int? GetSize()
    {
        return _length;
    }

    public void SetSize(int? value)
    {
        _length = value;
    }

    public int? GetScale()
    {
        return _precision;
    }

    public void SetScale(int? value)
    {
        _precision = value;
    }

    /// <summary>
    /// Returns a new node on every call, with an empty text range. Size becomes the first child and
    /// scale the second, each as a numeric literal built from the value's decimal text; a null
    /// value leaves that child null. For example, size 10 and scale 2 give the children "10" and
    /// "2", while size 10 with no scale gives "10" and null.
    /// </summary>
    internal DataTypeReference BuildDataTypeNode()
    {
        var type = new DataTypeReference(Parser.Base.TextRange.Empty);
        type.SetDataType(GetDataType());

        type.FirstChild = GetSize() != null ?
            new NumericLiteral(GetSize().Value.ToString(), Parser.Base.TextRange.Empty) :
            null;

        type.SecondChild = GetScale() != null ?
            new NumericLiteral(GetScale().Value.ToString(), Parser.Base.TextRange.Empty) :
            null;

        return type;
    }

    #endregion

    #region Properties

    #endregion

    #region Fields

    /// <summary>The declaration type of the variable</summary>
    private Parser.TSQL.Base.DataType _dataType;

    /// <summary>The length of the variable</summary>
    private int? _length;

    /// <summary>The precision of the variable</summary>
    private int? _precision;

    #endregion
}
