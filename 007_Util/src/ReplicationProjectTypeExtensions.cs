using Util;



namespace Util;



/// <summary>Provides extension methods for <see cref="T:Util.ReplicationProjectType"/> values to determine their conversion or replication characteristics.</summary>
/// <remarks>This class includes helper methods to check whether a given <see cref="T:Util.ReplicationProjectType"/> value represents a conversion or a replication operation. It is useful for categorizing
/// project types in scenarios where conversion or replication logic needs to be distinguished.</remarks>
/// <example><code>
/// //usage
/// using Util;
/// 
/// void ReplicationProject.DoReplication();
/// {
///   if (ProjectType.HasConversion())
///     DoConversion();
///   
///   if (ProjectType.HasReplication())
///     DoReplication();
/// }
/// </code></example>
public static class ReplicationProjectTypeExtensions
{
  /// <summary>Determines whether the specified ReplicationProjectType represents a conversion operation.</summary>
  /// <param name="item">The ReplicationProjectType to evaluate for conversion operation.</param>
  /// <returns>true if the specified ReplicationProjectType is a conversion operation; otherwise, false.</returns>
  public static bool HasConversion(this ReplicationProjectType item) => item == ReplicationProjectType.Conversion;

  /// <summary>Determines whether a replication operation can be performed on the specified project type.</summary>
  /// <param name="item">The replication project type to evaluate.</param>
  /// <returns>true if the specified project type is either <see cref="F:Util.ReplicationProjectType.Replication" /> or <see cref="F:Util.ReplicationProjectType.ReplicationByRowVersion" />; otherwise, false.</returns>
  public static bool HasReplication(this ReplicationProjectType item) => item == ReplicationProjectType.Replication || item == ReplicationProjectType.ReplicationByRowVersion;
}
