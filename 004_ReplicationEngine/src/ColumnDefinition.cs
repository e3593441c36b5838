/*
 * Holds one column's definition, filled from XML or copied from a target table column.
 * FromXmlAttributes reads a required name and nullable flag and then optional attributes, leaving
 * any absent one at its default. FromXmlChildren reads the same two attributes plus a data type
 * from a child element. CopyFromTargetColumn overwrites the type-related fields from
 * TargetColumn2, or clears them when it is null. It leaves the name, IsNullable and the column
 * kind untouched.
 */
using System;
using System.Xml;
using Meta;
using Meta.Model;
using ReplicationEngine;

public sealed class ColumnDefinition
{
	private string _columnName;
	/// <summary>
	/// Read from a required XML attribute and kept apart from _notNull, which comes from an
	/// optional attribute or the target column, so the two can disagree.
	/// </summary>
	private bool _isNullable;
	private CustomizedColumnType _columnKind;
	private string _dataType;
	private string _typeName;
	private string _comment;
	private int _precision;
	private int _scale;
	private bool _notNull;
	private bool _incrementing;
	private string _collation;
	private string _characterSet;
	/// <summary>
	/// Null means not known. CopyFromTargetColumn resets it to null, not to false.
	/// </summary>
	private bool? _caseSpecific;
	private string _computeExpression;
	private bool _isPersisted;
	private QualifiedName _userTypeName;

	public ColumnDefinition(string columnName)
	{
		_columnName = columnName;
	}

	public string GetColumnName() => _columnName;
	public void SetColumnName(string value) => _columnName = value;

	public bool IsNullable() => _isNullable;
	public void SetIsNullable(bool value) => _isNullable = value;

	public CustomizedColumnType GetColumnKind() => _columnKind;
	public void SetColumnKind(CustomizedColumnType value) => _columnKind = value;

	public bool IsUserDefined() => GetColumnKind() == CustomizedColumnType.UserDefined;

	public TableColumn SourceColumn2 { get; set; }
	public TableColumn TargetColumn2 { get; set; }

	public string GetDataType() => _dataType;
	public void SetDataType(string value) => _dataType = value;

	public string GetTypeName() => _typeName;
	public void SetTypeName(string value) => _typeName = value;

	public string ElementType { get; set; }

	public string GetComment() => _comment;
	public void SetComment(string value) => _comment = value;

	public int GetPrecision() => _precision;
	public void SetPrecision(int value) => _precision = value;

	public int GetScale() => _scale;
	public void SetScale(int value) => _scale = value;

	public bool GetNotNull() => _notNull;
	public void SetNotNull(bool value) => _notNull = value;

	public string DefaultValue { get; set; }

	public bool GetIncrementing() => _incrementing;
	public void SetIncrementing(bool value) => _incrementing = value;

	public string GetCollation() => _collation;
	public void SetCollation(string value) => _collation = value;

	public string GetCharacterSet() => _characterSet;
	public void SetCharacterSet(string value) => _characterSet = value;

	public bool? GetCaseSpecific() => _caseSpecific;
	public void SetCaseSpecific(bool? value) => _caseSpecific = value;

	public string GetComputeExpression() => _computeExpression;
	public void SetComputeExpression(string value) => _computeExpression = value;

	public bool IsPersisted() => _isPersisted;
	public void SetIsPersisted(bool value) => _isPersisted = value;

	public QualifiedName GetUserTypeName() => _userTypeName;
	public void SetUserTypeName(QualifiedName value) => _userTypeName = value;

