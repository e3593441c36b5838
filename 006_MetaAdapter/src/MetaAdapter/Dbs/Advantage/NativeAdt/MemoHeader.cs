/*
 * The header at the start of an ADT table's .adm memo file, of which AdtMemo needs
 * only the block size. It is read as laid out in the FPT memo header the format derives from: the
 * next free block in bytes 0-3 and the block size in bytes 6-7, big-endian.
 */
using System.Buffers.Binary;
using System.IO;

namespace MetaAdapter.Dbs.Advantage.NativeAdt
{
	internal struct MemoHeader
	{
		internal uint NextFreeBlock;
		internal ushort MemoBlockSize;

		public void Read(BinaryReader reader)
		{
			NextFreeBlock = BinaryPrimitives.ReverseEndianness(reader.ReadUInt32());
			reader.ReadUInt16();
			MemoBlockSize = BinaryPrimitives.ReverseEndianness(reader.ReadUInt16());
		}
	}
}
