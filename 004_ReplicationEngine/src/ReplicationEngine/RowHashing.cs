/*
 * Reduces a row of cell values to a 16-byte XxHash128 fingerprint for comparing data across
 * engines. WriteValue serializes each value through a BinaryWriter whose HashingStream feeds the
 * bytes straight into the hasher, so no row buffer is built. Numbers of every width become
 * normalized decimals, and date and time values become ticks, optionally rounded per
 * ValueComparisonOptions, so equal values from different engines yield equal bytes. The one-shot
 * overloads create a hasher per call; CreateRowHashingContext with the five-argument overload
 * reuses one pair across rows.
 */
using System.Globalization;
using System.IO.Hashing;
using System.Runtime.CompilerServices;
using System.Text;
using Microsoft.SqlServer.Types;
using ReplicationEngine.Options;
using Util.Extensions;
using DBNull = System.DBNull;

namespace ReplicationEngine;

/// <summary>
/// Provides high-performance hashing functionality for database row values supporting all value type conversions.
/// </summary>
/// <remarks>
/// This static class offers optimized methods for computing deterministic hash values from arrays of data values,
/// typically used for row fingerprinting in database comparison scenarios. The hashing engine supports multiple data
/// types and can optionally normalize values before hashing to ensure consistent results across different
/// database engines and data representations.
///
/// **Important:** "Normalization" is a necessary step for comparing values between different data engines or systems.
/// The effects of normalization require context of the given comparison operations for correct results, and
/// as such normalization is handled in this class so long as there are relevant options present in the given
/// <see cref="ReplicationEngine.Options.ValueComparisonOptions"/>. However, limitations of the data source or given
/// data type may limit full accuracy or total comparison success, in which case do not rely upon normalization as a
/// mitigation; instead normalization operates as a best-effort measure.
/// </remarks>
public static partial class RowHashing {
	// Pre-encoded marker bytes for NULL values for faster processing
	private static readonly byte[] _nullValueBytes = EncodeAsBinaryWriterString(ResourceStrings.GetString(-1948782119));

	/// <summary>
	/// Returns exactly the bytes BinaryWriter.Write(string) emits, a 7-bit encoded length prefix
	/// followed by the UTF-8 text, computed once so each null cell needs no encoding.
	/// </summary>
	private static byte[] EncodeAsBinaryWriterString(string value) {
		using var shaderCodeStream = new MemoryStream();
		using var shaderCodeWriter = new BinaryWriter(shaderCodeStream);
		shaderCodeWriter.Write(value);
		return shaderCodeStream.ToArray();
	}

	/// <summary>
	/// Computes a stable hash of a set of (already normalized?) <paramref name="values"/>.
	/// </summary>
	/// <param name="values">Database record cell values.</param>
	/// <param name="opts">Comparison options.</param>
	/// <remarks>
	/// The data being hashed with how it is encoded may affect the stability of the hash, so this method uses a streaming
	/// approach to hash values regardless of their size and to prevent memory allocations.
	/// </remarks>
	public static byte[] HashValues(object[] values, ValueComparisonOptions opts) {
		// Null or empty input yields an empty array rather than the hash of no data.
		if (values == null || values.Length <= 0)
			return [];
		// The hash is read while the writer is still open; this works because HashingStream passes
		// every write to the hasher immediately.
		XxHash128 hasher = new();
		using BinaryWriter writer = new(new HashingStream(hasher));
		foreach (object value in values) {
			try {
				WriteValue(writer, value, opts);
			} catch (Exception ex) {
				// Wraps any per-value failure with the value's runtime type name and message,
				// keeps the original as the inner exception, and abandons the row hash.
				throw new(
					$"{ResourceStrings.GetString(-1948782142)}{value?.GetType().Name}{ResourceStrings.GetString(-1948782109)}{ex.Message}{ResourceStrings.GetString(-1948808330)}",
					ex
				);
			}
		}
		byte[] hash = hasher.GetHashAndReset();
		return hash;
	}

