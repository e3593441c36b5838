/*
 * Parses and emits a table header made of a fixed 32-byte block, a field descriptor array ended by
 * byte 13 and, for Visual FoxPro variants, a trailing 263-byte block. Read takes the signature
 * byte first and derives the version from it. That version then decides which descriptor type is
 * parsed and whether the trailing block exists. Write recomputes header and record lengths from
 * the stored descriptors before emitting them, and Initialize builds a fresh header from loader
 * columns, registering the fields on the owning file as well.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using MetaAdapter.Dbs.Dbf;
using MetaAdapter.Dbs.Dbf.NativeDbf;

internal sealed class DbfHeader
{
	/// <summary>
	/// Set only through SetVersion, either by DetectDbfVersion while reading or by Initialize when
	/// creating a table; nearly every layout decision branches on it.
	/// </summary>
	private DbfVersion version;
	internal byte FileType;
	private byte updateYear;
	private byte updateMonth;
	private byte updateDay;
	internal uint RecordCount;
	internal ushort HeaderLength;
	internal ushort RecordLength;
	internal byte Flags;
	private byte language;
	internal int FieldCount;
	internal string ExtendedData;
	/// <summary>
	/// Only one of these two lists is ever filled for a given header, chosen by IsDbase7File;
	/// FieldCount adds both counts.
	/// </summary>
	private readonly List<DbfInternalField7> fields7 = new List<DbfInternalField7>();
	private readonly List<DbfInternalField5> fields5 = new List<DbfInternalField5>();
	/// <summary>
	/// Keys and values are both unique, so lookups in either direction find at most one match.
	/// </summary>
	private readonly Dictionary<byte, int> codePageMap = new Dictionary<byte, int>
	{
		{ 1, 437 },
		{ 105, 620 },
		{ 106, 737 },
		{ 2, 850 },
		{ 100, 852 },
		{ 107, 857 },
		{ 103, 861 },
		{ 102, 865 },
		{ 101, 866 },
		{ 124, 874 },
		{ 104, 895 },
		{ 123, 932 },
		{ 122, 936 },
		{ 121, 949 },
		{ 120, 950 },
		{ 200, 1250 },
		{ 201, 1251 },
		{ 3, 1252 },
		{ 203, 1253 },
		{ 202, 1254 },
		{ 125, 1255 },
		{ 126, 1256 },
		{ 4, 10000 },
		{ 152, 10006 },
		{ 150, 10007 },
		{ 151, 10029 }
	};

	public DbfHeader()
	{
	}

	internal DbfVersion GetVersion()
	{
		return version;
	}

	private void SetVersion(DbfVersion state)
	{
		version = state;
	}

	/// <summary>
	/// ToArray returns a copy, so callers cannot add to or reorder the header's own descriptors.
	/// </summary>
	public DbfInternalField7[] GetFields7()
	{
		return fields7.ToArray();
	}

	public DbfInternalField5[] GetFields5()
	{
		return fields5.ToArray();
	}

	internal static bool IsExtendedVersion(DbfVersion state)
	{
		switch (state)
		{
			case DbfVersion.VisualFoxPro:
			case DbfVersion.VisualFoxProAutoInc:
			case DbfVersion.VisualFoxProVar:
			case DbfVersion.VisualFoxProVarAutoInc:
				return true;
			default:
				return false;
		}
	}

	protected internal bool HasExtendedHeader()
	{
		return IsExtendedVersion(GetVersion());
	}

	/// <summary>
	/// Visual FoxPro tables keep a memo's block number as a 4-byte integer; the
	/// others as 10 ASCII digits.
	/// </summary>
	internal bool IsBinaryMemoFile() => HasExtendedHeader();

	/// <summary>
	/// A language byte missing from the map yields 0 instead of throwing.
	/// </summary>
	internal int GetCodePage()
	{
		if (!codePageMap.ContainsKey(language))
		{
			return 0;
		}
		return codePageMap[language];
	}

	/// <summary>
	/// Reverse lookup: for example, 1252 finds key 3. A code page absent from the map stores
	/// language byte 0.
	/// </summary>
	internal void SetCodePage(int codePage)
	{
		byte languageByte = 0;
		if (codePageMap.ContainsValue(codePage))
		{
			KeyValuePair<byte, int> keyValuePair = codePageMap.First((KeyValuePair<byte, int> x) => x.Value == codePage);
			languageByte = keyValuePair.Key;
		}
		language = languageByte;
	}

	/// <summary>
	/// The signature byte must be read first, because the version it selects decides whether 36
	/// extra bytes follow the fixed block and how the descriptors are parsed.
	/// </summary>
	public void Read(BinaryReader reader, DbfFile owner)
	{
		FileType = reader.ReadByte();
		DetectDbfVersion(owner);
		updateYear = reader.ReadByte();
		updateMonth = reader.ReadByte();
		updateDay = reader.ReadByte();
		RecordCount = reader.ReadUInt32();
		HeaderLength = reader.ReadUInt16();
		RecordLength = reader.ReadUInt16();
		// Skipping these reserved bytes puts Flags at offset 28 and language at offset 29: 1 + 3 +
		// 4 + 2 + 2 + 16 = 28.
		reader.ReadBytes(16);
		Flags = reader.ReadByte();
		language = reader.ReadByte();
		reader.ReadBytes(2);
		// 7-style headers carry 36 more bytes before the descriptors, and they are consumed here
		// so the stream sits at the first descriptor.
		if (IsDbase7File())
		{
			System.Text.Encoding.ASCII.GetString(reader.ReadBytes(32)).TrimEnd('\0');
			reader.ReadBytes(4);
		}
		ReadFields(reader, owner);
		if (HasExtendedHeader())
		{
			ExtendedData = System.Text.Encoding.ASCII.GetString(reader.ReadBytes(263));
			return;
		}
		// Otherwise the code peeks one byte past the terminator: a zero byte stays consumed, and
		// any other byte is stepped back over.
		if (reader.BaseStream.Position < reader.BaseStream.Length && reader.ReadByte() != 0)
		{
			reader.BaseStream.Position--;
		}
	}

	/// <summary>
	/// Each byte that is not the terminator is un-read with a one-byte seek, so the descriptor's
	/// own Read sees its first byte. The terminator 13 itself stays consumed.
	/// </summary>
	private void ReadFields(BinaryReader reader, DbfFile owner)
	{
		while (reader.ReadByte() != 13)
		{
			reader.BaseStream.Seek(-1L, SeekOrigin.Current);
			if (IsDbase7File())
			{
				DbfInternalField7 field7 = new DbfInternalField7();
				field7.Read(reader, owner.GetEncoding());
				fields7.Add(field7);
			}
			else
			{
				DbfInternalField5 field5 = new DbfInternalField5();
				field5.Read(reader, owner.GetEncoding());
				fields5.Add(field5);
			}
		}
		FieldCount = fields7.Count + fields5.Count;
	}

	public void Write(BinaryWriter writer, bool ignoreGlobalDeleteNdx)
	{
		// Both lengths are recomputed before writing because they sit in the fixed block, ahead of
		// the descriptors they depend on.
		HeaderLength = HeaderByteLength();
		// One byte for the deletion flag plus the field lengths: for example, fields of 10 and 8
		// bytes give 19.
		RecordLength = (ushort)(1 + (IsDbase7File() ? GetFields7().Sum((DbfInternalField7 f) => f.Length) : GetFields5().Sum((DbfInternalField5 f) => f.Length)));
		// Only bit value 2 can be set; any other flag bits that were read earlier are dropped on
		// write.
		Flags = (byte)(ignoreGlobalDeleteNdx ? 2 : 0);
		writer.Write(FileType);
		writer.Write(updateYear);
		writer.Write(updateMonth);
		writer.Write(updateDay);
		writer.Write(RecordCount);
		writer.Write(HeaderLength);
		writer.Write(RecordLength);
		writer.Write(new byte[16]);
		writer.Write(Flags);
		writer.Write(language);
		writer.Write(new byte[2]);
		if (IsDbase7File())
		{
			writer.Write(new byte[36]);
		}
		WriteFields(writer);
		if (HasExtendedHeader())
		{
			writer.Write(new byte[263]);
		}
	}

	/// <summary>
	/// Adds 32 fixed bytes, 36 bytes for 7-style versions, FieldCount descriptors, 1 terminator byte
	/// and 263 bytes for extended versions, so 3 fields of descriptor size D in a non-7-style,
	/// non-extended header give 33 + 3·D. Totals above 65535 wrap in the
	/// ushort cast.
	/// </summary>
	private ushort HeaderByteLength()
	{
		int num = 32;
		num += FieldCount * (IsDbase7File() ? DbfInternalField7.ByteLength : DbfInternalField5.ByteLength) + 1;
		if (IsDbase7File())
		{
			num += 36;
		}
		if (HasExtendedHeader())
		{
			num += 263;
		}
		return (ushort)num;
	}

	private void WriteFields(BinaryWriter writer)
	{
		if (IsDbase7File())
		{
			foreach (DbfInternalField7 field7 in fields7)
			{
				field7.Write(writer);
			}
		}
		else
		{
			foreach (DbfInternalField5 field5 in fields5)
			{
				field5.Write(writer);
			}
		}
		// This is the terminator that ReadFields stops on.
		writer.Write((byte)13);
	}

	private bool IsDbase7File()
	{
		switch (GetVersion())
		{
			case DbfVersion.DBase7:
			case DbfVersion.DBase7Memo:
				return true;
			default:
				return false;
		}
	}

	/// <summary>
	/// Appends to the descriptor lists, so it expects a header that holds no fields yet. The year
	/// is stored modulo 100.
	/// </summary>
	internal void Initialize(DbfFile owner, Meta.Loader.LoaderColumnInfo[] columns, DbfVersion state)
	{
		SetVersion(state);
		FileType = SignatureByteFor(state);
		updateYear = (byte)(DateTime.Now.Year % 100);
		updateMonth = (byte)DateTime.Now.Month;
		updateDay = (byte)DateTime.Now.Day;
		SetupFields(owner, columns);
		FieldCount = owner.GetFields().Length;
	}

	/// <summary>
	/// num is a running 1-based data offset. Each 5-style descriptor gets the value before its
	/// field, then num grows by that field's precision, so precisions 10 and 4 give addresses 1 and
	/// 11.
	/// </summary>
	private void SetupFields(DbfFile owner, Meta.Loader.LoaderColumnInfo[] columns)
	{
		List<DbfField> list = new List<DbfField>(16);
		int num = 1;
		DbfDatabase dbfDatabase = new DbfDatabase(new DbfServer(new Meta.ConnInfo()), StringResolver.GetString(1332226734));
		// Names are sanitized and then deduplicated within the engine's maximum identifier length,
		// so columns that sanitize to the same name still end up distinct.
		Meta.Deduplicator.StringDeduplicator stringDeduplicator = new Meta.Deduplicator.StringDeduplicator(dbfDatabase.Engine.MaxIdentifierLength);
		foreach (Meta.Loader.LoaderColumnInfo columnInfo in columns)
		{
			DbfField dbfField = new DbfField(columnInfo);
			string name = dbfDatabase.Sanitized(columnInfo.Name, -1, default(Meta.MetadataObjectType?));
			dbfField.ColumnName = stringDeduplicator.GetDeduplicatedName(name);
			list.Add(dbfField);
			if (IsDbase7File())
			{
				DbfInternalField7 asInternal = dbfField.AsInternal7;
				fields7.Add(asInternal);
			}
			else
			{
				DbfInternalField5 dbfInternalField = dbfField.AsInternal5(owner.GetVersion());
				dbfInternalField.DataAddress = num;
				fields5.Add(dbfInternalField);
			}
			num += dbfField.DataType.Precision;
		}
		owner.SetFields(list.ToArray());
	}

	/// <summary>
	/// Maps a version back to its signature byte; a version not listed here, such as AlphaFive,
	/// throws.
	/// </summary>
	private static byte SignatureByteFor(DbfVersion state)
	{
		return state switch
		{
			DbfVersion.FoxBase => 2, 
			DbfVersion.DBase3 => 3, 
			DbfVersion.VisualFoxPro => 48, 
			DbfVersion.VisualFoxProAutoInc => 49, 
			DbfVersion.VisualFoxProVar => 50, 
			DbfVersion.VisualFoxProVarAutoInc => 51, 
			DbfVersion.DBase4Table => 67, 
			DbfVersion.DBase4System => 99, 
			DbfVersion.DBase3Memo => 131, 
			DbfVersion.DBase4Memo => 139, 
			DbfVersion.DBase4TableMemo => 203, 
			DbfVersion.HyperSix => 229, 
			DbfVersion.FoxProMemo => 245, 
			DbfVersion.DBase7Memo => 140, 
			DbfVersion.DBase7 => 4, 
			_ => throw new System.Runtime.CompilerServices.SwitchExpressionException(state), 
		};
	}

	/// <summary>
	/// Byte 3 becomes AlphaFive instead of DBase3 when a companion file with the resolved extension
	/// exists. Both 2 and 251 map to FoxBase, so writing such a table back emits 2. An unknown byte
	/// throws, and Read stops there.
	/// </summary>
	private void DetectDbfVersion(DbfFile owner)
	{
		switch (FileType)
		{
			case 2:
				SetVersion(DbfVersion.FoxBase);
				break;
			case 3:
				SetVersion(DbfVersion.DBase3);
				if (File.Exists(owner.GetFileNameWithExtension(StringResolver.GetString(1332226722))))
				{
					SetVersion(DbfVersion.AlphaFive);
				}
				break;
			case 4:
				SetVersion(DbfVersion.DBase7);
				break;
			case 48:
				SetVersion(DbfVersion.VisualFoxPro);
				break;
			case 49:
				SetVersion(DbfVersion.VisualFoxProAutoInc);
				break;
			case 50:
				SetVersion(DbfVersion.VisualFoxProVar);
				break;
			case 51:
				SetVersion(DbfVersion.VisualFoxProVarAutoInc);
				break;
			case 67:
				SetVersion(DbfVersion.DBase4Table);
				break;
			case 99:
				SetVersion(DbfVersion.DBase4System);
				break;
			case 131:
				SetVersion(DbfVersion.DBase3Memo);
				break;
			case 139:
				SetVersion(DbfVersion.DBase4Memo);
				break;
			case 140:
				SetVersion(DbfVersion.DBase7Memo);
				break;
			case 203:
				SetVersion(DbfVersion.DBase4TableMemo);
				break;
			case 229:
				SetVersion(DbfVersion.HyperSix);
				break;
			case 245:
				SetVersion(DbfVersion.FoxProMemo);
				break;
			case 251:
				SetVersion(DbfVersion.FoxBase);
				break;
			default:
				throw new System.Runtime.CompilerServices.SwitchExpressionException($"{StringResolver.GetString(1332226741)}{FileType}{StringResolver.GetString(1332332836)}");
		}
	}
}
