/*
 * Carries the count of rows a Vertica bulk copy has copied, fixed when the object is built and
 * read through RowsCopied.
 */
namespace MetaAdapter.Dbs.Vertica
{
	/// <summary>
	/// Provides data for the rows-copied notification of a Vertica bulk copy.
	/// </summary>
	public class VerticaRowsCopiedEventArgs
	{
		/// <summary>
		/// Readonly, so each notification needs a new instance to report a new count.
		/// </summary>
		private readonly long _rowsCopied;

		/// <summary>
		/// Initializes a new instance of the VerticaRowsCopiedEventArgs class.
		/// </summary>
		/// <param name="rows">The number of rows copied.</param>
		public VerticaRowsCopiedEventArgs(long rows)
		{
			_rowsCopied = rows;
		}

		/// <summary>
		/// Gets a value indicating the number of rows copied during the current bulk copy operation.
		/// </summary>
		/// <returns> The number of rows copied. </returns>
		public long RowsCopied => _rowsCopied;
	}
}
