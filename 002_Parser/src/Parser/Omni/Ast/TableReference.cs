/*
 * Represents one table source entry, which can be a named table with an alias, a join, a
 * parenthesized reference, a derived table, a values list or one of several table-producing
 * constructs. Type and JoinType record which form was parsed. The child properties hold its parts,
 * and each init setter makes this node their parent. GetContextInfos reads Type to collect
 * ContextInfo values, recursing through joins and parenthesized references and returning the
 * name's info for a named table. AcceptChildren walks whichever children are set.
 */
using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


/// <summary>
/// Unlike most nodes in this set, this class is not sealed, so other node types may derive from it.
/// </summary>
public class TableReference : AstNode
{
    /// <summary>
    /// Both enums are readonly and set only through init. They are plain data, not children, and
    /// are never visited.
    /// </summary>
    private readonly TableReferenceType type;
    private readonly TableJoinType joinType;
    private ValuesClause? tableValues;
    private TableNameAlias? nameAlias;
    private JoinedTable? joinedTable;
    private DerivedTable? derivedTable;
    /// <summary>
    /// Parenthesized is itself a TableReference, so nested parentheses form a chain of these nodes.
    /// GetContextInfos follows that chain down one level per call.
    /// </summary>
    private TableReference? parenthesized;
    private JsonTable? jsonTable;
    private VariableTableSource? variableTableSource;
    private OpenXmlClause? openXmlClause;
    private PivotedTable? pivot;
    private UnpivotedTable? unpivot;
    private FullTextSearchTableReference? fullTextSearchtable;
    private FunctionTableReference? function;
    private TableCollectionExpression? tableCollection;
    private XmlTable? xmlTable;
    private Identifier? alias;

    public TableReference(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public ValuesClause? TableValues { get => tableValues;
        init
        {
            this.tableValues = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public TableNameAlias? NameAlias { get => nameAlias;
        init
        {
            this.nameAlias = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public JoinedTable? JoinedTable { get => joinedTable;
        init
        {
            this.joinedTable = value;
            value?.SetParentNode(this);
        }
    }

    public TableReferenceType Type { get => type;
        init
        {
            this.type = value;
        }
    }

    [Child]
    public DerivedTable? DerivedTable { get => derivedTable;
        set
        {
            this.derivedTable = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public TableReference? Parenthesized { get => parenthesized;
        init
        {
            this.parenthesized = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public JsonTable? JsonTable { get => jsonTable;
        init
        {
            this.jsonTable = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The property names Variable, OpenXml and FullTextSearchTable differ from their backing field
    /// names. Searches for one name will not find the other.
    /// </summary>
    [Child]
    public VariableTableSource? Variable { get => variableTableSource;
        init
        {
            this.variableTableSource = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public OpenXmlClause? OpenXml { get => openXmlClause;
        init
        {
            this.openXmlClause = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public PivotedTable? Pivot { get => pivot;
        init
        {
            this.pivot = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public UnpivotedTable? Unpivot { get => unpivot;
        init
        {
            this.unpivot = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public FullTextSearchTableReference? FullTextSearchTable { get => fullTextSearchtable;
        init
        {
            this.fullTextSearchtable = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public FunctionTableReference? Function { get => function;
        init
        {
            this.function = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public TableCollectionExpression? TableCollection { get => tableCollection;
        init
        {
            this.tableCollection = value;
            value?.SetParentNode(this);
        }
    }

    public TableJoinType JoinType { get => joinType;
        init
        {
            this.joinType = value;
        }
    }

    [Child]
    public XmlTable? XmlTable { get => xmlTable;
        init
        {
            this.xmlTable = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier? Alias { get => alias;
        init
        {
            this.alias = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Chooses the branch by Type alone and relies on the matching child being set. Because of the
    /// null-forgiving operators, a reference with Type JoinedTable but a null JoinedTable throws
    /// NullReferenceException at the call instead of returning an empty sequence.
    /// </summary>
    internal IEnumerable<ContextInfo> GetContextInfos()
    {
        switch (this.Type)
        {
            case TableReferenceType.JoinedTable:
                return JoinedTable!.GetContextInfos();
            case TableReferenceType.Parenthesized:
                return Parenthesized!.GetContextInfos();
            // A named table yields exactly one item, the Info of its alias's Name, wrapped in a
            // SingleItemList. For example, a Parenthesized reference around a TableNameAlias
            // reference delegates one level and returns that same single item.
            case TableReferenceType.TableNameAlias:
                return new SingleItemList<ContextInfo>(NameAlias!.Name.Info);
            // Any other Type value has no handling here and throws ArgumentOutOfRangeException
            // carrying the property name and the offending value.
            default:
                throw new ArgumentOutOfRangeException(nameof(this.Type), this.Type, null);
        }
    }

    public override string NodeName => "TableReference";

    /// <summary>
    /// Walks children in declaration order, with Alias visited last, after every source form.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.TableValues != null)
        {
            visitor.Visit(this.TableValues);
        }
        if (this.NameAlias != null)
        {
            visitor.Visit(this.NameAlias);
        }
        if (this.JoinedTable != null)
        {
            visitor.Visit(this.JoinedTable);
        }
        if (this.DerivedTable != null)
        {
            visitor.Visit(this.DerivedTable);
        }
        if (this.Parenthesized != null)
        {
            visitor.Visit(this.Parenthesized);
        }
        if (this.JsonTable != null)
        {
            visitor.Visit(this.JsonTable);
        }
        if (this.Variable != null)
        {
            visitor.Visit(this.Variable);
        }
        if (this.OpenXml != null)
        {
            visitor.Visit(this.OpenXml);
        }
        if (this.Pivot != null)
        {
            visitor.Visit(this.Pivot);
        }
        if (this.Unpivot != null)
        {
            visitor.Visit(this.Unpivot);
        }
        if (this.FullTextSearchTable != null)
        {
            visitor.Visit(this.FullTextSearchTable);
        }
        if (this.Function != null)
        {
            visitor.Visit(this.Function);
        }
        if (this.TableCollection != null)
        {
            visitor.Visit(this.TableCollection);
        }
        if (this.XmlTable != null)
        {
            visitor.Visit(this.XmlTable);
        }
        if (this.Alias != null)
        {
            visitor.Visit(this.Alias);
        }
        base.AcceptChildren(ref visitor);
    }
}
