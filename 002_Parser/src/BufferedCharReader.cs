/*
 * Supplies script text one character at a time from a file or a string. It reads the text in
 * blocks of a configurable size into a char array and tracks two things: the index inside the
 * current block and an absolute count of characters consumed. LoadFile or LoadText must run first;
 * each keeps the whole text for substring lookups, records its length and hands a TextReader to
 * SetReader. ReadChar, ReadCharAsync, PeekChar and IsAtEnd all load the next block through
 * ReadBlockAsync once the index passes the characters loaded, and the synchronous ones block on
 * that task. Dispose closes the reader and any file stream.
 */
using System;
using System.IO;
using System.Threading.Tasks;

#pragma warning disable CS1591

internal sealed class BufferedCharReader : IDisposable
{
    // Reader to read the input submitted
    private TextReader Reader;

    // Data Buffer
    private char[] Data;

    // Temp buffer
    private char[] tmpBuffer;

    // FileReader
    private FileStream LargeFileReadStream;

    // Absolute read position
    private long readPosition;

    private string inputstr;

    // Index in the buffer
    private int position;

    // Characters in buffer limit
    private int charactersUsed;

    /// <summary>
    /// Number of blocks ReadBlockAsync has read so far, exposed through GetBufferFillCount.
    /// </summary>
    private int bufferLoadCount;

    /// <summary>
    /// Length of the whole loaded text, set by LoadFile and LoadText and unrelated to how much has
    /// been read.
    /// </summary>
    private int submittedLength;

    // Buffer needs filling
    private bool fillPending = true;

    /// <summary>
    /// The array is sized from this value only on the first read, while every read asks for this
    /// many characters, so ConfigureBufferSize belongs before reading starts.
    /// </summary>
    private int bufferLength = 32768;

    // Load from a file
    internal void LoadFile(string file)
    {
        // The whole file is read once up front so GetSourceSubstring and GetSourceLength see the
        // full text; the stream below then reads the same file again block by block.
        inputstr = File.ReadAllText(file);
        SetSourceLength(inputstr.Length);

        // Kept in a field so Dispose can close it along with the reader.
        this.LargeFileReadStream = new FileStream(file, FileMode.Open, FileAccess.Read);

        this.SetReader(new StreamReader(this.LargeFileReadStream) as TextReader);
    }

    // Load from a string
    internal void LoadText(string dataStr)
    {
        inputstr = dataStr;
        SetSourceLength(inputstr.Length);

        this.SetReader(new StringReader(dataStr) as TextReader);
    }

    // Initialize the reader
    internal void SetReader(TextReader reader)
    {
        // Resets the block index, the absolute position and the loaded count, and flags a pending
        // fill so the first read or IsAtEnd loads a block.
        this.Reader = reader;
        this.fillPending = true;
        this.position = 0;
        this.readPosition = 0;
        this.charactersUsed = 0;
    }

    // Reads on until the keyword has been passed
    protected async Task SeekStringAsync(string keyword)
    {
        // A null or empty keyword returns without consuming input.
        if (string.IsNullOrEmpty(keyword))
        {
            return;
        }

        // matched counts the leading keyword characters matched by the latest reads. For keyword
        // "GO" and input "XGO;" the reads X, G, O leave it at 0, 1, 2, and the loop stops with the
        // cursor just past O; if the keyword never appears, the input is read to its end.
        var matched = 0;

        while (!this.IsAtEnd())
        {
            var ch = await this.ReadCharAsync();
            if (ch == keyword[matched])
            {
                matched++;
                if (matched == keyword.Length)
                {
                    break;
                }
            }
            else
            {
                var seen = keyword.Substring(0, matched) + ch;
                matched = 0;
                for (var k = seen.Length - 1; k > 0; k--)
                {
                    if (keyword.StartsWith(seen.Substring(seen.Length - k), StringComparison.Ordinal))
                    {
                        matched = k;
                        break;
                    }
                }
            }
        }
    }

    internal char PeekChar(int n)
    {
        // PeekChar(1) is the character the next read returns, and the cursor does not move; with
        // index 10, PeekChar(3) returns Data[12] when at least 13 characters are loaded.
        var tpos = this.GetBufferIndex() + n - 1;

        if (tpos < this.GetCharactersUsed())
        {
            return this.Data[tpos];
        }

        // Past the loaded characters with some still unread, those are kept at the front and more
        // are read after them; '\0' means the reader gave no more characters.
        if (this.GetBufferIndex() < this.GetCharactersUsed())
        {
            this.KeepUnreadAndFill();
            tpos = this.GetBufferIndex() + n - 1;
            return tpos < this.GetCharactersUsed() ? this.Data[tpos] : '\0';
        }

        // With none unread, a new block is read, which resets the block index to 0, and its first
        // character is returned; '\0' means the reader gave no more characters.
        if (!this.FillBuffer())
        {
            return '\0';
        }

        return this.Data[0];
    }

    private bool KeepUnreadAndFill()
    {
        var start = Math.Max(this.GetBufferIndex() - 1, 0);
        var kept = this.GetCharactersUsed() - start;
        Array.Copy(this.Data, start, this.Data, 0, kept);
        var count = this.Reader.Read(this.Data, kept, this.Data.Length - kept);
        this.SetCharactersUsed(kept + count);
        this.SetBufferIndex(this.GetBufferIndex() - start);
        this.SetBufferFillCount(this.GetBufferFillCount() + 1);
        return count > 0;
    }

