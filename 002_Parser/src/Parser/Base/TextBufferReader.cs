/*
 * Wraps an immutable source string with a movable Offset that a tokenizer drives forward with
 * Read, Advance and the Advance scanners, inspects with Peek and PeekReverse, and repositions with
 * GotoOffset or ReadReverse. Offset is the index of the next unread character, so after Read it
 * points just past the character returned. The lookahead helpers test what follows without moving,
 * while ReadLine both returns the rest of a line and moves past its terminator. Slices are views
 * over the shared string; only Substring allocates.
 */
using System;

namespace Parser.Base
{
    /// <summary>
    /// TextBufferReader is a class that reads characters from a string
    /// </summary>
    public class TextBufferReader
    {
        private readonly string _string;

        internal string Text => _string;

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="TextBufferReader"/> class. 
        /// Initializes with the specified string.
        /// </summary>
        /// <param name="s">string</param>
        public TextBufferReader(string s)
        {
            _string = s;
        }
        #endregion

        #region Read
        /// <summary>
        /// Gets the next character from string and advances the position of the reader
        /// </summary>
        /// <seealso cref="Advance"/>
        /// <returns>Character at <see cref="Offset">Offset</see></returns>
        public char Read()
        {
            // Indexing the string directly throws IndexOutOfRangeException when IsAtEnd, unlike
            // Peek, so callers check IsAtEnd first.
            var result = _string[Offset];
            Offset = Offset + 1;
            return result;
        }

        /// <summary>
        /// Advances the position of the reader without returning a character.
        /// </summary>
        /// <seealso cref="Read"/>
        public void Advance()
        {
            Offset = Offset + 1;
        }

        /// <summary>
        /// Advances the position of the reader n characters without returning a character.
        /// </summary>
        /// <seealso cref="Read"/>
        public void Advance(int n)
        {
            // Offset may move past Length here; IsAtEnd and Peek treat any such offset as the end.
            Offset = Offset + n;
        }

        /// <summary>
        /// Advances the position of the reader until the character provided is seen.
        /// </summary>
        public void AdvanceUntil(char c)
        {
            // Stops on c without consuming it, or at the end: from offset 0 of "ab;c",
            // AdvanceUntil(';') leaves Offset at 2.
            while (!IsAtEnd && Peek() != c)
            {
                Read();
            }
        }

        /// <summary>
        /// Advances the position of the reader, past the character provided has been seen.
        /// </summary>
        public void AdvancePast(char c)
        {
            // The empty body leaves the work to the condition, which reads one character per pass
            // and stops after consuming c: from 0 in "ab\ncd", AdvancePast('\n') leaves Offset at
            // 3.
            do
            {
            } while (!IsAtEnd && Read() != c);
        }

        /// <summary>
        /// Gets the character at the current position
        /// </summary>
        public char Peek()
        {
            // Returns '\0' instead of throwing at or past the end, so '\0' also serves as an end
            // marker.
            if (Offset >= Length) return '\0';
            return _string[Offset];
        }

        /// <summary>
        /// Gets the character at the position + advance
        /// </summary>
        /// <param name="advance">Number of characters to advance past the current character.</param>
        public char Peek(int advance)
        {
            // advance counts from 1: Peek(1) is the same character as Peek(), Peek(2) the one
            // after it, and Peek(0) the one just read; any index outside the text, including a
            // negative one, gives '\0'.
            var index = Offset + advance - 1;
            if (index >= 0 && index < _string.Length) return _string[index];
            return '\0';
        }

        /// <summary>
        /// Returns the offset of the next end of line character at or after <see cref="Offset"/>, or -1 if there is none
        /// </summary>
        public int FindEolOffsetAhead()
        {
            // The span index is relative to Offset, so adding Offset gives an absolute position:
            // Offset 1 in "ab\ncd" finds index 1 and returns 2.
            var offset = _string.AsSpan(Offset).IndexOfAny('\r', '\n');
            if (offset >= 0) return Offset + offset;

            return -1;
        }

        /// <summary>
        /// Returns the character at <see cref="Offset"/> - 1
        /// </summary>
        public char PeekReverse()
        {
            // Returns the character most recently read; throws when Offset is 0.
            return _string[Offset - 1];
        }

        /// <summary>
        /// Peeks the character n positions behind the current offset, without changing the current offset
        /// </summary>
        public char PeekReverse(int n)
        {
            // Unlike the parameterless overload, this returns '\0' when n reaches before the
            // start; PeekReverse(1) is the last character read.
            if (Offset < n) return '\0';
            return _string[Offset - n];
        }

        /// <summary>
        /// Gets the current offset of the reader
        /// </summary>
        public int Offset
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the Length of the string inside the reader
        /// </summary>
        public int Length => _string.Length;

        /// <summary>
        /// Gets a value indicating whether the reader is at the beginning (first character) of the string
        /// </summary>
        public bool IsAtBeginning => Offset == 0;

        /// <summary>
        /// Gets a value indicating whether the reader is at the end of the string
        /// </summary>
        public bool IsAtEnd => Offset >= Length;

        /// <summary>
        /// Subtracts 1 from <see cref="Offset"/>, Seeking char position backwards
        /// </summary>
        public void ReadReverse()
        {
            Offset = Offset - 1;
        }
        #endregion

        #region Is
        /// <summary>
        /// Determines if the string starting at <see cref="Offset"/> is the same as the argument
        /// </summary>
        /// <param name="ahead">String to compare</param>
        public bool IsAhead(string ahead)
        {
            // Compares character for character, so case matters and an ahead longer than the
            // remaining text never matches.
            return _string.AsSpan(Offset).StartsWith(ahead);
        }

