/*
 * Reads variable-length field contents from the table's companion .adm file, which is split into
 * fixed-size blocks. A record stores a block number and a byte length, and the content starts at
 * block number times block size. The block size comes from the memo header, with 8 used until that
 * header has been read.
 */
using System;
using System.IO;
using System.Text;
using Util;

namespace MetaAdapter.Dbs.Advantage.NativeAdt
{
	public class AdtMemo : IDisposable
	{
		private ushort _memoBlockSize;
		private MemoHeader _memoHeader;
		private readonly FileStream _memoStream;
		private readonly BinaryReader _memoReader;
		private readonly AdtBase _reader;

		internal AdtMemo(AdtBase reader, string tablePath)
		{
			_reader = reader;
			var memoPath = Helper.FileNameWithExtension(tablePath, ".adm");
			// Without a memo file the constructor returns here and leaves both streams unset.
			if (!File.Exists(memoPath)) { return; }
			SetBlockSize(8);
			_memoStream = new FileStream(memoPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
			_memoReader = new BinaryReader(_memoStream, Encoding.ASCII);
			ReadMemoHeader();
		}

		internal ushort GetBlockSize() { return _memoBlockSize; }

		internal void SetBlockSize(ushort blockSize) { _memoBlockSize = blockSize; }

		public uint NextFreeBlock => (uint) (_memoStream.Length / GetBlockSize());

		private void ReadMemoHeader()
		{
			_memoHeader.Read(_memoReader);
			SetBlockSize(_memoHeader.MemoBlockSize);
		}

		public void Dispose()
		{
			_memoReader?.Dispose();
			_memoStream?.Dispose();
		}

		public byte[] ReadBytes(int blockNumber, int length)
		{
			long position = (long) blockNumber * GetBlockSize();
			_memoStream.Seek(position, SeekOrigin.Begin);
			var available = Math.Max(0L, _memoStream.Length - position);
			// The count is clamped to what the file still holds. For example, block 10 at block
			// size 8 starts at offset 80; in a 100-byte file a request for 50 bytes yields 20.
			var count = (int) Math.Min(Math.Max(length, 0), available);
			var bytes = new byte[count];
			_memoReader.Read(bytes, 0, count);
			return bytes;
		}

		public string ReadMemo(int blockNumber, int memoLength) { return _reader.DecodeBytes(ReadBytes(blockNumber, memoLength)); }

		/// <summary>
		/// NMemo content is decoded as UTF-16 little-endian, while memo text uses the table's own
		/// encoding.
		/// </summary>
		public string ReadNMemo(int blockNumber, int memoLength) { return Encoding.Unicode.GetString(ReadBytes(blockNumber, memoLength)); }
	}
}