	/// <summary>
	/// Computes a stable hash of a set of (already normalized?) <paramref name="values"/> to a specific destination buffer.
	/// </summary>
	/// <param name="values">Database record cell values.</param>
	/// <param name="opts">Comparison options.</param>
	/// <param name="destination">
	/// Destination buffer: MUST be at least 16 bytes. Receives the hash bytes.
	/// </param>
	/// <returns>
	/// Byte length of the resulting hash. One of two number: 0, or 16.
	/// </returns>
	/// <exception cref="ArgumentException">
	/// <paramref name="destination"/> has less than 16 bytes.
	/// </exception>
	/// <remarks>
	/// The data being hashed with how it is encoded may affect the stability of the hash, so this method uses a streaming
	/// approach to hash values regardless of their size and to prevent memory allocations.
	/// </remarks>
	public static int HashValues(object[] values, ValueComparisonOptions opts, Span<byte> destination) {
		// Returns 0 for null or empty input before the length check, leaving destination
		// untouched, so a short buffer is accepted in that case.
		if (values == null || values.Length <= 0)
			return 0;
		if (destination.Length < 16)
			throw new
			ArgumentException(
				ResourceStrings.GetString(-1948782186),
				ResourceStrings.GetString(-1948782165)
			);
		XxHash128 hasher = new();
		using BinaryWriter writer = new(new HashingStream(hasher));
		foreach (object value in values) {
			try {
				WriteValue(writer, value, opts);
			} catch (Exception ex) {
				throw new(
					$"{ResourceStrings.GetString(-1948782142)}{value?.GetType().Name}{ResourceStrings.GetString(-1948782109)}{ex.Message}{ResourceStrings.GetString(-1948808330)}",
					ex
				);
			}
		}
		// Only the first 16 bytes are written; any extra room in destination is left as it was.
		hasher.GetHashAndReset(destination[..16]);
		return 16;
	}

	/// <summary>
	/// Hashes one row with a caller-owned hasher and writer from CreateRowHashingContext. Unlike
	/// the other overloads, values must not be null, and an empty array still writes the hash of no
	/// input into destination.
	/// </summary>
	public static void HashValues(
		object[] values, ValueComparisonOptions opts,
		XxHash128 hasher, BinaryWriter writer,
		Span<byte> destination
	) {
		if (destination.Length < 16)
			throw new ArgumentException(
				ResourceStrings.GetString(-1948782186),
				ResourceStrings.GetString(-1948782242)
			);
		foreach (object value in values) {
			try {
				WriteValue(writer, value, opts);
			} catch (Exception ex) {
				throw new(
					$"{ResourceStrings.GetString(-1948782142)}{value?.GetType().Name}{ResourceStrings.GetString(-1948782109)}{ex.Message}{ResourceStrings.GetString(-1948808330)}",
					ex
				);
			}
		}
		// Resetting here lets the same hasher serve the next row; if WriteValue throws, the reset
		// is skipped and the partial row's bytes stay in the hasher.
		hasher.GetHashAndReset(destination[..16]);
	}

	/// <summary>
	/// The writer wraps a HashingStream over the returned hasher, so the two must be used as a
	/// pair; the caller disposes the writer.
	/// </summary>
	public static (XxHash128 hasher, BinaryWriter writer) CreateRowHashingContext() {
		var hasher = new XxHash128();
		var writer = new BinaryWriter(new HashingStream(hasher));
		return (hasher, writer);
	}