        /// <summary>
        /// Determines if there is whitespace, followed by `ahead`
        /// </summary>
        /// <param name="ahead">The character to check ahead of the current position</param>
        /// <param name="allowBareNewline">True if a bare newline may appear in the whitespace.</param>
        public bool IsAheadWhitespaceThen(char ahead, bool allowBareNewline)
        {
            // Counting from 1 makes the scan begin at the next unread character, through Peek's
            // 1-based indexing.
            var countAhead = 1;
            var seenBareNewline = false;
            while (Offset + countAhead <= Length)
            {
                var ch = Peek(countAhead);
                // A backslash is skipped together with the character after it, so an escaped
                // newline does not set seenBareNewline.
                if (ch == '\\')
                {
                    countAhead += 2;
                    continue;
                }

                if (!Char.IsWhiteSpace(ch)) break;

                // A newline not preceded by a backslash is bare; it makes the result false only
                // when allowBareNewline is false.
                if (ch == '\n' || ch == '\r') seenBareNewline = true;
                countAhead += 1;
            }

            if (Offset + countAhead > Length) return false;
            if (seenBareNewline && !allowBareNewline) return false;
            return Peek(countAhead) == ahead;
        }

        /// <summary>
        /// Determines if there is whitespace, followed by <paramref name="ahead"></paramref>
        /// </summary>
        /// <param name="ahead">The character to check ahead of the current position</param>
        public bool IsAheadWhitespaceThen(char ahead)
        {
            var countAhead = 1;
            while (Offset + countAhead <= Length)
            {
                var ch = Peek(countAhead);
                // Here a backslash counts as a single skippable character like whitespace, and
                // newlines are always allowed, unlike the two-argument overload.
                if (ch != '\\' && !Char.IsWhiteSpace(ch)) break;

                countAhead += 1;
            }

            if (Offset + countAhead > Length) return false;
            return Peek(countAhead) == ahead;
        }

        public bool IsAheadWhitespaceThen(char[] ahead, char[] ahead2, out int newOffset)
        {
            newOffset = -1;
            var countAhead = 1;
            while (Offset + countAhead < Length)
            {
                var ch = Peek(countAhead);
                if (ch != '\\' && !Char.IsWhiteSpace(ch)) break;

                countAhead += 1;
            }

            if (Offset + countAhead == Length) return false;
            // Needs a two-character sequence: the first non-whitespace character must be in ahead
            // and the one right after it in ahead2.
            if (!ahead.Contains(Peek(countAhead))) return false;

            if (Offset + countAhead + 1 > Length) return false;
            if (!ahead2.Contains(Peek(countAhead + 1))) return false;

            // newOffset points just past the pair: from Offset 0 in " :=x" with ahead {':'} and
            // ahead2 {'='}, the pair sits at 1 and 2 and newOffset is 3; on any false return it
            // stays -1.
            newOffset = Offset + countAhead + 1;
            return true;
        }
        #endregion

        public string Substring(TextRange range)
        {
            // Allocates a new string, while SliceRange and Slice return views over the same text.
            return _string.Substring(range.Offset, range.Length);
        }

        internal ReadOnlySpan<char> SliceRange(TextRange range)
        {
            return _string.AsSpan(range.Offset, range.Length);
        }

        public ReadOnlySpan<char> Slice(int offset, int length)
        {
            return _string.AsSpan(offset, length);
        }

        public ReadOnlySpan<char> SliceFromOffset()
        {
            return _string.AsSpan(Offset);
        }

        internal int CountNewlinesBefore(TextRange range)
        {
            var span = _string.AsSpan(0, range.Offset);
            // Counting only '\n' gives the zero-based line of the range start: "a\nb\nc" with
            // range offset 4 gives 2; "\r\n" counts once and a lone '\r' not at all.
            var count = span.Count('\n');
            return count;
        }

        public void GotoOffset(int offset)
        {
            // Length itself is accepted as the end position; anything outside 0 to Length throws.
            if (offset < 0 || offset > Length) throw new Exception("Goto offset is outside the range of this reader.");

            Offset = offset;
        }

        public ReadOnlySpan<char> GetWordAhead()
        {
            var span = _string.AsSpan();
            // Starts at Offset - 1, the character just read, so the word includes it: after
            // reading 's' of "select x", Offset is 1 and the result is "select".
            var i = Offset - 1;
            int off = i;
            while (i < span.Length)
            {
                // Only space, '\n' and '\r' end the word; tabs and punctuation stay inside it, and
                // Offset is never moved.
                switch (span[i])
                {
                    case '\n':
                    case '\r':
                    case ' ':
                        break;
                    default:
                        i++;
                        continue;
                }

                break;
            }

            var wordSpan = _string.AsSpan(off, i - off);
            return wordSpan;
        }

        internal ReadOnlySpan<char> ReadLineAhead()
        {
            var endOffset = FindEolOffsetAhead();
            // Returns the rest of the line without its terminator and leaves Offset unchanged;
            // with no terminator it runs to the end of the text.
            if (endOffset != -1) return Slice(Offset, endOffset - Offset);

            return Slice(Offset, Length - Offset);
        }

        internal ReadOnlySpan<char> ReadLine()
        {
            var endOffset = FindEolOffsetAhead();
            endOffset = endOffset == -1 ? Length : endOffset;
            var span = Slice(Offset, endOffset - Offset);
            // The span is taken before moving, then the terminator is consumed:
            // from 0 in "ab\r\ncd" this returns "ab" and leaves Offset at 4, the start of "cd"; at
            // the end of the text AdvancePast does nothing.
            GotoOffset(endOffset);
            if (Peek() == '\r' && Peek(2) != '\n') Advance();
            else AdvancePast('\n');
            return span;
        }
    }
}
