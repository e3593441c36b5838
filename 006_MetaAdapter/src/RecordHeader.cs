/*
 * Holds two bytes that ReadFrom takes in order from a BinaryReader's current position.
 */
using System.IO;

internal sealed class RecordHeader
{
    internal byte FirstByte;

    internal byte SecondByte;

    public void ReadFrom(BinaryReader reader)
    {
        // ReadByte throws EndOfStreamException when no byte remains, leaving earlier fields
        // already set.
        FirstByte = reader.ReadByte();
        SecondByte = reader.ReadByte();
    }
}
