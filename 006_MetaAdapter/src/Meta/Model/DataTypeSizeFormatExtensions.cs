/*
 * Answers which size parts a data type's size format carries: PrecisionScale carries precision and
 * scale, Precision carries precision only, and every other format carries neither, so having a
 * scale implies having a precision but not the reverse.
 */
namespace Meta.Model;
	/// <summary>
	/// Extension methods for DataTypeSizeFormat enum
	/// </summary>
	public static class DataTypeSizeFormatExtensions
{
	/// <summary>
	/// Determines if the data type size format includes precision
	/// </summary>
	/// <param name="item">The size format to check</param>
	/// <returns>True if precision is included, false otherwise</returns>
		public static bool HasPrecision(this DataTypeSizeFormat item)
		{
			return item is DataTypeSizeFormat.PrecisionScale or DataTypeSizeFormat.Precision;
		}

		/// <summary>
		/// Determines if the data type size format includes scale
		/// </summary>
		/// <param name="item">The size format to check</param>
		/// <returns>True if scale is included, false otherwise</returns>
		public static bool HasScale(this DataTypeSizeFormat item)
		{
			return item == DataTypeSizeFormat.PrecisionScale;
		}
	}
