/*
 * Holds a data type with optional precision and scale and turns them into a DataTypeReference
 * syntax node whose two children are numeric literals.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class DataTypeSpec3
{
	private DataType dataType;
	private int? precision;
	private int? scale;
	public DataTypeSpec3(DataType dataType, int? precision = null, int? scale = null)
	{
		this.dataType = dataType;
		this.precision = precision;
		this.scale = scale;
	}
	public DataType GetDataType() => dataType;
	public void SetDataType(DataType value) => dataType = value;
	public int? GetPrecision() => precision;
	public void SetPrecision(int? value) => precision = value;
	public int? GetScale() => scale;
	public void SetScale(int? value) => scale = value;
	/// <summary>
	/// На основе данных вида "VARCHAR(100)" возвращает <see cref="DataTypeReference"/> вида <c>DataType(precision, scale)</c>
	/// </summary>
	internal DataTypeReference ToAstNode()
	{
		// The node is built here rather than read from source text, so it and its literals get
		// empty text ranges. Precision and scale are checked separately, so scale 2 with no
		// precision gives FirstChild null and SecondChild "2".
		var node = new DataTypeReference(TextRange.Empty);
		node.SetDataType(GetDataType());
		node.FirstChild = GetPrecision().HasValue ? new NumericLiteral(GetPrecision()!.Value.ToString(), TextRange.Empty) : null;
		node.SecondChild = GetScale().HasValue ? new NumericLiteral(GetScale()!.Value.ToString(), TextRange.Empty) : null;
		return node;
	}
}
