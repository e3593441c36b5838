/*
 * A token value holding its kind id and where it sits in the source, given as a start offset and a
 * length.
 */
namespace MetaAdapter.Dbs.Sqlite
{
    /// <summary>
    /// Sqlite SqliteToken
    /// </summary>
    public struct SqliteToken
    {
        private readonly short tokenId;
        private int _length;
        /// <summary>
        /// Filled in after construction through StartOffset and EndOffset; both start at zero.
        /// </summary>
        private long _startOffset;

        /// <summary>
        /// Constructs a new SqliteToken.
        /// </summary>
        /// <param name="tokenId">The token id from the scanner.</param>
        public SqliteToken(short tokenId)
        {
            this.tokenId = tokenId;
            this._length = (0);
            this._startOffset = (0);
        }

        public readonly short Id => this.tokenId;

        public readonly int Length => this._length;

        private void SetLength(int a)
        {
            _length = a;
        }

        public long StartOffset
        {
            readonly get => _startOffset;
            set => _startOffset = value;
        }

        public long EndOffset
        {
            // EndOffset is one more than start plus the stored length, and the setter stores it
            // the same way. With StartOffset 10 and EndOffset 15, Length is 4 and EndOffset still
            // reads back as 15.
            get => StartOffset + Length + 1L;
            set => SetLength((int)(value - StartOffset - 1L));
        }

        /// <summary>
        /// Has id 0, so Valid is false. The parser uses this to detect that no token was read.
        /// </summary>
        public static SqliteToken NullValue => (new(0));

        public bool Valid => Id != SqliteTokenId.Invalid;
    }
}
