/*
 * Reads and writes one 32-byte field descriptor in the table header. The layout is an 11-byte
 * name, a type byte, a 4-byte data address, the length and decimal-count bytes, a flags byte, a
 * 4-byte id, one more byte and 8 reserved bytes. Character fields spread their length over the
 * length and decimal bytes.
 */
using System.IO;
using System.Text;

namespace MetaAdapter.Dbs.Dbf.NativeDbf
{
    public class DbfInternalField5
    {
        internal string FieldName;
        internal char TypeCode;
        internal int DataAddress;
        internal short Length;
        internal byte DecimalCount;
        private byte _unknownField;
        private int _idValue;
        private byte _unknown2;
        
        public DbfInternalField5() { }
        
        public static int ByteLength => 32;

        public void Read(BinaryReader dataReader, Encoding callerFileEncoding)
        {
            // The name is decoded with the caller's encoding, trailing whitespace is trimmed, and
            // the result is then cut at the first NUL.
            FieldName = callerFileEncoding.GetString(dataReader.ReadBytes(11)).TrimEnd();

            int nullTerminatorLocation = FieldName.IndexOf('\0');
            if (nullTerminatorLocation >= 0)
            {
                FieldName = FieldName.Substring(0, nullTerminatorLocation);
            }

            TypeCode = dataReader.ReadChar();          // Field Type
            DataAddress = dataReader.ReadInt32();        // Field Data Address
            Length = dataReader.ReadByte();          // Field Length

            DecimalCount = dataReader.ReadByte();  // Field Decimal Count
            // For 'C' fields the decimal byte is the high byte of the length: a length byte of 44
            // and a decimal byte of 1 give 300, and the decimal count becomes 0.
            if (TypeCode == 'C')
            {
                Length += (short)(DecimalCount * 256);
                DecimalCount = 0;
            }

            _unknownField = dataReader.ReadByte();   // Field Work Area ID
            _idValue = dataReader.ReadInt32();       // work area GUID - basically ignored
            _unknown2 = dataReader.ReadByte();       // Set Fields Flags
            dataReader.ReadBytes(8); // Reserved
        }

        public void Write(BinaryWriter writer)
        {
            // The name is written as ASCII and padded with zeros to 11 bytes; Resize cuts longer
            // names to 11.
            byte[] nameChars = Encoding.ASCII.GetBytes(FieldName);
            int lengthAfter = 11;
            int lengthBefore = nameChars.Length;
            System.Array.Resize(ref nameChars, lengthAfter);
            for (int i = lengthBefore; i < lengthAfter; i++) nameChars[i] = 0x0;
            writer.Write(nameChars);

            byte type = Encoding.ASCII.GetBytes(TypeCode.ToString())[0];
            writer.Write(type);    
            writer.Write(DataAddress);
            // A length of 300 is written back as 44 followed by 1.
            if (TypeCode == 'C')
            {
                byte dc = (byte)(Length / 256);
                writer.Write((byte)(Length % 256));
                writer.Write(dc);
            }
            else
            {
                writer.Write((byte)Length);
                writer.Write(DecimalCount);
            }
            
            // These bytes are written back exactly as they were read; a new instance writes zeros.
            writer.Write(_unknownField);
            writer.Write(_idValue);
            writer.Write(_unknown2);
            byte[] reserved = new byte[] {0,0,0,0,0,0,0,0};
            writer.Write(reserved);
        }

        /// <summary>
        /// Tests bit 0x4 of the flags byte, which is read right after the decimal count.
        /// </summary>
        public bool IsBinary => (_unknownField & 0x4) != 0;

        public override string ToString()
        {
            return $"{FieldName}: {TypeCode} {Length} {DecimalCount} 0x";
        }
    }
}
