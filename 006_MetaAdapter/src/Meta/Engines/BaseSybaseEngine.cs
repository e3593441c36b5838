/*
 * Holds the naming and default-value rules shared by Sybase-style engines: double-quoted names
 * with doubled inner quotes, a 64-character identifier limit, and a two-way translation of column
 * defaults. ParseDefaultValue reads the default text the catalog reports, including text embedded
 * in a create table script, into a typed DefaultValue. DefaultValueString turns such a typed value
 * back into the expression these engines write.
 */
using System;
using System.Collections.Immutable;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Numerics;
using System.Xml.Serialization;
using FirebirdSql.Data.FirebirdClient;
using Meta;
using Meta.Engines;
using Meta.Extensions;
using Microsoft.SqlServer.Types;
using Renci.SshNet;
using Util;
using Util.Extensions;
using Meta.Interfaces;
#nullable enable
namespace Meta.Engines;
public abstract class BaseSybaseEngine : BaseEngine
{
	protected BaseSybaseEngine()
	{
	}
	public override bool SupportsSchemas => true;
	public override char OpeningDelimiter => '\"';
	public override char ClosingDelimiter => '\"';
	/// <summary>
	/// Base escaping runs first, then each inner double quote is doubled, so a"b becomes a""b.
	/// </summary>
	public override string Escape(string? value)
	{
		return base.Escape(value)?.Replace("\"", "\"\"");
	}
	// Yes, this is correct.
	public override int MaxIdentifierLength => 64;
	/// <summary>
	/// Null, blank or the literal (null) give an empty DefaultValue. The same check runs again
	/// after the create table unwrap, since the extracted line can itself be blank.
	/// </summary>
	public override DefaultValue ParseDefaultValue(string? value, ColumnType columnType)
	{
		var result = new DefaultValue((IUnderstandsDefaultValue)this);
		if(string.IsNullOrWhiteSpace(value) || value.StrEqI("(null)"))
		{
			return result;
		}
		// For a create table script the default is taken from its second line. For example, create
		// table t followed by the line "    (getdate())" gives Substring(3) " (getdate())", which
		// is trimmed to (getdate()).
		var pieces = value.Split('\n');
		if(value.StartsWith("create table")
		&& 2 <= pieces.Length
		&& pieces[1].StartsWith("    ("))
		{
			value = pieces[1].Substring(3).Trim();
		}
		if(string.IsNullOrWhiteSpace(value) || value.StrEqI("(null)"))
		{
			return result;
		}
		// The raw text is stored as the literal before any recognised pattern sets Type, so
		// unrecognised defaults still carry their text.
		result.LiteralString = value;
		if     (value.StrEqAnyI("(getdate())" , "(date(today()))"        )) { result  .Type = DefaultValueType.CurrentDateTime; }
		else if(value.StrEqAnyI("getutcdate()" , "(getutcdate())"        )) { result  .Type = DefaultValueType.CurrentDateTimeUtc; }
		else if(value.StrEqAnyI("(suser_sname" , "(sessionstr(0,'%USER'))" )) { result  .Type = DefaultValueType.User; }
		else if(value .Equals    ("(user)"                               , StringComparison.OrdinalIgnoreCase)) { result  .Type = DefaultValueType.User; }
		else if(value .Equals    ("(null)"                               , StringComparison.OrdinalIgnoreCase)) { result.Clear(); }
		else if(value .ToLowerInvariant().Contains(    "newid")                                                ) { result  .Type = DefaultValueType.Guid; }
		else if(value .Equals    ("(newid())"                            , StringComparison.OrdinalIgnoreCase)) { result  .Type = DefaultValueType.Guid; }
		return result;
	}
	public override string DefaultValueString(IDefaultValue defaultValue, ColumnType columnType)
	{
		// BIT defaults written as (1) or (0) are returned as a bare 1 or 0 before the Type switch
		// is consulted.
		if(columnType == ColumnType.BIT)
		{
			if(defaultValue.IsAnyOf("(1)"))
			{
				return "1";
			}
			if(defaultValue.IsAnyOf("(0)"))
			{
				return "0";
			}
		}
		switch(defaultValue.Type)
		{
			case DefaultValueType.None              : return string.Empty;
			case DefaultValueType.LiteralString     : return SanitizedLiteralValue(defaultValue.LiteralString);
			// Date, time and date-time defaults all produce the same getdate() expression.
			case DefaultValueType.CurrentDate       : return        "(getdate())";
			case DefaultValueType.CurrentTime       : return        "(getdate())";
			case DefaultValueType.CurrentDateTime   : return        "(getdate())";
			case DefaultValueType.CurrentDateTimeUtc: return    "(getutcdate())";
			// MinDate depends on the column type; any type not listed gets the same empty string
			// that None returns.
			case DefaultValueType.MinDate           :
				switch(columnType)
				{
					case ColumnType.DATE            : return          "'0001-01-01'";
					case ColumnType.DATETIME        : return          "'1753-01-01'";
					case ColumnType.SMALLDATETIME_mssql: return       "'1900-01-01'";
					default                         : return        string.Empty;
				}
			case DefaultValueType.Guid              : return                "(newid())";
			case DefaultValueType.User              : return                   "(user)";
			default                                 : return defaultValue.LiteralString;
		}
	}
}
