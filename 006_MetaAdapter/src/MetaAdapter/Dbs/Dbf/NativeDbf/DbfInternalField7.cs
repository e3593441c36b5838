/*
 * Reads and writes one 48-byte field descriptor of a version-7 table header: a 32-byte name, one
 * type character, the length, the decimal count, then reserved bytes. Of the reserved bytes, only
 * a flag byte and a 32-bit value are kept so they can be written back.
 */
using System;
using System.IO;
using System.Text;

namespace MetaAdapter.Dbs.Dbf.NativeDbf;

public class DbfInternalField7
{
    internal string Name; // Field name
    internal char Type; // Field type
    internal byte Length; // Field length
    internal byte DecimalCount; // Decimal count
    private byte[] reserved;
    private byte reservedFlag;
    private uint reservedValue;
    public DbfInternalField7()
    {
    }
    public static int ByteLength => 48;

    public void Read(BinaryReader reader, Encoding callerFileEncoding)
    {
        // The name is decoded with the table's encoding and trailing spaces are trimmed.
        // Everything from the first NUL onward is then dropped, so a NUL-padded "ID\0\0…" becomes
        // "ID".
        Name = callerFileEncoding.GetString(reader.ReadBytes(32)).TrimEnd();
        var idx = Name.IndexOf('\0');

        if (idx >= 0)
        {
            Name = Name.Substring(0, idx);
        }

        Type = Encoding.ASCII.GetString(reader.ReadBytes(1))[0];
        Length = reader.ReadByte();
        DecimalCount = reader.ReadByte();
        reserved = reader.ReadBytes(2);
        reservedFlag = reader.ReadByte();
        reader.ReadBytes(4);
        reservedValue = reader.ReadUInt32();
        reader.ReadBytes(2);
    }

    public void Write(BinaryWriter writer)
    {
        var bytes = Encoding.ASCII.GetBytes(Name);
        // Resize cuts names longer than 32 bytes and zero-pads shorter ones, so the descriptor
        // written is always 48 bytes.
        Array.Resize(ref bytes, 32);

        writer.Write(bytes);
        writer.Write(Encoding.ASCII.GetBytes(Type.ToString()));
        writer.Write(Length);
        writer.Write(DecimalCount);
        writer.Write(new byte[2]);
        writer.Write(reservedFlag);
        writer.Write(new byte[4]);
        writer.Write(reservedValue);
        writer.Write(new byte[2]);
    }

    public override string ToString()
    {
        return $"{Name} {Type} {Length} {DecimalCount}{StringResolver.GetString(1332226924)}";
    }
}
