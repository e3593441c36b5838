/*
 * Decodes protected strings on demand from an embedded resource and caches them by integer id. bkk
 * checks the concurrent cache first and otherwise calls Decrypt. Under a lock on the cache,
 * Decrypt opens the resource once, reads its header, derives a salt, then seeks to a position
 * computed from the id and reads a key and a length word, following redirect records until it
 * reaches data. Outside the lock it unmasks the bytes, may mix in the public key token,
 * decompresses, and builds the string. The static constructor must run first, since it sets the
 * seed and options that the first Decrypt consumes.
 */
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;

internal static partial class ha
{
    /// <summary>
    /// Creates the cache and folds a computed value into seed and a bit into options. Decrypt reads
    /// seed only once, when it opens the reader, and then zeroes it.
    /// </summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    static ha()
    {
        int num = -1418128118;
        int num2 = 1187202759 - num;
        ha.cache = new ConcurrentDictionary<int, string>();
        ha.seed += ~-(-~~-~-~(-1055500753 + num ^ num2));
        ha.options = (ha.l111l11l1l1111111)16 | ha.options;
    }

    /// <summary>
    /// This fast path takes no lock. On a miss it decodes with store set to true so the result can
    /// be cached. Two threads missing at once both decode, and the later write replaces the earlier
    /// one.
    /// </summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    internal static string bkk(int id)
    {
        string text;
        if (ha.cache.TryGetValue(id, out text))
        {
            return text;
        }
        return ha.Decrypt(id, true);
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    private static string Decrypt(int id, bool store)
    {
        int num = -1950500074;
        int num2 = -2120353746 ^ num;
        string text = null;
        int length = 0;
        int flags = 0;
        int currentMode = 0;
        int expectedMode = 0;
        byte[] data = null;
        byte[] key = null;
        byte[] token = null;
        bool redirected = false;
        // Each pass reads one record under the lock. A redirect record replaces id and loops, and
        // the next pass first checks whether the new id is already cached.
        while (true)
        {
            if (redirected && ha.cache.TryGetValue(id, out text))
            {
                return text;
            }
            redirected = false;
            // The cache object also serves as the lock for the reader state, so that seeking and
            // reading on the shared stream never interleave between threads.
            ConcurrentDictionary<int, string> syncRoot = ha.cache;
            bool lockTaken = false;
            try
            {
                Monitor.Enter(syncRoot, ref lockTaken);
                int salt;
                // This block runs on the first decode only. Later calls reuse sessionKey as the
                // salt instead of deriving it again.
                if (ha.reader == null)
                {
                    Assembly executingAssembly = Assembly.GetExecutingAssembly();
                    ha.mode |= num + 2121996964 - num2;
                    // The manifest resource name is assembled one character at a time from bytes
                    // of computed integers.
                    StringBuilder stringBuilder = new StringBuilder();
                    int part = (-1297171911 ^ num) + num2;
                    stringBuilder.Append((char)(byte)(part >> 24)).Append((char)(byte)part).Append((char)(byte)(part >> 8)).Append((char)(byte)(part >> 16));
                    part = -384616864 - num ^ num2;
                    stringBuilder.Append((char)(byte)(part >> 8)).Append((char)(byte)(part >> 16)).Append((char)(byte)part).Append((char)(byte)(part >> 24));
                    part = num + -998739713 + num2;
                    stringBuilder.Append((char)(byte)part).Append((char)(byte)(part >> 8)).Append((char)(byte)(part >> 24)).Append((char)(byte)(part >> 16));
                    part = -1780613482 - num - num2;
                    stringBuilder.Append((char)(byte)part);
                    Stream inputStream = executingAssembly.GetManifestResourceStream(stringBuilder.ToString());
                    ha.reader = new ha.ResourceReader(inputStream);
                    // A nonzero header is the length of one key shared by every record. A zero
                    // header is followed by keyLength, where -1 means that each record stores its
                    // own key size.
                    short header = (short)(ha.reader.ReadInt16() ^ (short)(-~~-(-~-~~(1780643811 + num + num2))));
                    if (header == 0)
                    {
                        ha.keyLength = (short)(ha.reader.ReadInt16() ^ (short)(-~~-~-(-~-~~(2120367399 ^ num ^ num2))));
                    }
                    else
                    {
                        ha.sharedKey = ha.reader.ReadBytes(header);
                    }
                    // GetPublicKeyToken turns an empty token into null, so the later token-mixing
                    // step depends only on whether the assembly has a token at all.
                    AssemblyName assemblyName = ha.GetAssemblyName(executingAssembly);
                    ha.publicKeyToken = ha.GetPublicKeyToken(assemblyName);
                    // The seed is consumed here and cleared, so its contribution enters the salt
                    // exactly once.
                    salt = ha.seed;
                    salt ^= num + -1666904315 - num2;
                    ha.seed = 0;
                    salt ^= num ^ -1820643101 ^ num2;
                    salt ^= -23402358 - num - num2;
                    int accumulator = (salt ^ (1569481511 ^ num ^ num2)) * (-1780608261 - num - num2) % ((num ^ 2084221347) + num2);
                    int step = -1780613533 - num ^ num2;
                    gq.gs sequence = new gq.gs(num + 1780613552 | num2)
                    {
                        bji = accumulator
                    };
                    // Every value the sequence yields is folded into accumulator, and step is
                    // updated after each one. The finally block releases the enumerator even if
                    // iteration throws.
                    fu<int> enumerator = ((gi<int>)sequence).GetEnumerator();
                    try
                    {
                        while (enumerator.__n1ae635085dfa14874aebc89b())
                        {
                            int value = enumerator.__ned7fada898e23edf632449bb();
                            accumulator ^= value - step;
                            step -= accumulator + 3 >> 8;
                        }
                    }
                    finally
                    {
                        if (enumerator != null)
                        {
                            enumerator.__n0538cf7f7e0d1e4d660b7059();
                        }
                    }
                    salt ^= (num ^ -2120837252) - num2 + ~-~-(-~~-~(1780613853 + num ^ num2));
                    salt ^= -~~-(-~-~~((-390402587 ^ num) + num2));
                    salt += accumulator;
                    // The salt is kept in sessionKey so later calls can skip this derivation. Its
                    // bytes also unmask per-record keys.
                    ha.sessionKey = salt;
                    ha.mode = ha.mode & -1906145388 + num - num2 ^ -2120379806 - num + num2;
                    // If the options bit is clear, mode is forced to a fixed value. Mode is later
                    // compared with an expected value to choose token mixing, character width and
                    // whether the output becomes a formatted number.
                    if (((int)ha.options & ~-(-~~-~-(-~~(1780613568 + num ^ num2)))) == 0)
                    {
                        ha.mode = (-2120395292 ^ num) - num2;
                    }
                }
                else
                {
                    salt = ha.sessionKey;
                }
                // For this one mode value, every id yields the same fixed three-character string,
                // and the resource is not read.
                if (ha.mode == (-1780571240 - num ^ num2))
                {
                    char[] chars = new char[]
                    {
                        (char)(num + 1780613642 + num2),
                        '0',
                        (char)(num ^ -2120353674 ^ num2)
                    };
                    return new string(chars);
                }
                // The record offset depends on both the id and the salt. All later reads for this
                // record continue from this position.
                int position = id ^ num + -413421181 - num2 ^ salt;
                position ^= -1890512722 - num + num2;
                ha.reader.GetStream().Position = (long)position;
                if (ha.sharedKey != null)
                {
                    key = ha.sharedKey;
                }
                else
                {
                    short size;
                    if (ha.keyLength == -1)
                    {
                        // The stored size is XORed with position, so identical bytes decode to
                        // different sizes at different offsets.
                        size = (short)(ha.reader.ReadInt16() ^ (2120372929 + num ^ num2) ^ position);
                    }
                    else
                    {
                        size = ha.keyLength;
                    }
                    if (size == 0)
                    {
                        key = null;
                    }
                    else
                    {
                        key = ha.reader.ReadBytes(size);
                        // Each key byte is XORed with the sessionKey byte chosen by i mod 4. For
                        // example, i=0 uses bits 0–7, i=1 uses bits 8–15, and i=5 uses bits 8–15
                        // again.
                        for (int i = 0; i != key.Length; i++)
                        {
                            key[i] ^= (byte)(ha.sessionKey >> ((3 & i) << 3));
                        }
                    }
                }
                // The low bits of the decoded word hold the byte count and the high bits hold
                // flags, which are masked apart below. One whole value marks a redirect record
                // instead.
                length = ha.reader.ReadInt32() ^ position ^ -~~-~-~-~(929161111 - num + num2) ^ salt;
                if (length == (1780613552 + num | num2))
                {
                    // The redirect target is built from bytes 2, 0, 3 and 1 as bits 0–7, 8–15,
                    // 16–23 and 24–31. The finally block releases the lock before the next pass.
                    byte[] target = ha.reader.ReadBytes(4);
                    id = (-538550166 ^ num) - num2 ^ salt;
                    id = (target[2] | target[3] << 16 | target[0] << 8 | target[1] << 24) ^ -id;
                    redirected = true;
                    continue;
                }
                expectedMode = -2118778780 - num + num2;
                currentMode = ha.mode;
                // Everything needed afterwards is copied into locals, so the unmasking below runs
                // without holding the lock.
                flags = length;
                length &= -1906178095 ^ num | num2;
                data = ha.reader.ReadBytes(length);
                token = ha.publicKeyToken;
            }
            finally
            {
                if (lockTaken)
                {
                    Monitor.Exit(syncRoot);
                }
            }
            break;
        }
        bool isAscii = (flags & num + -1637709790 - num2) != 0;
        bool isCompressed = (flags & (-1046611922 ^ num ^ num2)) != 0;
        bool skipCache = (flags & num + -27097054 - num2) != 0;
        // This requires a key of at least three bytes, since bytes 0, 1 and 2 seed the mask.
        byte keyByte = key[1];
        int count = data.Length;
        byte previous = (byte)(11 + count ^ 7 + keyByte);
        uint state = (key[0] | (uint)key[2] << 8) + ((uint)previous << 3);
        ushort keyStream = 0;
        // The state advances on every even index, and its high 16 bits give two mask bytes: the
        // low byte for even i and the high byte for odd i. Each output byte also depends on the
        // previous encrypted byte, so bytes must be decoded in order from the first.
        for (int i = 0; i < count; i++)
        {
            if ((i & 1) == 0)
            {
                state = state * (uint)(num ^ -2120303661 ^ num2) + (uint)(num + 2122917605 - num2);
                keyStream = (ushort)(state >> 16);
            }
            byte mask = (byte)keyStream;
            keyStream >>= 8;
            byte encrypted = data[i];
            data[i] = (byte)(encrypted ^ keyByte ^ previous + 3 ^ mask);
            previous = encrypted;
        }
        // This is true when (token != null) differs from (currentMode != expectedMode). When the
        // modes match, mixing happens only if the assembly has a token. Each byte is XORed with
        // token[i mod 8] rotated left by 3; for example, 0x81 becomes 0x0C.
        if (token != null != !(currentMode == expectedMode))
        {
            for (int i = 0; i < length; i++)
            {
                byte tokenByte = token[7 & i];
                tokenByte = (byte)(tokenByte << 3 | tokenByte >> 5);
                data[i] ^= tokenByte;
            }
        }
        byte[] plain;
        int plainLength;
        if (!isCompressed)
        {
            plain = data;
            plainLength = length;
        }
        else
        {
            // For compressed data, the first four bytes give the output length, with bytes 2, 3, 0
            // and 1 as bits 0–7, 8–15, 16–23 and 24–31. Decompression starts after them.
            plainLength = data[2] | data[0] << 16 | data[3] << 8 | data[1] << 24;
            plain = new byte[plainLength];
            ha.Decompress(data, 4, plain);
        }
        int check = currentMode - 12;
        // When the modes match and the ASCII flag is set, each byte becomes one char. Otherwise
        // byte pairs form little-endian UTF-16 units, so 0x41 0x00 gives 'A'.
        if (isAscii && check == expectedMode - 12)
        {
            char[] chars = new char[plainLength];
            for (int i = 0; i < plainLength; i++)
            {
                chars[i] = (char)plain[i];
            }
            text = new string(chars);
        }
        else
        {
            char[] chars = new char[plainLength / 2];
            int charIndex = 0;
            for (int i = 0; i < plainLength; i += 2)
            {
                chars[charIndex++] = (char)(plain[i] | plain[i + 1] << 8);
            }
            text = new string(chars);
        }
        // Both sides apply the same transform, so matching modes always pass. Otherwise the text
        // is replaced by a number formatted with a one-character format string built from a
        // computed value.
        check += (2120353361 ^ num) + num2 + (check & 3) << 5;
        if (check != expectedMode - 12 + ((2120386609 + num ^ num2) + (expectedMode - 12 & 3) << 5))
        {
            int number = id + length ^ -1779676986 - num - num2 ^ check & (2120387359 + num ^ num2);
            StringBuilder format = new StringBuilder();
            int formatChar = (-2120353658 ^ num) - num2;
            format.Append((char)(byte)formatChar);
            text = number.ToString(format.ToString());
        }
        // Text is cached only when store is true and the skip flag is clear. Interning makes
        // repeated decodes of the same text share one instance.
        if (!skipCache & store)
        {
            text = string.Intern(text);
            ha.cache[id] = text;
            // When the cache count reaches one computed value, the reader and key material are
            // released under the lock. The null check stops a second thread from closing the
            // reader twice.
            if (ha.cache.Count == 1780620385 + num + num2)
            {
                bool lockTaken = false;
                ConcurrentDictionary<int, string> syncRoot = ha.cache;
                try
                {
                    Monitor.Enter(syncRoot, ref lockTaken);
                    if (ha.reader != null)
                    {
                        ha.reader.Close();
                        ha.reader = null;
                        ha.sharedKey = null;
                        ha.publicKeyToken = null;
                    }
                }
                finally
                {
                    if (lockTaken)
                    {
                        Monitor.Exit(syncRoot);
                    }
                }
            }
        }
        return text;
    }

    /// <summary>
    /// If GetName throws, the name is parsed from FullName instead.
    /// </summary>
    private static AssemblyName GetAssemblyName(Assembly assembly)
    {
        try
        {
            return assembly.GetName();
        }
        catch
        {
        }
        return new AssemblyName(assembly.FullName);
    }

    private static byte[] GetPublicKeyToken(AssemblyName assemblyName)
    {
        byte[] array = assemblyName.GetPublicKeyToken();
        if (array != null && array.Length == 0)
        {
            array = null;
        }
        return array;
    }

    /// <summary>
    /// Decompresses a byte-oriented back-reference stream. Each control byte gives flags for the
    /// next eight items, lowest bit first. Because bit starts at 128, the first shift reaches 256
    /// and reads a control byte immediately.
    /// </summary>
    private static void Decompress(byte[] source, int offset, byte[] target)
    {
        int written = 0;
        int control = 0;
        int bit = 128;
        int total = target.Length;
        while (written < total)
        {
            if ((bit <<= 1) == 256)
            {
                bit = 1;
                control = (int)source[offset++];
            }
            if ((control & bit) != 0)
            {
                // A back-reference takes two bytes. The top six bits of the first give the count
                // minus 3 (3–66), and the low ten bits of both give the distance (0–1023). For
                // example, 0x14 0x05 copies 8 bytes starting 5 back, and overlapping copies repeat
                // the pattern.
                int count = (source[offset] >> 2) + 3;
                int distance = ((int)source[offset] << 8 | (int)source[offset + 1]) & 1023;
                offset += 2;
                int from = written - distance;
                // A distance beyond what has been written ends decompression early, leaving the
                // rest of target zeroed.
                if (from < 0)
                {
                    return;
                }
                while (--count >= 0 && written < total)
                {
                    target[written++] = target[from++];
                }
            }
            else
            {
                target[written++] = source[offset++];
            }
        }
    }

    /// <summary>
    /// Maps ids to decoded strings. The same object is the lock guarding the reader fields.
    /// </summary>
    private static ConcurrentDictionary<int, string> cache;

    private static int sessionKey;

    /// <summary>
    /// One bit of this value, tested on first open, decides whether mode is forced to a fixed
    /// value.
    /// </summary>
    private static ha.l111l11l1l1111111 options;

    private static byte[] publicKeyToken;

    private static int seed;

    /// <summary>
    /// This is null until the first decode and again after release at the cache-size limit.
    /// </summary>
    private static ha.ResourceReader reader;

    /// <summary>
    /// When set, this single key is used for every record, and the per-record key fields are
    /// ignored.
    /// </summary>
    private static byte[] sharedKey;

    /// <summary>
    /// A fixed per-record key size, where -1 means that each record stores its own size.
    /// </summary>
    private static short keyLength;

    private static int mode;

    /// <summary>
    /// A minimal little-endian reader over the resource stream. Fill throws EndOfStreamException on
    /// a short read, while ReadBytes returns a shorter array at the end of the stream. After Close
    /// the stream field is null.
    /// </summary>
    private sealed class ResourceReader
    {
        public ResourceReader(Stream stream)
        {
            this.stream = stream;
            this.buffer = new byte[4];
        }

        public Stream GetStream()
        {
            return this.stream;
        }

        public short ReadInt16()
        {
            this.Fill(2);
            // Little-endian order means the bytes 0x34 0x12 read as 0x1234.
            return (short)((int)this.buffer[0] | (int)this.buffer[1] << 8);
        }

        public int ReadInt32()
        {
            this.Fill(4);
            return (int)this.buffer[0] | (int)this.buffer[1] << 8 | (int)this.buffer[2] << 16 | (int)this.buffer[3] << 24;
        }

        private static void ThrowEndOfStream()
        {
            throw new EndOfStreamException();
        }

        private void Fill(int count)
        {
            int offset = 0;
            int read = 0;
            if (count == 1)
            {
                read = this.stream.ReadByte();
                if (read == -1)
                {
                    ha.ResourceReader.ThrowEndOfStream();
                }
                this.buffer[0] = (byte)read;
                return;
            }
            // Stream.Read may return fewer bytes than asked for, so reading continues until count
            // bytes fill the 4-byte buffer.
            do
            {
                read = this.stream.Read(this.buffer, offset, count - offset);
                if (read == 0)
                {
                    ha.ResourceReader.ThrowEndOfStream();
                }
                offset += read;
            }
            while (offset < count);
        }

        public void Close()
        {
            Stream current = this.stream;
            this.stream = null;
            if (current != null)
            {
                current.Close();
            }
            this.buffer = null;
        }

        public byte[] ReadBytes(int count)
        {
            if (count < 0)
            {
                throw new ArgumentOutOfRangeException();
            }
            byte[] array = new byte[count];
            int offset = 0;
            do
            {
                // A read returning 0 means the end of the stream, and the array is then trimmed to
                // the bytes actually read. A count of 0 returns an empty array.
                int read = this.stream.Read(array, offset, count);
                if (read == 0)
                {
                    break;
                }
                offset += read;
                count -= read;
            }
            while (count > 0);
            if (offset != array.Length)
            {
                byte[] array2 = new byte[offset];
                Buffer.BlockCopy(array, 0, array2, 0, offset);
                array = array2;
            }
            return array;
        }

        private Stream stream;

        private byte[] buffer;
    }
}
