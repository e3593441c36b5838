/*
 * A data generator that produces no values: GetValue always returns null, and the assigned column
 * is only stored and read back.
 */
using Meta.Model;

namespace Meta
{
    public class NoneGen 
        : DataGenerator
    {
		public NoneGen()
		{
		}

		public override string Name()
		{
			return "None";
		}

		public override object? GetValue()
		{
			return null;
		}

		private TableColumn? _column;
		public override TableColumn? Column
		{
			get
			{
                return _column;
            }
			set
			{
				_column = value;
			}
		}
    }
}
