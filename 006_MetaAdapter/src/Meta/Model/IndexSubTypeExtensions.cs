/*
 * Treats only the Clustered and ClusteredColumnStore subtypes as clustered; every other subtype,
 * NonClusteredUnique included, is not.
 */
using System.Diagnostics.CodeAnalysis;

namespace Meta.Model;
// Our index-related types

	public static class IndexSubTypeExtensions
	{
		public static bool IsClustered(this IndexSubType item)
		{
			return item == IndexSubType.Clustered || item == IndexSubType.ClusteredColumnStore;
		}
	}
