/*
 * Turns one raw field definition from the table header into the column description used by the
 * rest of the tool. It copies the name and type code, converts the stored byte length into a
 * precision, and maps the type code to an engine-neutral column type. A type code with no mapping
 * becomes Unknown and sends a telemetry event, but construction still succeeds.
 */
using System;
using Util.Extensions;
using Util.Telemetry.Events;
using Util.Telemetry;
using Meta;

namespace MetaAdapter.Dbs.Advantage.NativeAdt;

public class AdtField
{
	/// <summary>
	/// Starts as the name stored in the header; the reader may later overwrite it with a logical
	/// name.
	/// </summary>
	internal string? FieldName;
	internal ColumnDataType DataType;
	public AdtInternalField Internal;
	private AdtColumnType _type;

	public AdtField(AdtInternalField field)
	{
		Internal = field;
		FieldName = field.Name;
		Type = field.ColumnType;
		// NChar and NVarchar lengths are stored in bytes at two bytes per character, so a 40-byte
		// NChar gets Precision 20; every other type keeps its byte length.
		var divisor = Type is AdtColumnType.NChar or AdtColumnType.NVarchar ? 2 : 1;
		var length = field.Length / divisor;
		DataType = new ColumnDataType(EngineType.Advantage)
		{   
			ColumnType = ToColumnType(Type)
			, Precision = length
			, Scale = field.Scale
		};

		if (DataType.IsUnknown) { TelemetrySvc.Send(new DataTypeUnknownEvent(BaseEngine.CodeFromType(EngineType.Advantage), Type.ToEnumMember())); }
	}

	public AdtColumnType Type { get => _type; set => _type = value; }

	private static ColumnType ToColumnType(AdtColumnType adtColumnType)
	{
			// Several source types share one target, such as Autoinc and Integer both becoming I4,
			// and Binary and Image both becoming BLOB.
			return adtColumnType switch
				{
					AdtColumnType.Autoinc => ColumnType.I4
					,AdtColumnType.Integer => ColumnType.I4
					,AdtColumnType.RowVersion => ColumnType.I8
					,AdtColumnType.Character => ColumnType.VARCHAR
					,AdtColumnType.CiCharacter => ColumnType.VARCHAR
					,AdtColumnType.Date => ColumnType.DATE
					,AdtColumnType.ModTime => ColumnType.DATETIME
					,AdtColumnType.Double => ColumnType.DOUBLE
					,AdtColumnType.Short => ColumnType.I2
					,AdtColumnType.Time => ColumnType.TIME
					,AdtColumnType.TimeStamp => ColumnType.TIMESTAMP
					,AdtColumnType.Logical => ColumnType.BOOLEAN
					,AdtColumnType.Money => ColumnType.MONEY_FRAC4
					,AdtColumnType.Currency => ColumnType.DECIMAL
					,AdtColumnType.Memo => ColumnType.TEXT
					,AdtColumnType.NMemo => ColumnType.NTEXT
					,AdtColumnType.Binary => ColumnType.BLOB
					,AdtColumnType.Image => ColumnType.BLOB
					,AdtColumnType.Numeric => ColumnType.DECIMAL
					,AdtColumnType.NChar => ColumnType.NVARCHAR
					,AdtColumnType.NVarchar => ColumnType.NVARCHAR
					,AdtColumnType.Raw => ColumnType.BINARY
					,AdtColumnType.CString => ColumnType.VARCHAR
					,AdtColumnType.VarcharFox => ColumnType.VARCHAR
					,_ => ColumnType.Unknown
				};
	}
}
