/*
 * Represents a contains call: a column list, an optional property identifier and property name, a
 * language, a search condition and a parameter-type value. Each init setter links its non-null
 * child to this node. AcceptChildren visits the single children first and the columns last,
 * whatever order they were set in.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ContainsFunction : BaseFunctionExpression {
    private readonly ContainsFunctionParameterType akkd;
    /// <summary>
    /// The field starts as an empty array, so Columns is non-null unless an initializer sets it to
    /// null; the visit loop still checks for null.
    /// </summary>
    private FullName[] akke = Array.Empty<FullName>();
    private Identifier akkf;
    private StringLiteral akkg;
    private Expression akkh;
    private Expression akki;

    public ContainsFunction(TextRange textRange) : base(textRange) { }

    /// <summary>
    /// A plain value, not a child, so it is never visited.
    /// </summary>
    public ContainsFunctionParameterType ParameterType {
        get => akkd;
        init => akkd = value;
    }

    [Child]
    public Identifier Property {
        get => akkf;
        init {
            akkf = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public StringLiteral PropertyName {
        get => akkg;
        init {
            akkg = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression Language {
        get => akkh;
        init {
            akkh = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression SearchCondition {
        get => akki;
        init {
            akki = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public FullName[] Columns {
        get => akke;
        init {
            akke = value;
            if (value != null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    public override string NodeName => "ContainsFunction";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Property != null) visitor.Visit(Property);
        if (PropertyName != null) visitor.Visit(PropertyName);
        if (Language != null) visitor.Visit(Language);
        if (SearchCondition != null) visitor.Visit(SearchCondition);
        if (Columns != null)
            foreach (var child in Columns)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