	public static ColumnDefinition FromXmlAttributes(XmlNode node)
	{
		// A node with no attribute collection fails at once with a message. Otherwise Find returns
		// null for any missing attribute, because the collection's indexer does.
		XmlAttributeCollection attributes = node.Attributes ?? throw new Exception(ResourceStrings.GetString(-1948806477));
		XmlAttribute Find(int key) => attributes[ResourceStrings.GetString(key)];

		// The name and nullable attributes are required. A missing one makes InnerText throw
		// NullReferenceException, and a nullable value other than true or false (in any case)
		// throws FormatException.
		var column = new ColumnDefinition(Find(-1948804622).InnerText);
		column.SetIsNullable(Convert.ToBoolean(Find(-1948799804).InnerText));

		if (Find(-1948804677) is { } dataType)
		{
			column.SetDataType(dataType.InnerText);
		}
		if (Find(-1948799749) is { } typeName)
		{
			column.SetTypeName(typeName.InnerText);
		}
		if (Find(-1948799842) is { } elementType)
		{
			column.ElementType = elementType.InnerText;
		}
		// Numeric attributes must parse as Int32 or Convert throws. An absent one leaves the value
		// at 0.
		if (Find(-1948799809) is { } precision)
		{
			column.SetPrecision(Convert.ToInt32(precision.InnerText));
		}
		if (Find(-1948803119) is { } scale)
		{
			column.SetScale(Convert.ToInt32(scale.InnerText));
		}
		if (Find(-1948803511) is { } notNull)
		{
			column.SetNotNull(Convert.ToBoolean(notNull.InnerText));
		}
		if (Find(-1948803466) is { } defaultValue)
		{
			column.DefaultValue = defaultValue.InnerText;
		}
		if (Find(-1948799834) is { } incrementing)
		{
			column.SetIncrementing(Convert.ToBoolean(incrementing.InnerText));
		}
		if (Find(-1948799928) is { } comment)
		{
			column.SetComment(comment.InnerText);
		}
		if (Find(-1948799883) is { } collation)
		{
			column.SetCollation(collation.InnerText);
		}

		return column;
	}

	public static ColumnDefinition FromXmlChildren(XmlNode node)
	{
		// Unlike FromXmlAttributes, Attributes is not null-checked, so both attributes must exist.
		var column = new ColumnDefinition(node.Attributes[ResourceStrings.GetString(-1948804622)].InnerText);
		column.SetIsNullable(Convert.ToBoolean(node.Attributes[ResourceStrings.GetString(-1948799804)].InnerText));

		foreach (XmlNode child in node.ChildNodes)
		{
			// Only children with the matching name count. If several match, the last one's text
			// wins, and if none match the data type stays null.
			if (child.Name == ResourceStrings.GetString(-1948806626))
			{
				column.SetDataType(child.InnerText);
			}
		}

		return column;
	}

	public void CopyFromTargetColumn()
	{
		if (TargetColumn2 is not null)
		{
			// Copies every type-related field. ElementType becomes null when the type has no array
			// element type.
			SetDataType(TargetColumn2.Name);
			ColumnDataType dataType = TargetColumn2.DataType;
			SetTypeName(dataType.TypeName);
			ElementType = dataType.ArrayElementType?.TypeName;
			SetPrecision(dataType.Precision);
			SetScale(dataType.Scale);
			SetNotNull(TargetColumn2.NotNull);
			DefaultValue = TargetColumn2.Default.ToString();
			SetIncrementing(TargetColumn2.Incrementing);
			SetComment(TargetColumn2.Comment);
			SetCollation(TargetColumn2.Collation);
			SetCharacterSet(TargetColumn2.CharacterSet);
			SetCaseSpecific(TargetColumn2.CaseSpecific);
			SetUserTypeName(TargetColumn2.DataType.UserTypeName);
			SetComputeExpression(TargetColumn2.ComputeExpression);
			SetIsPersisted(TargetColumn2.IsPersisted);
			return;
		}

		// With no target column, strings reset to empty, numbers to 0 and flags to false, while
		// the case-specific flag, the user type and the compute expression become null.
		SetDataType(string.Empty);
		SetTypeName(string.Empty);
		ElementType = string.Empty;
		SetPrecision(0);
		SetScale(0);
		SetNotNull(false);
		DefaultValue = string.Empty;
		SetIncrementing(false);
		SetComment(string.Empty);
		SetCollation(string.Empty);
		SetCharacterSet(string.Empty);
		SetCaseSpecific(null);
		SetUserTypeName(null);
		SetComputeExpression(null);
		SetIsPersisted(false);
	}
}
