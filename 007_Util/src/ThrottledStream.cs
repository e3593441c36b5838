/*
 * Wraps another stream and slows reads and writes to a target bytes-per-second rate, passing every
 * other member straight through. Large Read and Write calls are split into BlockSize chunks, and
 * after each chunk Throttle adds the byte count to a running total for the current time slice.
 * When the slice's byte budget or duration is exceeded, Throttle compares the bytes moved with
 * what the rate allows for the elapsed milliseconds and sleeps the calling thread for the surplus.
 * It then restarts the stopwatch and the count. A rate of zero turns throttling off.
 */
using System.Diagnostics;

namespace Util;

/// <summary>
/// ThrottledStream
/// </summary>
public class ThrottledStream : Stream
{
    /// <summary>
    /// 时间单位
    /// </summary>
    public const long TIME_RESOLUTION_IN_MS = 1000;

    /// <summary>
    /// 无限的
    /// </summary>
    public const long INFINITE = 0;

    readonly Stream _baseStream;
    long _bytesPerSecond;
    /// <summary>
    /// _maxBytesPerSliceCalc holds the rate in bytes per millisecond, and _maxBytesPerSlice holds
    /// that rate times the slice length in milliseconds. Both are recomputed whenever either
    /// property changes.
    /// </summary>
    long _maxBytesPerSlice;
    long _maxBytesPerSliceCalc;
    long _byteCount;
    int _minSliceTime;
    TimeSpan _maxResolutionTime;
    int _throttleEventCount;
    readonly Stopwatch _stopwatch = new Stopwatch();

    int _blockSize = 1024;

    /// <summary>
    /// ctor
    /// </summary>
    /// <param name="baseStream">要进行IO控制的基础流。</param>
    /// <param name="maxBytesPerSecond">每秒最大字节数。0 表示不限制。</param>
    /// <param name="maxResolutionTime">最大时间分辨率。</param>
    public ThrottledStream(Stream baseStream, long maxBytesPerSecond, TimeSpan? maxResolutionTime = null)
    {
        _baseStream = baseStream ?? throw new ArgumentNullException(ha.bkk(-1262964992));
        // Resolution is set before the rate so that _minSliceTime is already known when
        // MaxBytesPerSecond computes the slice budget. At this point the rate is still 0, so the
        // budget first comes out as 0.
        MaxResolutionTime = maxResolutionTime ?? TimeSpan.FromMilliseconds(100);
        MaxBytesPerSecond = maxBytesPerSecond;
    }

    /// <summary>
    /// 最大时间分辨率。
    /// <para>系统内睡眠延迟的时间间隔。最小值为 1 毫秒。</para>
    /// </summary>
    public TimeSpan MaxResolutionTime
    {
        get => _maxResolutionTime;
        set
        {
            if (value.TotalMilliseconds < 1)
                throw new ArgumentException(ha.bkk(-1262964963), ha.bkk(-1262964919));
            _maxResolutionTime = value;
            _minSliceTime = (int) _maxResolutionTime.TotalMilliseconds;
            // Recomputes the slice budget for the new slice length. Reset then starts a fresh
            // slice, so bytes counted under the old settings are dropped.
            _maxBytesPerSlice = _minSliceTime * _maxBytesPerSliceCalc;
            Reset();
        }
    }

    /// <summary>
    /// 每秒最大控制字节数数量。若为 0 或更少，则为无限的
    /// </summary>
    public long MaxBytesPerSecond
    {
        get => _bytesPerSecond;
        set
        {
            if (value < 0)
                throw new ArgumentOutOfRangeException(ha.bkk(-1262964911), value,
                    ha.bkk(-1262968647));

            // Assigning the current value again skips the recomputation and leaves the running
            // slice alone.
            if (_bytesPerSecond != value)
            {
                _bytesPerSecond = value;
                // Integer division gives bytes per millisecond: 10240 bytes per second becomes 10,
                // and with a 100 ms resolution the slice budget is 1000 bytes.
                _maxBytesPerSliceCalc = _bytesPerSecond / TIME_RESOLUTION_IN_MS;
                _maxBytesPerSlice = _minSliceTime * _maxBytesPerSliceCalc;
                Reset();
            }
        }
    }

    /// <summary>
    /// 每次处理的数量
    /// </summary>
    public int BlockSize
    {
        get => _blockSize;
        set => _blockSize = value;
    }

    #region 重载

    /// <inheritdoc />
    public override bool CanRead => _baseStream.CanRead;

    /// <inheritdoc />
    public override bool CanSeek => _baseStream.CanSeek;

