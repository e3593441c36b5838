/*
 * Declares shared option lists: table-size estimation modes, database file roles, generator and
 * default-value kinds, spreadsheet export formats, connection sides and methods, file-based
 * generator sources, and identifier casing and comparison settings. The types hold no state; their
 * attributes attach display text and serialization names to members.
 */
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;
using Util;
using Util.Attributes;

namespace Meta;

#region MSSQL
/// <summary>
/// None is pinned to 0, so a zero-initialized field or default value reads as None.
/// </summary>
public enum ApproximateTableSizesMode
{
	None = 0,
	SingleTable,
	AllTables
}
#endregion

#region StatusForm
public enum DbFileUsage
{
	Data,
	Log
}
#endregion

#region Generators
/// <summary>
/// None is declared last, so its value is 8 and the default value is DateTimeGen; a check for
/// "unset" has to compare against None explicitly.
/// </summary>
public enum GenerationType
{
	DateTimeGen,
	IntGen,
	DecimalGen,
	FloatGen,
	StringGen,
	BoolGen,
	BlobGen,
	ServerGen,
	None
}
public enum DefaultValueType
{
	None = 0,
	LiteralString,
	CurrentDate,
	CurrentTime,
	CurrentDateTime,
	CurrentDateTimeUtc,
	MinDate,
	Guid,
	User,
	Manual
}

#endregion


#region Exports

/// <summary>
/// Xlsx, at 0, is the default.
/// </summary>
public enum ExcelVersion
{
	[Description("XLSX (Excel 2007 and newer)")]
	Xlsx = 0,
	[Description("XLS (Excel 2003 and older)")]
	Xls = 1,

}

#endregion

#region Connections
/// <summary>
/// XmlEnum makes XmlSerializer use the lowercase names, so Target round-trips as "target". Unknown
/// is 0 and is therefore the default.
/// </summary>
public enum ConnectionSide
{
	[Description("Unknown")]
	[System.Xml.Serialization.XmlEnum("unknown")]
	Unknown,
	[Description("Source")]
	[System.Xml.Serialization.XmlEnum("source")]
	Source,
	[Description("Target")]
	[System.Xml.Serialization.XmlEnum("target")]
	Target,
	// Added: a database's own storage, checked apart from either side.
	[Description("Backup")]
	[System.Xml.Serialization.XmlEnum("backup")]
	Backup
}

public enum AdvantageConnectionType
{
	[Description("Advantage client")]
	Client,
	[Description("Direct")]
	Direct,
	// ConnInfo reads a non-direct Advantage connection as OverIp.
	[Description("Over IP")]
	OverIp
}

#endregion

#region FileGen

public enum FilegenType
{
	FirstName,
	LastName,
	FileEachLine,
	FolderEachFile

}

#endregion

#region Settings
/// <summary>
/// Each EnumMember Value repeats the member name, so data-contract text stays fixed if a member is
/// renamed. The first five members also carry an alternate string in EnumMemberFallback; the last
/// four carry none.
/// </summary>
public enum CasingMode
{
	[EnumMember(Value = "Default")]
	[EnumMemberFallback("")]
	[Display(Name = "Default", Description = "Use an optimal casing not to require quoting")]
	Default,
	[EnumMember(Value = "Uppercase")]
	[EnumMemberFallback("Upper")]
	[Display(Name = "Uppercase", Description = "Uppercase all identifiers")]
	Uppercase,
	[EnumMember(Value = "Lowercase")]
	[EnumMemberFallback("Lower")]
	[Display(Name = "Lowercase", Description = "Lowercase all identifiers")]
	Lowercase,
	[EnumMember(Value = "Unchanged")]
	[EnumMemberFallback("Perserve")]
	[Display(Name = "Unchanged", Description = "Preserve the original casing")]
	Unchanged,
	[EnumMember(Value = "PascalSnake")]
	[EnumMemberFallback("CamelSnake")]
	[Display(Name = "Pascal snake", Description = "My_New_Name")]
	PascalSnake,

	[EnumMember(Value = "SnakeCase")]
	[Display(Name = "Snake case", Description = "my_new_name")]
	SnakeCase,
	[EnumMember(Value = "ScreamingSnake")]
	[Display(Name = "Screaming snake", Description = "MY_NEW_NAME")]
	ScreamingSnake,
	[EnumMember(Value = "CamelCase")]
	[Display(Name = "Camel case", Description = "myNewName")]
	CamelCase,
	[EnumMember(Value = "PascalCase")]
	[Display(Name = "Pascal case", Description = "MyNewName")]
	PascalCase,
}


/// <summary>
/// AlwaysInsensitive is pinned to 0, making it the default.
/// </summary>
public enum IdentifierComparisonMode
{
	[EnumMember(Value = "AlwaysInsensitive")]
	AlwaysInsensitive = 0,
	[EnumMember(Value = "AlwaysSensitive")]
	AlwaysSensitive,
	[EnumMember(Value = "LowercasedInsensitive")]
	LowercasedInsensitive,
	[EnumMember(Value = "UppercasedInsensitive")]
	UppercasedInsensitive,
}

#endregion
