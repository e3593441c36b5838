/*
 * Groups ReplicationOperation values into kinds for callers that branch on the operation.
 */
using ReplicationEngine;

public static class ReplicationOperationExtensions
{
	/// <summary>
	/// Every value other than the three base kinds counts as extended, including values with no
	/// named member.
	/// </summary>
	public static bool IsExtended(this ReplicationOperation operation)
	{
		return operation is not (ReplicationOperation.Conversion
								 or ReplicationOperation.DataComparison
								 or ReplicationOperation.DataReplication);
	}

	public static bool IsConversion(this ReplicationOperation operation)
	{
		return operation == ReplicationOperation.Conversion;
	}

	public static bool IsDataOperation(this ReplicationOperation operation)
	{
		return operation is ReplicationOperation.DataComparison
						 or ReplicationOperation.ComparisonByRowVersion
						 or ReplicationOperation.DataReplication
						 or ReplicationOperation.ReplicationByRowVersion;
	}

	/// <summary>
	/// ReplicationByRowVersion is in both this group and IsDataOperation, while
	/// ComparisonByRowVersion is only in the data group.
	/// </summary>
	public static bool IsRowVersionOperation(this ReplicationOperation operation)
	{
		return operation is ReplicationOperation.RowVersionComparison
						 or ReplicationOperation.RowVersionReplication
						 or ReplicationOperation.ReplicationByRowVersion;
	}
}
