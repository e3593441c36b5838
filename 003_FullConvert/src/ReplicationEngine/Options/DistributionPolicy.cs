/*
 * Table distribution policies; RoundRobin serializes as Round_Robin, with an underscore unlike its
 * member name.
 */
using System.ComponentModel;
using System.Runtime.Serialization;

namespace ReplicationEngine.Options
{
	public enum DistributionPolicy
	{
		[EnumMember(Value="Default")]
		[Description("Default")]
		Default = 0,
		[EnumMember(Value="Hash")]
		[Description("Hash")]
		Hash = 1,
		[EnumMember(Value="Round_Robin")]
		[Description("Round Robin")]
		RoundRobin = 2,
		[EnumMember(Value="Replicate")]
		[Description("Replicate")]
		Replicate = 3
	}
}
