/*
 * Wraps one progress stage in a mutable holder with value equality, a copy for Clone and a text
 * form. Two holders are equal only when both are exactly this type and hold equal stages.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;
using ReplicationEngine;

public sealed class ProgressStageHolder : IEquatable<ProgressStageHolder>
{
	private ProgressStage stage;
	public ProgressStageHolder (ReplicationEngine.@ProgressStage stage)
	{
		this.stage = stage;
	}

	/// <summary>
	/// This copy constructor is used by Clone and copies only the stage.
	/// </summary>
	protected ProgressStageHolder (ProgressStageHolder original)
	{
		stage = original.stage;
	}

	protected Type EqualityType ()
	{
		return typeof (ProgressStageHolder);
	}

	public ReplicationEngine.@ProgressStage GetStage ()
	{
		return stage;
	}

	public void SetStage (ReplicationEngine.@ProgressStage value)
	{
		stage = value;
	}

	/// <summary>
	/// AppendMembers always returns true, so a space always comes before the closing brace.
	/// </summary>
	public override String ToString ()
	{
		StringBuilder builder = new StringBuilder (ResourceStrings.GetString (-1948843771));

		builder.Append (ResourceStrings.GetString (-1948799053));
		if (AppendMembers (builder))
			builder.Append (' ');

		builder.Append ('}');
		return builder.ToString ();
	}


	protected Boolean AppendMembers (StringBuilder builder)
	{
		// Throws when the stack is nearly exhausted instead of letting it overflow.
		RuntimeHelpers.EnsureSufficientExecutionStack ();
		builder.Append (ResourceStrings.GetString (-1948781173));
		builder.Append (GetStage ().ToString ());
		return true;
	}


	public static Boolean operator != (ProgressStageHolder left, ProgressStageHolder right)
	{
		return !(left == right);
	}


	public static Boolean operator == (ProgressStageHolder left, ProgressStageHolder right)
	{
		return ReferenceEquals (left, right) || (left is not null && left.Equals (right));
	}


	public override Int32 GetHashCode ()
	{
		// Mixes the type's hash with the stage's hash, so the hash agrees with Equals. SetStage
		// changes the hash too, so a holder used as a dictionary key must not have its stage
		// changed.
		return EqualityComparer <Type>.Default.GetHashCode (EqualityType ()) * -1521134295 + EqualityComparer <ReplicationEngine.ProgressStage>.Default.GetHashCode (stage);
	}


	public override Boolean Equals (Object other)
	{
		return this.Equals (other as ProgressStageHolder);
	}


	public Boolean Equals (ProgressStageHolder other)
	{
		return ReferenceEquals (this, other) || (other is not null && EqualityType () == other.EqualityType () && EqualityComparer <ReplicationEngine.ProgressStage>.Default.Equals (stage, other.stage));
	}


	public ProgressStageHolder Clone ()
	{
		return new ProgressStageHolder (this);
	}


	/// <summary>
	/// Gives the same value as GetStage, returned through an out parameter.
	/// </summary>
	public void ReadStage (out ReplicationEngine.@ProgressStage value)
	{
		value = GetStage ();
	}

}
