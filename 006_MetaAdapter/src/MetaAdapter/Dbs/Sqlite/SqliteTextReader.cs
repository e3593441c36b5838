/*
 * Gives character-by-character access to a string through a single forward-and-back offset. Reads,
 * peeks and slices are all measured from that offset.
 */
namespace MetaAdapter.Dbs.Sqlite
{
    /// <summary>
    /// Sqlite Text Reader
    /// </summary>
    public class SqliteTextReader
    {
        private readonly string query;
        /// <summary>
        /// Offset of the next character to read, starting at 0; Read and ReadReverse move it by
        /// one.
        /// </summary>
        private long Pos;

        public SqliteTextReader(string s)
        {
            this.query = s;
        }

        private string Source()
        {
            return this.query;
        }
        
        public char Read()
        {
            // Moves the offset first, then returns the character just passed, so it returns the
            // character at the old offset.
            Seek(Offset + 1L);
            return this.Source()[(int)(Offset - 1L)];
        }

        public char Peek()
        {
            // Returns '\0' at the end instead of throwing.
            return IsAtEnd ? '\0' : this.Source()[(int)Offset];
        }

        public char PeekReverse()
        {
            // Returns the character just before the offset; at the start that index is -1, so it
            // must not be called there.
            return this.Source()[(int)(Offset - 1L)];
        }

        public long Offset => this.Pos;

        private void Seek(long pos)
        {
            this.Pos = pos;
        }
        
        public long Length => (Source().Length);

        public bool IsAtBeginning => Offset == 0L;
        public bool IsAtEnd => Offset >= Length;

        public void ReadReverse()
        {
            Seek(Offset - 1L);
        }

        public char Peek(int advance)
        {
            // Looks ahead without moving. Peek(1) returns the same character as Peek(), and any
            // position past the end returns '\0'.
            if (Offset + advance - 1L < Source().Length)
            {
                return Source()[(int)(Offset + advance - 1L)];
            }

            return '\0';
        }

        internal string Slice(long start, long end)
        {
            // The end is exclusive, so Slice(3, 7) returns the four characters at offsets 3 to 6.
            return this.Source().Substring((int)start, (int)(end - start));
        }
    }
}
