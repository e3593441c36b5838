/*
 * Mirrors a core Index as an immutable model that compares by value, and converts both ways
 * through implicit operators. The typed Equals drives == and !=, and Equals(object) reaches it
 * only after a type check. Columns and the table name pass through their own model conversions in
 * each direction.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Runtime.InteropServices;
using Meta;
using Meta.Model;
using Util.Extensions;
using Util.Json.Attributes;
using static Meta.Model.IndexSubType;
using Index = Meta.Model.Index;

namespace MetaAdapter.Base.Model;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public class IndexModel : IEquatable<IndexModel>
{
    public string Name { get; init; }

    public QualifiedNameModel TableName { get; init; }

    public IndexType Type { get; init; }

    [DefaultValue(None)]
    public IndexSubType SubType { get; init; } = None;

    public bool Ordered { get; init; }

    /// <summary>
    /// Starts empty so that Equals can read Length and run Except when no columns were set.
    /// </summary>
    public ImmutableArray<IndexColumnModel> Columns { get; init; } = ImmutableArray<IndexColumnModel>.Empty;

    public virtual bool Equals(IndexModel other)
    {
        if (other is null) return false;
        if (ReferenceEquals(this, other)) return true;

        return Name == other.Name &&
               Equals(TableName, other.TableName) &&
               Type == other.Type &&
               SubType == other.SubType &&
               Ordered == other.Ordered &&
               DebuggerDisplay == other.DebuggerDisplay &&
               Columns.Length == other.Columns.Length &&
               Columns.Except(other.Columns)
                      .ToArray().Length == 0;
    }

    public override bool Equals(object obj)
    {
        if (obj is null) return false;
        if (ReferenceEquals(this, obj)) return true;

        // The exact type check stops an instance of a derived class from equalling a base
        // IndexModel, even when every field matches.
        return GetType() == obj.GetType() && Equals((IndexModel)obj);
    }

    /// <summary>
    /// Combines only fields that Equals compares, leaving Columns out, so equal models still hash
    /// alike. The unchecked block lets the multiply by 397 wrap on overflow, even in a checked
    /// build.
    /// </summary>
    public override int GetHashCode()
    {
        unchecked
        {
            int hash = Name?.GetHashCode() ?? 0;
            hash = hash * 397 ^ (TableName?.GetHashCode() ?? 0);
            hash = hash * 397 ^ Type.GetHashCode();
            hash = hash * 397 ^ SubType.GetHashCode();
            hash = hash * 397 ^ Ordered.GetHashCode();
            hash = hash * 397 ^ (DebuggerDisplay?.GetHashCode() ?? 0);
            return hash;
        }
    }

    public static bool operator ==(IndexModel left, IndexModel right) => Equals(left, right);

    public static bool operator !=(IndexModel left, IndexModel right) => !Equals(left, right);

    private string DebuggerDisplay => $"{StringResolver.GetString(1332242167)}{StringResolver.GetString(1332326976)}{Name}{StringResolver.GetString(1332343630)}{Type}";

    [return: NotNullIfNotNull("model")]
    public static implicit operator Index(IndexModel model)
    {
        if (model is null) return null;

        Index index = new Index
        {
            Name = model.Name,
            TableName = (QualifiedName)model.TableName,
            Type = model.Type,
            SubType = model.SubType,
            Ordered = model.Ordered
        };
        // Columns are added after the Index exists, in array order, each one converted through the
        // column model cast.
        model.Columns.ForEach(column => index.AddColumn((IndexColumn)column));

        return index;
    }

    [return: NotNullIfNotNull("item")]
    public static implicit operator IndexModel(Index item)
    {
        if (item is null) return null;

        var columns = new List<IndexColumnModel>();
        // A null Columns list on the source gives an empty model array rather than a default one.
        if (item.Columns is not null)
        {
            ((ReadOnlySpan<IndexColumn>)item.Columns).ForEach(ic => columns.Add((IndexColumnModel)ic));
        }

        return new IndexModel
        {
            Name = item.Name,
            TableName = (QualifiedNameModel)item.TableName,
            Type = item.Type,
            SubType = item.SubType,
            Ordered = item.Ordered,
            Columns = ImmutableCollectionsMarshal.AsImmutableArray(columns.ToArray())
        };
    }
}
