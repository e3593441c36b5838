/*
 * 003's base of the message records (DerivedRecord for a stage error, ValueRecord for a warning):
 * an AlertMessage with the stage it was raised in and the stacked details of its exception, copied
 * by Clone and compared by value like a record. It is not 004's RecordBase, which carries row
 * limits and a timeout.
 */
#nullable disable

using System;
using System.Collections.Generic;
using System.Text;

public abstract class RecordBase : AlertMessage, IEquatable<RecordBase>
{
    private int stageId;
    private string details;

    protected RecordBase()
    {
    }

    protected RecordBase(RecordBase original)
    {
        Message = original.Message;
        SetSourceName(original.GetSourceName());
        SetTrace(original.GetTrace());
        SetTableIndex(original.GetTableIndex());
        SetWorkItemId(original.GetWorkItemId());
        SetRunNumber(original.GetRunNumber());
        stageId = original.stageId;
        details = original.details;
    }

    /// <summary>Feeds Equals and GetHashCode, so records of two classes never match.</summary>
    protected virtual Type RecordType => typeof(RecordBase);

    public int GetStageId() => stageId;

    public void SetStageId(int value) => stageId = value;

    public string GetDetails() => details;

    public void SetDetails(string value) => details = value;

    public abstract RecordBase Clone();

    protected virtual bool AppendFields(StringBuilder builder)
    {
        builder.Append(nameof(Message)).Append(" = ").Append(Message);
        builder.Append(", Stage = ").Append(stageId);
        return true;
    }

    public override string ToString()
    {
        var builder = new StringBuilder(GetType().Name).Append(" { ");
        if (AppendFields(builder))
        {
            builder.Append(' ');
        }
        return builder.Append('}').ToString();
    }

    public override int GetHashCode() => HashCode.Combine(RecordType, Message, GetSourceName(), GetTableIndex(), GetWorkItemId(), stageId, details);

    public override bool Equals(object obj) => Equals(obj as RecordBase);

    public virtual bool Equals(RecordBase other) =>
        ReferenceEquals(this, other) || (other is not null && RecordType == other.RecordType && Message == other.Message
            && GetSourceName() == other.GetSourceName() && GetTableIndex() == other.GetTableIndex() && GetWorkItemId() == other.GetWorkItemId()
            && stageId == other.stageId && details == other.details);

    public static bool operator ==(RecordBase left, RecordBase right) => ReferenceEquals(left, right) || (left is not null && left.Equals(right));

    public static bool operator !=(RecordBase left, RecordBase right) => !(left == right);
}