	/// <summary>
	/// A type that matches no case below writes nothing, so it leaves the hash unchanged.
	/// </summary>
	private static void WriteValue(BinaryWriter writer, object? value, ValueComparisonOptions opts) {
		switch (value) {
		case null:
		case DBNull:
			// Null and DBNull both write the same precomputed marker bytes.
			writer.Write(_nullValueBytes);
			break;

		case string s:
			WriteStringValue(writer, s, opts);
			break;

		case int i:
			// Every integer width goes through decimal, so int 5, long 5 and decimal 5.0 all
			// produce the same 16 bytes.
			writer.Write(((decimal)i).Normalize());
			break;

		case long l:
			writer.Write(((decimal)l).Normalize());
			break;

		case DateTime dt:
			// Only ticks are hashed, not DateTimeKind, so equal ticks with different kinds hash
			// alike.
			writer.Write(dt.NormalizeDateTime(opts).Ticks);
			break;

		case decimal dec:
			writer.Write(dec.Normalize());
			break;

		case bool b:
			// A bool writes one byte, while a byte value takes the 16-byte decimal path, so true
			// and (byte)1 hash differently.
			writer.Write(b ? (byte)1 : (byte)0);
			break;

		case Guid guid:
			WriteGuid(writer, guid);
			break;

		case DateTimeOffset:
			// Converting to UTC first makes 10:00+02:00 and 08:00+00:00 hash the same, and the
			// same as a DateTime with those UTC ticks.
			writer.Write(((DateTimeOffset)value).UtcDateTime.NormalizeDateTime(opts).Ticks);
			break;

		case byte[] bytes:
			// The Int32 length prefix keeps adjacent arrays apart, so [1,2] then [3] differs from
			// [1] then [2,3]; it also makes a 16-byte array hash like a Guid with the same bytes.
			writer.Write(bytes.Length);
			writer.Write(bytes);
			break;

		case short s:
			writer.Write(((decimal)s).Normalize());
			break;

		case byte b:
			writer.Write(((decimal)b).Normalize());
			break;

		case double d:
			// Finite values within decimal range join the decimal path, so 2.5 as a double matches
			// 2.5m; NaN, infinities and larger magnitudes are written as invariant-culture text
			// using the resource format.
			if (IsInDecimalRange(d))
				writer.Write(((decimal)d).Normalize());
			else
				writer.Write(d.ToString(ResourceStrings.GetString(-1948782255), CultureInfo.InvariantCulture));
			break;

		case float f:
			// The float is widened to double for the range check, then follows the same two paths
			// as double.
			if (IsInDecimalRange(f))
				writer.Write(((decimal)f).Normalize());
			else
				writer.Write(f.ToString(ResourceStrings.GetString(-1948782255), CultureInfo.InvariantCulture));
			break;

		case TimeSpan ts:
			// TimeSpan rounding follows the same option as dates.
			writer.Write((opts.IgnoreFractionalSeconds ? ts.RoundMilliseconds() : ts).Ticks);
			break;

		case sbyte:
			writer.Write(((decimal)((sbyte)value)).Normalize());
			break;

		case ushort:
			writer.Write(((decimal)((ushort)value)).Normalize());
			break;

		case uint:
			writer.Write(((decimal)((uint)value)).Normalize());
			break;

		case ulong:
			writer.Write(((decimal)((ulong)value)).Normalize());
			break;

		case SqlHierarchyId:
			// Hierarchy ids are hashed by their text form.
			writer.Write(((SqlHierarchyId)value).ToString());
			break;
		}
	}

	[MethodImpl(MethodImplOptions.AggressiveInlining)]
	private static DateTime NormalizeDateTime(this DateTime value, ValueComparisonOptions opts)
		=> opts.IgnoreFractionalSeconds ? value.RoundMilliseconds() : value;

	[MethodImpl(MethodImplOptions.AggressiveInlining)]
	private static bool IsInDecimalRange(double v)
		=> double.IsFinite(v) && v >= (double)decimal.MinValue && v <= (double)decimal.MaxValue;

	/// <summary>
	/// Normalizes decimal values by removing trailing zeros for consistent representation across database engines.
	/// </summary>
	/// <param name="value">The decimal value to normalize.</param>
	/// <returns>The normalized decimal value with trailing zeros removed.</returns>
	/// <remarks>
	/// <para>
	/// Different database engines may store the same numeric value with varying decimal precision.
	/// This method ensures consistent byte representation by normalizing trailing zeros.
	/// </para>
	///
	/// <para>
	/// For example, the value <c>8876543.4520000</c> from SQL Server is functionally equivalent
	/// to <c>8876543.452</c> from MySQL, and this method produces identical hash values for both.
	/// </para>
	/// </remarks>
	[MethodImpl(MethodImplOptions.AggressiveInlining)]
	private static decimal Normalize(this decimal value)
		=> value / 1.0000000000000000000000000000m;

