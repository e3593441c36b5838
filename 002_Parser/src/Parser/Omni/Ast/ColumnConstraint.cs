/*
 * Describes one column-level constraint. Type selects among check, references, default, key and
 * similar forms; the matching fields are filled and the rest are left null or at their defaults.
 * Key forms carry clustering, index options, a file group and column lists, while the
 * deferrability and initially settings apply to the whole constraint. The class is not sealed, so
 * other node types may extend it.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast;

public class ColumnConstraint(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public Expression? CheckExpression { get; set {field = value; value?.SetParentNode(this); } }

    [Child]
    public ColumnReferencesClause? References { get; set {field = value; value?.SetParentNode(this); } }

    [Child]
    public Identifier? Name { get; init {field = value; value?.SetParentNode(this); } }

    public ColumnConstraintType Type { get; init; }

    public bool NotNull { get; init; }

    [Child]
    public IndexOption[]? IndexOptions { get; init {field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this); } }

    public KeyClusteredType KeyClustered { get; init; }

    /// <summary>
    /// Starts as an empty array, so the visitor's loop runs zero times unless columns are assigned.
    /// It may also be set to null, which the null check in AcceptChildren covers.
    /// </summary>
    public DescendableExpression[]? Columns { get; set; } = [];

    [Child]
    public Identifier? FileGroup { get; init {field = value; value?.SetParentNode(this); } }

    public Initially InitiallyType { get; init; }

    public bool Initially { get; init; }

    public DeferrabilityType Deferrability { get; init; }

    [Child]
    public Expression? Default { get; init {field = value; value?.SetParentNode(this); } }

    public SequenceDefinition? Sequence { get; init; }

    public bool NoInherit { get; init; }

    [Child]
    public IndexParameters? Unique { get; init {field = value; value?.SetParentNode(this); } }

    [Child]
    public IndexParameters? PrimaryKey { get; init {field = value; value?.SetParentNode(this); } }

    /// <summary>
    /// With Name null, the interpolation gives "Type: Check, Name: ", and TrimEnd drops the
    /// trailing space to give "Type: Check, Name:".
    /// </summary>
    public override string ToString()
    {
        return $"Type: {Type}, Name: {Name}".TrimEnd();
    }

    /// <summary>
    /// True only for a Check constraint whose expression is an IsJsonCondition. A Check with a null
    /// or different expression, or any other Type, returns false.
    /// </summary>
    public bool IsCheckIsJson()
    {
        return Type is ColumnConstraintType.Check && CheckExpression is IsJsonCondition;
    }

    public override string NodeName => "ColumnConstraint";

    /// <summary>
    /// Single children are visited first, then the IndexOptions and Columns arrays, whose null
    /// entries are skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (CheckExpression is not null)
            visitor.Visit(CheckExpression);
        if (References is not null)
            visitor.Visit(References);
        if (Name is not null)
            visitor.Visit(Name);
        if (FileGroup is not null)
            visitor.Visit(FileGroup);
        if (Default is not null)
            visitor.Visit(Default);
        if (Unique is not null)
            visitor.Visit(Unique);
        if (PrimaryKey is not null)
            visitor.Visit(PrimaryKey);
        if (IndexOptions is not null)
        {
            foreach (var c in IndexOptions)
                if (c is not null)
                    visitor.Visit(c);
        }

        if (Columns is not null)
        {
            foreach (var c in Columns)
                if (c is not null)
                    visitor.Visit(c);
        }

        base.AcceptChildren(ref visitor);
    }
}