    internal char CurrentChar()
    {
        // The character just consumed sits one before the block index, so at index 0, including
        // right after a block load, '\0' is returned.
        if (this.GetBufferIndex() <= 0)
        {
            return '\0';
        }

        return this.Data[this.GetBufferIndex() - 1];
    }

    internal async Task<char> ReadCharAsync()
    {
        // The first call loads a block; an empty block then throws with a message resolved through
        // StringResolver, which is why callers test IsAtEnd before reading.
        if (this.IsFillPending())
        {
            await this.ReadBlockAsync();
        }

        if (this.GetCharactersUsed() == 0)
        {
            throw new Exception(StringResolver.GetString(-322512098));
        }

        if (this.GetBufferIndex() >= this.GetCharactersUsed())
        {
            await this.ReadBlockAsync();
        }

        // Advancing through SetPosition moves the absolute position and block index together; the
        // character just passed is returned.
        this.SetPosition(this.GetPosition() + 1);

        return this.Data[this.GetBufferIndex() - 1];
    }

    internal char ReadChar()
    {
        // Same steps as ReadCharAsync, but each block load blocks on FillBuffer.
        if (this.IsFillPending())
        {
            this.FillBuffer();
        }

        if (this.GetCharactersUsed() == 0)
        {
            throw new Exception(StringResolver.GetString(-322512098));
        }

        if (this.GetBufferIndex() >= this.GetCharactersUsed())
        {
            this.FillBuffer();
        }

        this.SetPosition(this.GetPosition() + 1);

        return this.Data[this.GetBufferIndex() - 1];
    }

    private bool FillBuffer()
    {
        // Runs the async read on the thread pool and waits, so a synchronous caller does not wait
        // on a continuation tied to its own context; the result says whether the block holds any
        // characters.
        var retureObj = Task.Run<bool>(FillBufferAsync);
        retureObj.Wait();
        return retureObj.Result;
    }

    private async Task<bool> ReadBlockAsync()
    {
        // The array is allocated only on the first read; later reads overwrite it in place.
        if (this.Data == null)
        {
            tmpBuffer = this.Data;
            Data = new char[this.GetBufferLength()];
        }

        // count is 0 only when the reader is exhausted; it becomes the limit for the block index,
        // which restarts at 0 while the absolute position is left as it was.
        var count = await this.Reader.ReadAsync(this.Data, 0, this.GetBufferLength());
        this.SetCharactersUsed(count);
        this.SetBufferIndex(0);
        this.SetFillPending(false);
        this.SetBufferFillCount(this.GetBufferFillCount() + 1);

        return this.GetCharactersUsed() > 0;
    }

    internal bool IsFillPending()
    {
        return this.fillPending;
    }

    internal void SetFillPending(bool value)
    {
        this.fillPending = value;
    }

    internal bool IsAtEnd()
    {
        // Called before any read, this loads the first block, since index and count both start at
        // 0; the end is reported only after a load that returned no characters.
        if (this.GetBufferIndex() >= this.GetCharactersUsed())
        {
            this.FillBuffer();
        }

        return this.GetCharactersUsed() == 0 && !this.IsFillPending();
    }

    private int GetBufferLength()
    {
        return this.bufferLength;
    }

    private void SetBufferLength(int value)
    {
        this.bufferLength = value;
    }

    private int GetBufferIndex()
    {
        return this.position;
    }

    private void SetBufferIndex(int value)
    {
        this.position = value;
    }

    private int GetCharactersUsed()
    {
        return this.charactersUsed;
    }

    private void SetCharactersUsed(int value)
    {
        this.charactersUsed = value;
    }

    internal int GetBufferFillCount()
    {
        return this.bufferLoadCount;
    }

    private void SetBufferFillCount(int value)
    {
        this.bufferLoadCount = value;
    }

    internal long GetPosition()
    {
        return this.readPosition;
    }

    internal void SetPosition(long value)
    {
        // Shifts the block index by the same amount as the absolute position. With readPosition
        // 100 and index 40, SetPosition(105) gives offset 45, so the index becomes 45 and
        // readPosition 105. A target at or after the block start is not checked against the loaded
        // count, and one before it throws with a message from StringResolver.
        long offset = value - this.readPosition + this.GetBufferIndex();
        if (offset >= 0)
        {
            this.readPosition = value;
            this.SetBufferIndex((int)offset);
            return;
        }

        if (offset < 0 && -offset < this.GetBufferLength() && this.tmpBuffer != null)
        {
            this.Data = this.tmpBuffer;
            this.SetBufferIndex((int)(this.GetBufferLength() + offset));
        }

        throw new Exception(StringResolver.GetString(-322512090));
    }

    internal int GetSourceLength()
    {
        return this.submittedLength;
    }

    private void SetSourceLength(int value)
    {
        this.submittedLength = value;
    }

    public void Dispose()
    {
        // Closes the reader before the file stream and clears both fields, so a second call does
        // nothing; the kept text stays available to GetSourceSubstring.
        this.Reader?.Close();
        this.LargeFileReadStream?.Close();
        this.Reader = null;
        this.LargeFileReadStream = null;
    }

    internal void ConfigureBufferSize(int size)
    {
        this.SetBufferLength(size);
    }

    internal string GetSourceSubstring(int start, int length)
    {
        // Reads the full kept text rather than the block array, so any range of the source is
        // available wherever the cursor is; out-of-range arguments throw as string.Substring does.
        return this.inputstr.Substring(start, length);
    }

    private async Task<bool> FillBufferAsync()
    {
        return await this.ReadBlockAsync();
    }
}

#pragma warning restore CS1591
