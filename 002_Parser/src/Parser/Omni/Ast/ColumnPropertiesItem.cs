/*
 * Represents one column-properties subclause whose kind is given by Type. It has one slot per
 * kind: object, XML, varray, LOB storage and nested table, plus a list of LOB partition storage
 * entries. All slots are optional and are linked to this item when set.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ColumnPropertiesItem(TextRange textRange) : Subclause(textRange)
{
    public ColumnPropertiesItemType Type { get; init; }

    [Child]
    public ObjectTypeColumnProperties? ObjectProperties { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public XmlTypeColumnProperties? XmlProperties { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public VarrayColProperties? Varray { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public LobStorageClause? Lob { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public NestedTableColProperties? NestedTable { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public LobPartitionStorage[]? LobPartitionStorageItems { get; init {field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this); } }

    public override string NodeName => "ColumnPropertiesItem";

    /// <summary>
    /// The single slots are visited first in declaration order, then each non-null LOB partition
    /// storage entry. An item whose slots are all null is reached only through the base walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ObjectProperties is not null)
            visitor.Visit(ObjectProperties);
        if (XmlProperties is not null)
            visitor.Visit(XmlProperties);
        if (Varray is not null)
            visitor.Visit(Varray);
        if (Lob is not null)
            visitor.Visit(Lob);
        if (NestedTable is not null)
            visitor.Visit(NestedTable);
        if (LobPartitionStorageItems is not null)
        {
            foreach (var c in LobPartitionStorageItems)
                if (c is not null)
                    visitor.Visit(c);
        }

        base.AcceptChildren(ref visitor);
    }
}
