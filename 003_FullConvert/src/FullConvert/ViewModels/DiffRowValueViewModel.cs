/*
 * Formats one cell of a compared row for display. Byte arrays become lowercase hex of at most the
 * first 25 bytes, other values become their ToString cut by LimitLength to 50, and null becomes
 * "<null>". The two-value constructor serves changed rows and shows the difference marker only
 * when EqComparer.CompareValue finds the values unequal.
 */
using System;
using ReplicationEngine.Diff;
using ReplicationEngine;
using ReplicationEngine.Options;
using System.Windows;
using Util.Extensions;

namespace FullConvert.ViewModels;

public class DiffRowValueViewModel : NotifyingModel
{
	private static readonly uint[] _lookup32 = CreateLookup32();

	public string ValueA { get; }
	public string ValueB { get; }

	const int STRING_LIMIT = 50;
	readonly DiffMode mode;
	public DiffRowValueViewModel(DiffMode mode, object value)
	{
		this.mode = mode;
		ValueA = GetRowStringValues(value);
	}
	public DiffRowValueViewModel(object valueA, object valueB, Meta.ColumnType typeA, Meta.ColumnType typeB, ValueComparisonOptions options)
	{
		mode = DiffMode.Changed;
		ValueA = GetRowStringValues(valueA);
		ValueB = GetRowStringValues(valueB);
		DiffVisibility = EqComparer.CompareValue(valueA, valueB, typeA, typeB, options)
			? Visibility.Collapsed
			: Visibility.Visible;
	}
	public Visibility DiffVisibility
	{
		get;
		set
		{
			if (field == value) return;

			field = value;
			NotifyPropertyChanged(PropertyChangedArgsCache.DiffVisibility);
		}
	}
	/// <summary>
	/// Each entry packs a byte's two hex characters, the first in the low 16 bits and the second in
	/// the high 16 bits; for example, 171 gives "ab", stored as 'a' + ('b' &lt;&lt; 16).
	/// </summary>
	private static uint[] CreateLookup32()
	{
		var result = new uint[256];
		for (int i = 0; i < 256; i++)
		{
			string s = i.ToString("x2");
			result[i] = s[0] + ((uint)s[1] << 16);
		}
		return result;
	}
	/// <summary>
	/// A 100-byte array yields only 50 characters, for its first 25 bytes, with no sign that it was
	/// cut.
	/// </summary>
	static string ByteArrayToHexViaLookup32(byte[] bytes)
	{
		const int LIMIT = 25;
		int arrayLength = Math.Min(LIMIT, bytes.Length);
		var chars = new char[arrayLength * 2];
		int charIndex = 0;

		for (int i = 0; i < arrayLength; i++)
		{
			var val = _lookup32[bytes[i]];
			chars[charIndex++] = (char)val;
			chars[charIndex++] = (char)(val >> 16);
		}

		return new string(chars);
	}
	static string GetRowStringValues(object value)
	{
		var valueString = value switch
		{
			byte[] x => ByteArrayToHexViaLookup32(x),
			_ => value?.ToString().LimitLength(STRING_LIMIT) ?? "<null>",
		};
		return valueString;
	}
	public override string ToString()
	{
		// Added and deleted rows show only ValueA; a changed cell shows one value when
		// EqualsSimple matches and both values on separate lines otherwise.
		var result = mode switch
		{
			DiffMode.Deleted or DiffMode.Added => ValueA,
			_ when ValueA.EqualsSimple(ValueB) => ValueA,
			_ => ValueA + "\n" + ValueB,
		};
		return result;
	}
}
