/*
 * Classifies IndexType values: Primary and PrimaryClustered count as primary, Unique and Primary
 * count as unique, so PrimaryClustered is primary but not unique, and only Primary is both.
 */
namespace Meta.Model;
// Our utility functions for our user-defined data types
	public static class ModelExtensions
	{
		public static bool IsPrimary(this IndexType item)
		{
			return item is IndexType.Primary or IndexType.PrimaryClustered;
		}

		public static bool IsUnique(this IndexType item)
		{
			return item is IndexType.Unique or IndexType.Primary;
		}

		public static bool IsPrimaryOrUnique(this IndexType item)
		{
			return item.IsPrimary() || item.IsUnique();
		}

		public static bool IsPrimaryAndUnique(this IndexType item)
		{
			return item == IndexType.Primary;
		}
	}
