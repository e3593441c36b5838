/*
 * The static scan of BaseLexer: every token consumes at least one character, so the remaining text
 * length bounds the token count. The tokens are written into a pooled buffer of that capacity and
 * copied out into the Tokens array.
 */
using System.Buffers;

namespace Parser.Base;

public abstract partial class BaseLexer
{
    private void DoStaticParse(TextBufferReader reader)
    {
        var capacity = reader.Length - reader.Offset + 1;
        var buffer = ArrayPool<Token>.Shared.Rent(capacity);
        try
        {
            var count = TokenizeInto(buffer.AsSpan(0, capacity), capacity, reader.Text.AsSpan(), reader);
            Tokens = buffer.AsSpan(0, count).ToArray();
        }
        finally
        {
            ArrayPool<Token>.Shared.Return(buffer);
        }
    }
}