	/// <summary>
	/// Reports whether a string holds anything that normalization would change. Trailing whitespace
	/// always counts, and an empty string never does. Without null-character checking, only the
	/// resource substring counts. With checking, any '\0' counts, and so does a CR directly
	/// followed by LF, but a lone CR does not. For example, "a\rb" gives false, while "a\r\nb" and
	/// "a\0" give true.
	/// </summary>
	private static bool NeedsStringNormalization(string s, bool checkNullChar) {
		if (s.Length == 0) return false;
		if (char.IsWhiteSpace(s[^1])) return true;
		ReadOnlySpan<char> span = s.AsSpan();

		if (!checkNullChar)
			return span.Contains(ResourceStrings.GetString(-1948804375).AsSpan(), StringComparison.Ordinal);

		while (!span.IsEmpty) {
			int idx = span.IndexOfAny('\r', '\0'); // '\r' | '\0'
			if (idx < 0) return false;
			if (span[idx] == '\0') return true;
			if (idx + 1 < span.Length && span[idx + 1] == '\n') return true;
			// Moves past the CR just examined so the scan resumes after it.
			span = span[(idx + 1)..];
		}
		return false;
	}

	/// <summary>
	/// Strings hash as EqComparer compares them: trailing whitespace dropped, CRLF as LF, null
	/// characters dropped when the options say so, and an empty string as null when they say so.
	/// </summary>
	private static void WriteStringValue(BinaryWriter writer, string s, ValueComparisonOptions opts) {
		if (s.Length == 0 && opts.EmptyStringsSameAsNulls) {
			writer.Write(_nullValueBytes);
			return;
		}
		var text = s.TrimEnd().Replace("\r\n", "\n");
		if (opts.IgnoreNullCharacter)
			text = text.Replace("\0", string.Empty);
		writer.Write(text);
	}

	[MethodImpl(MethodImplOptions.AggressiveInlining)]
	private static void WriteGuid(BinaryWriter writer, Guid guid) {
		// TryWriteBytes always fills all 16 bytes here, so its result is not checked, and the
		// stack buffer avoids allocating an array per Guid.
		Span<byte> bytes = stackalloc byte[16];
		guid.TryWriteBytes(bytes); // FAST: no allocation
		// The length prefix gives a Guid the same layout as a byte array.
		writer.Write(bytes.Length);
		writer.Write(bytes);
	}

	/// <summary>
	/// Write-only stream that feeds all written bytes into a hash algorithm.
	/// </summary>
	private sealed class HashingStream : Stream {

		/// <summary>
		/// The stream does not own the hasher and never resets or disposes it.
		/// </summary>
		private readonly NonCryptographicHashAlgorithm _hasher;

		public HashingStream(NonCryptographicHashAlgorithm hasher) {
			_hasher = hasher;
		}

		public override bool CanWrite => true;

		public override bool CanRead => false;

		public override bool CanSeek => false;

		/// <summary>
		/// A hash input has no length or position, so these members throw.
		/// </summary>
		public override long Length => throw new NotSupportedException();

		public override long Position {
			get => throw new NotSupportedException();
			set => throw new NotSupportedException();
		}

		/// <summary>
		/// Each write is appended at once with no buffering, which is why Flush can do nothing.
		/// </summary>
		public override void Write(byte[] buffer, int offset, int count)
			=> _hasher.Append(buffer.AsSpan(offset, count));

		public override void Write(ReadOnlySpan<byte> buffer)
			=> _hasher.Append(buffer);

		public override void WriteByte(byte value)
			=> _hasher.Append(stackalloc byte[] { value });

		public override void Flush() { }

		public override int Read(byte[] buffer, int offset, int count)
			=> throw new NotSupportedException();

		public override long Seek(long offset, SeekOrigin origin)
			=> throw new NotSupportedException();

		public override void SetLength(long value)
			=> throw new NotSupportedException();
	}
}
