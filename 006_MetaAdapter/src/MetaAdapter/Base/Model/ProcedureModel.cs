/*
 * Carries a stored procedure's qualified name, dates and definition as a record, and converts to
 * and from the core Procedure. The name passes through the qualified name conversion in each
 * direction.
 */
using System;
using System.Collections.Immutable;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using Meta;
using Meta.Model;
using Util.Extensions;
using Util.Json.Attributes;

namespace MetaAdapter.Base.Model;

[DebuggerDisplay("{DebuggerDisplay,nq}")]
public record ProcedureModel
{
    public QualifiedNameModel Name { get; init; }

    public DateTime CreateDate { get; init; }

    public DateTime ModifyDate { get; init; }

    /// <summary>
    /// Unlike the init-only members, this one can change after creation. The record's generated
    /// equality and hash include it, so editing it changes how the model compares.
    /// </summary>
    public string Definition { get; set; }

    [return: NotNullIfNotNull("item")]
    public static implicit operator ProcedureModel(Procedure item)
    {
        if (item is null) return null;

        return new ProcedureModel
        {
            Name = (QualifiedNameModel)item.Name,
            CreateDate = item.CreateDate,
            ModifyDate = item.ModifyDate,
            Definition = item.Definition
        };
    }

    [return: NotNullIfNotNull("item")]
    public static implicit operator Procedure(ProcedureModel item)
    {
        if (item == null) return null;

        // The converted name goes to the Procedure constructor, and the other values are set by
        // the initializer.
        return new Procedure((QualifiedName)item.Name)
        {
            CreateDate = item.CreateDate,
            ModifyDate = item.ModifyDate,
            Definition = item.Definition
        };
    }

    private string DebuggerDisplay => $"{StringResolver.GetString(1332242099)}{StringResolver.GetString(1332326976)}{Name.DatabaseAlias}{StringResolver.GetString(1332343630)}{Name}";
}