    /// <inheritdoc />
    public override bool CanWrite => _baseStream.CanWrite;

    /// <inheritdoc />
    public override long Length => _baseStream.Length;

    /// <inheritdoc />
    public override long Position
    {
        get => _baseStream.Position;
        set => _baseStream.Position = value;
    }

    /// <inheritdoc />
    public override void Flush() => _baseStream.Flush();

    /// <inheritdoc />
    public override long Seek(long offset, SeekOrigin origin) => _baseStream.Seek(offset, origin);

    /// <inheritdoc />
    public override void SetLength(long value) => _baseStream.SetLength(value);

    /// <inheritdoc />
    public override string ToString() => _baseStream.ToString();

    #endregion

    #region 读取

    /// <summary>
    /// 读取
    /// </summary>
    public override int Read(byte[] buffer, int offset, int count)
    {
        if (count > BlockSize)
        {
            var processed = 0;
            while (count > processed)
            {
                // Each pass asks for at most BlockSize bytes into the next part of the buffer, so
                // with BlockSize 1024 a 3000-byte request reads 1024, 1024 and then 952.
                var required = Math.Min(BlockSize, count - processed);
                var bytesRead = _baseStream.Read(buffer, offset, required);

                processed += bytesRead;
                // A read that returns fewer bytes than asked ends the loop and returns the total
                // so far; that last chunk is not passed to Throttle.
                if (bytesRead < required) break;

                Throttle(bytesRead);

                offset += bytesRead;
            }
            return processed;
        }
        else
        {
            var bytesRead = _baseStream.Read(buffer, offset, count);
            Throttle(bytesRead);
            return bytesRead;
        }
    }

    /// <inheritdoc />
    public override int ReadByte()
    {
        //  8 位值
        var value = _baseStream.ReadByte();
        Throttle(1);
        return value;
    }

    #endregion

    #region 写入

    /// <inheritdoc />
    public override void Write(byte[] buffer, int offset, int count)
    {
        if (count > BlockSize)
        {
            var processed = 0;
            while (count > processed)
            {
                var required = Math.Min(BlockSize, count - processed);
                _baseStream.Write(buffer, offset, required);
                // Every chunk is throttled here because Write hands the wrapped stream the full
                // requested count.
                Throttle(required);

                processed += required;
                offset += required;
            }
        }
        else
        {
            _baseStream.Write(buffer, offset, count);
            Throttle(count);
        }
    }

    /// <inheritdoc />
    public override void WriteByte(byte value)
    {
        // The byte is counted before it is written, whereas ReadByte counts after reading.
        Throttle(1);

        //  8 位值
        _baseStream.WriteByte(value);
    }

    #endregion

    #region Throttle

    /// <summary>
    /// 限制，控制数据传输速度
    /// </summary>
    protected void Throttle(int bytesProcessed)
    {
        if (_bytesPerSecond == INFINITE) return;

        //  推算bytesPerSecond
        _byteCount += bytesProcessed;

        var msSinceStart = _stopwatch.ElapsedMilliseconds;
        // A slice ends when more bytes than the slice budget have moved or when at least
        // _minSliceTime milliseconds have passed; until then bytes only accumulate.
        if (_byteCount > _maxBytesPerSlice || msSinceStart >= _minSliceTime)
        {
            if (msSinceStart == 0)
            {
                // With no elapsed milliseconds the rate can't be measured, so the thread sleeps
                // one full slice length instead.
                Thread.Sleep(_minSliceTime);
            }
            else
            {
                var bytesPerSecond = _bytesPerSecond * msSinceStart / TIME_RESOLUTION_IN_MS;
                if (_byteCount > bytesPerSecond)
                {
                    //  太快 - 部分落后

                    var sleepTime = (int) (_byteCount * TIME_RESOLUTION_IN_MS / _bytesPerSecond - msSinceStart);

                    // Computed sleeps of 1 ms or less are skipped.
                    if (sleepTime > 1)
                    {
                        try
                        {
                            Console.WriteLine(++_throttleEventCount + ha.bkk(-1262992376) + msSinceStart + ha.bkk(-1262992376) +
                                              sleepTime);
                            Thread.Sleep(sleepTime);
                        }
                        catch (ThreadAbortException)
                        {
                        }
                    }
                }
            }

            // Every ended slice starts a new one, whether or not a sleep happened, so the rate is
            // enforced per slice rather than over the stream's whole lifetime.
            Reset();
        }
    }

    /// <summary>
    /// 重置
    /// </summary>
    protected void Reset()
    {
        _stopwatch.Restart();
        _byteCount = 0;
    }

    #endregion
}
