/*
 * Wraps one mutable progress stage in a reference object with value equality: two holders are
 * equal when their stages are equal. Clone makes a separate holder with the same stage, and
 * ToString prints the stage in a record-style format.
 */
using System;
using System.Text;

public sealed class StageHolder : IEquatable<StageHolder>
{
    private ReplicationEngine.ProgressStage stage;

    public StageHolder(ReplicationEngine.ProgressStage initialValue) =>
        (stage) = initialValue;

    private StageHolder(StageHolder original) =>
        stage = original.stage;

    /// <summary>
    /// Always assigns the current stage to the out parameter; there is no failure result.
    /// </summary>
    public void TryGetStage(out ReplicationEngine.ProgressStage initialValue) =>
        (initialValue) = this.GetStage();
    private Type GetEqualityType() => typeof(StageHolder);

    public ReplicationEngine.ProgressStage GetStage()
    {
        return this.stage;
    }

    public void SetStage(ReplicationEngine.ProgressStage value)
    {
        stage = value;
    }

    public override string ToString()
    {
        // For a stage X the output is "StageHolder { ProgressStage = X }". It is built from the
        // heading, " { ", the member text, a space and the closing brace.
        var vb = new StringBuilder(nameof(StageHolder));
        vb.Append($" {{ ");
        if (PrintMembers(vb))
        {
            vb.Append(' ');
        }
        vb.Append('}');
        return vb.ToString();
    }

    private bool PrintMembers(StringBuilder builder)
    {
        global::System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append("ProgressStage = ");
        builder.Append(this.GetStage().ToString());
        return true;
    }

    public static bool operator !=(StageHolder? left, StageHolder? right) => !(left == right);

    public static bool operator ==(StageHolder? left, StageHolder? right) => ReferenceEquals(left, right) || (left is not null && left.Equals(right));

    /// <summary>
    /// The type's hash times a fixed constant, plus the stage's hash, wrapping on overflow. Because
    /// SetStage changes this value, a holder should not be mutated while it serves as a hashed key.
    /// </summary>
    public override int GetHashCode()
    {
        unchecked
        {
            int num = global::System.Collections.Generic.EqualityComparer<Type>.Default.GetHashCode(this.GetEqualityType()) * -1521134295 +
                    global::System.Collections.Generic.EqualityComparer<ReplicationEngine.ProgressStage>.Default.GetHashCode(stage);
            return num;
        }
    }

    public override bool Equals(object? obj) => Equals(obj as StageHolder);

    public bool Equals(StageHolder? other) => object.ReferenceEquals(this, other) || (other is not null && this.GetEqualityType() == other.GetEqualityType() && global::System.Collections.Generic.EqualityComparer<ReplicationEngine.ProgressStage>.Default.Equals(stage, other.stage));

    public StageHolder Clone() => new StageHolder(this);
}
