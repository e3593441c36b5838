/*
 * Holds a mutable stage, result and elapsed time with record-style value semantics: equality and
 * hashing compare an exact-type contract plus all three fields, Clone copies the fields into a new
 * instance, and Deconstruct exposes them as a tuple. ToString wraps the members written by
 * PrintMembers between fixed opening text and a closing brace.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;
using ReplicationEngine;
using Util;

/// <summary>
/// Progress of a run: its stage, its result and the time it took.
/// </summary>
public sealed class ProgressReport : IEquatable<ProgressReport>
{
    private ProgressStage stage;
    private ResultTuple result;
    private TimeSpan elapsed;

    public ProgressReport(ProgressStage stage, ResultTuple result, TimeSpan elapsed)
    {
        this.stage = stage;
        this.result = result;
        this.elapsed = elapsed;
    }

    private ProgressReport(ProgressReport original)
    {
        stage = original.stage;
        result = original.result;
        elapsed = original.elapsed;
    }

    /// <summary>
    /// Always the exact type; because the class is sealed, every non-null pair passes this check.
    /// </summary>
    private Type EqualityContract()
    {
        return typeof(ProgressReport);
    }

    public ProgressStage GetStage()
    {
        return stage;
    }

    public void SetStage(ProgressStage value)
    {
        stage = value;
    }

    public ResultTuple GetResult()
    {
        return result;
    }

    public void SetResult(ResultTuple value)
    {
        result = value;
    }

    public TimeSpan GetElapsed()
    {
        return elapsed;
    }

    public void SetElapsed(TimeSpan value)
    {
        elapsed = value;
    }

    public override string ToString()
    {
        var builder = new StringBuilder(ResourceStrings.GetString(-1948781086));
        builder.Append(ResourceStrings.GetString(-1948799053));
        // PrintMembers always returns true, so a space always precedes the closing brace.
        if (PrintMembers(builder))
        {
            builder.Append(' ');
        }
        builder.Append('}');
        return builder.ToString();
    }

    private bool PrintMembers(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException instead of overflowing the stack if
        // formatting a member recurses too deeply.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(ResourceStrings.GetString(-1948781173));
        builder.Append(GetStage().ToString());
        builder.Append(ResourceStrings.GetString(-1948781126));
        builder.Append((object)GetResult());
        builder.Append(ResourceStrings.GetString(-1948782329));
        builder.Append(GetElapsed().ToString());
        return true;
    }

    public static bool operator !=(ProgressReport left, ProgressReport right)
    {
        return !(left == right);
    }

    public static bool operator ==(ProgressReport left, ProgressReport right)
    {
        // Two nulls are equal; a null on the left against an instance is unequal without calling
        // Equals.
        return ReferenceEquals(left, right) || (left is not null && left.Equals(right));
    }

    public override int GetHashCode()
    {
        // Combines each field's hash as hash * -1521134295 + fieldHash; because the setters change
        // the fields, the hash changes too, so an instance must not be mutated while it is a key
        // in a hashed collection.
        var hash = EqualityComparer<Type>.Default.GetHashCode(EqualityContract());
        hash = hash * -1521134295 + EqualityComparer<ProgressStage>.Default.GetHashCode(stage);
        hash = hash * -1521134295 + EqualityComparer<ResultTuple>.Default.GetHashCode(result);
        hash = hash * -1521134295 + EqualityComparer<TimeSpan>.Default.GetHashCode(elapsed);
        return hash;
    }

    public override bool Equals(object obj)
    {
        // Any object that is not a ProgressReport becomes null and compares unequal.
        return Equals(obj as ProgressReport);
    }

    public bool Equals(ProgressReport other)
    {
        if (ReferenceEquals(this, other))
            return true;

        return other is not null
            && EqualityContract() == other.EqualityContract()
            && EqualityComparer<ProgressStage>.Default.Equals(stage, other.stage)
            && EqualityComparer<ResultTuple>.Default.Equals(result, other.result)
            && EqualityComparer<TimeSpan>.Default.Equals(elapsed, other.elapsed);
    }

    public ProgressReport Clone()
    {
        // Later setter calls on either instance leave the other instance's fields unchanged.
        return new ProgressReport(this);
    }

    public void Deconstruct(out ProgressStage stage, out ResultTuple result, out TimeSpan elapsed)
    {
        stage = GetStage();
        result = GetResult();
        elapsed = GetElapsed();
    }
}
