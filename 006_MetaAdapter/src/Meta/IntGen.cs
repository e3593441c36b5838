/*
 * Produces random whole-number test values for one column, choosing the bound from the column's
 * ColumnType. The caller must set Column before calling GetValue, and Name returns a fixed display
 * label.
 */
using static Util.Helper;
using System.Runtime.CompilerServices;
using Meta.Model;


namespace Meta
{
	/// <summary>
	/// Whole number generator
	/// </summary>
	public class IntGen : DataGenerator
	{
		/// <summary>
		/// Generator name
		/// </summary>
		/// <returns>String</returns>
		public override string Name( )
		{
			return "Whole number generator";
		} // Name()


		/// <summary>
		/// Value output
		/// </summary>
		/// <returns>Value</returns>
		public override object GetValue( )
		{
			// Every case returns the boxed result of RandomGenerator.Next, or of NextInt64 for UI4,
			// I8 and UI8, so the value's runtime type comes from that call rather than from the
			// column type. Types not listed throw an exception.
			switch ( Column.DataType.ColumnType )
			{
				case ColumnType.UI1:
					// Each bound is computed in double and then cast to int; for example, 2^8 - 1
					// = 255 for UI1 and 2^15 - 1 = 32767 for I2.
					return RandomGenerator.Next( (int) ( Math.Pow( 2 , 8 ) - 1 ) );

				case ColumnType.I1:
					return RandomGenerator.Next( (int) ( Math.Pow( 2 , 7 ) - 1 ) );

				case ColumnType.I2:
					return RandomGenerator.Next( (int) ( Math.Pow( 2 , 15 ) - 1 ) );

				case ColumnType.UI2:
					return RandomGenerator.Next( (int) ( Math.Pow( 2 , 16 ) - 1 ) );

				case ColumnType.I3:
					return RandomGenerator.Next( (int) ( Math.Pow( 2 , 23 ) - 1 ) );

				case ColumnType.UI3:
					return RandomGenerator.Next( (int) ( Math.Pow( 2 , 24 ) - 1 ) );

				case ColumnType.I4:
					return RandomGenerator.Next( (int) ( Math.Pow( 2 , 31 ) - 1 ) );

				case ColumnType.UI4:
					return RandomGenerator.NextInt64( (long) ( Math.Pow( 2 , 32 ) - 1 ) );

				case ColumnType.I8:
					return RandomGenerator.NextInt64( (long) ( Math.Pow( 2 , 32 ) - 1 ) );

				case ColumnType.UI8:
					return RandomGenerator.NextInt64( (long) ( Math.Pow( 2 , 32 ) - 1 ) );

				case ColumnType.BIT:
					return RandomGenerator.Next( 2 );

				default:
					throw new SwitchExpressionException( Column.DataType.ColumnType );
			}
		} // GetValue()


		/// <summary>
		/// <see cref="DataGenerator"/>
		/// This interface is only for real generators to generate some values
		/// </summary>
		public override Meta.Model.TableColumn Column { get; set; }
	} // IntGen
} // Meta
