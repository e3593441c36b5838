/*
 * Parses the fixed table header at the start of the file, then the field definitions that follow
 * it. The fixed part takes 400 bytes and each field definition takes 200, so the field count is
 * derived from the total header size.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace MetaAdapter.Dbs.Advantage.NativeAdt;

public class AdtHeader
{
	public uint NumberOfRecords;
	public int HeaderSize;
	public ushort RecordSize;
	public ushort MaxAutoInc ;
	public int NumberOfFields;
	internal string? MemoFileName;
	private readonly List<AdtInternalField> _fields = new();

	public AdtHeader() { }

	public AdtInternalField[] Fields => _fields.ToArray();

	public void Read(BinaryReader reader, Encoding encoding)
	{
			var tableType = Encoding.ASCII.GetString(reader.ReadBytes(16)).TrimEnd('\0');
			if (tableType != "Advantage") { throw new Exception("Table type does not equal 'Advantage'"); } 

		reader.ReadBytes(8);  // trash
		NumberOfRecords = reader.ReadUInt32();
		reader.ReadBytes(4);  // trash
		HeaderSize = reader.ReadInt32();
		// For example, a HeaderSize of 1400 gives (1400 - 400) / 200 = 5 fields.
		NumberOfFields = (HeaderSize - 400) / 200;
		RecordSize = reader.ReadUInt16();
		reader.ReadBytes(54); // trash
		MemoFileName = Encoding.ASCII.GetString(reader.ReadBytes(263)).TrimEnd('\0');
		// Skips the rest of the 400-byte fixed part, so field definitions start at offset 400;
		// this holds only when the reader started at offset 0.
		reader.ReadBytes((int) (400 - reader.BaseStream.Position)); // trash
		Fields_(reader, encoding);
	}

	private void Fields_(BinaryReader reader, Encoding encoding)
	{
		for (int i = 0; i < NumberOfFields; i++)
		{
				var field = new AdtInternalField();
				field.Read(reader, encoding);
				_fields.Add(field);
		}
	}
}
