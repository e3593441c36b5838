/*
 * Decodes one 200-byte field definition: its name, type code, offset within the record, length and
 * scale.
 */
using System;
using System.IO;
using System.Text;

namespace MetaAdapter.Dbs.Advantage.NativeAdt;

public class AdtInternalField
{
	internal string? Name;
	internal AdtColumnType ColumnType;
	internal int Offset;
	internal int Length;
	internal byte Scale;

	public AdtInternalField() { }

	public void Read(BinaryReader dataReader, Encoding encoding)
	{
		var startPos = dataReader.BaseStream.Position;

		Name = encoding.GetString(dataReader.ReadBytes(128)).TrimEnd().TrimEnd('\0');
		_ = dataReader.ReadByte();
		ColumnType = (AdtColumnType) dataReader.ReadByte();
		_ = dataReader.ReadByte();
		Offset = dataReader.ReadInt32();
		Length = dataReader.ReadUInt16();

		// A Character field stored with length zero is given a fixed large length instead.
		if (Length == 0 && this.ColumnType == AdtColumnType.Character)
		{
			Length = 0x100000;
		}

		_ = dataReader.ReadBytes(2);
		Scale = dataReader.ReadByte();
		// Seeking from the saved start keeps each definition exactly 200 bytes long, however many
		// bytes were read above.
		dataReader.BaseStream.Seek(startPos + 200, SeekOrigin.Begin);
	}
}
