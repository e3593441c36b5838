/*
 * Defines syntax-tree nodes for the parser. Scalar flags are set through Get/Set pairs, and child
 * nodes are attached through properties that register this node as their parent. Each node visits
 * its children in a fixed order in AcceptChildren, then passes the visitor to its base class. Most
 * child lists are created lazily on first read, so a node with no items still exposes an empty
 * list. CreateViewStatement4 converts itself into an Omni CreateView. CreateTableStatement4
 * filters its mixed column and constraint items, scripts key constraints to text and builds key
 * descriptors, walking items in declaration order in every case.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.Omni.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Sybase;
using Util;
using Meta;
using Meta.Model;
using Meta.Seeder;

/// <summary>
/// View definition node that carries the replace and materialized flags alongside the view name,
/// optional column aliases and the defining query.
/// </summary>
sealed class CreateViewStatement4 : Parser.Teradata.Ast.Statement
{
    bool isReplace;

    bool isMaterialized;

    /// <summary>
    /// Stays null until Aliases is first read, which creates it.
    /// </summary>
    OwnedList<IdentifierNode> aliases;

    QualifiedNameExpression name;

    SubqueryExpression select;

    public CreateViewStatement4(TextRange textRange) : base(textRange) { }

    /// <summary>
    /// Converts the name, maps each alias in order to an Omni identifier, and wraps the built
    /// subquery in a Select that reuses the query's text range. Select must be set, because its
    /// TextRange is read directly. Reading Aliases creates the list if it was never filled, so a
    /// view without aliases yields an empty array.
    /// </summary>
    internal CreateView ToCreateView()
    {

        return new CreateView(TextRange)
        {
            Name = Name.ToOmniFullName(),

            Aliases = Aliases.Select(a => a.ToOmniIdentifier()).ToArray(),

            Select = new Select(Select.TextRange)
            {
                Subquery = Select.BuildSubquery(),
            },
        };
    }

    internal bool GetIsReplace()
    {
        return isReplace;
    }

    internal void SetIsReplace(bool isReplace)
    {
        this.isReplace = isReplace;
    }

    internal bool GetIsMaterialized()
    {
        return isMaterialized;
    }

    internal void SetIsMaterialized(bool isMaterialized)
    {
        this.isMaterialized = isMaterialized;
    }

    [Child]
    internal QualifiedNameExpression Name
    {
        get { return name; }
        // Assigning null only clears the field. A child attached earlier is left as it was,
        // because only the new value is passed to SetParentNode.
        set { name = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SubqueryExpression Select
    {
        get { return select; }
        set { select = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<IdentifierNode> Aliases => aliases ??= new OwnedList<IdentifierNode>(this);

    public override string NodeName => StringResolver.GetString(-322514901);
    /// <summary>
    /// Visits the name, then the query, then each non-null alias, and only then the base class
    /// children. Reordering these calls changes the order in which a visitor sees the nodes.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {

        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (Select != null)
        {
            visitor.Visit(Select);
        }

        // Always true, since the getter creates the list; an empty list simply visits nothing.
        if (Aliases != null)
        {
            foreach (var item in Aliases)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        base.AcceptChildren(ref visitor);

    }
}


/// <summary>
/// Statement node that holds a boolean flag and an ordered list of fully qualified names.
/// </summary>
sealed class ItemListStatement2 : Parser.TSQL.Base.Ast.Statement
{
    bool flag;

    OwnedList<FullyQualifiedNameNode> items;

    public ItemListStatement2(TextRange textRange) : base(textRange) { }

    internal bool GetFlag()
    {
        return flag;
    }

    internal void SetFlag(bool flag)
    {
        this.flag = flag;
    }


    [Child]
    internal OwnedList<FullyQualifiedNameNode> Items => items ??= new OwnedList<FullyQualifiedNameNode>(this);

    public override string NodeName => StringResolver.GetString(-322556154);
    /// <summary>
    /// Only the name list is walked; the flag is not a node and is never visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {

        if (Items != null)
        {
            foreach (var item in Items)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}



/// <summary>
/// Ties a table name to a list of constraint items held as SequenceOptions nodes.
/// </summary>
sealed class ConstraintListStatement : Parser.TSQL.Base.Ast.Statement
{
    OwnedList<SequenceOptions> constraints;

    FullyQualifiedNameNode table;

    public ConstraintListStatement(TextRange textRange) : base(textRange) { }

    [Child]
    internal FullyQualifiedNameNode Table
    {
        get { return table; }
        set { table = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<SequenceOptions> Constraints => constraints ??= new OwnedList<SequenceOptions>(this);

    public override string NodeName => StringResolver.GetString(-322533353);
    /// <summary>
    /// The table name is visited before its constraints, and null constraint slots are skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {

        if (Table != null)
        {
            visitor.Visit(Table);
        }

        if (Constraints != null)
        {
            foreach (var item in Constraints)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}


/// <summary>
/// Node that holds an ordered list of paired-children entries.
/// </summary>
sealed class EntryListStatement : TypedNodeBase
{
    OwnedList<PairedChildrenNode> entries;

    public EntryListStatement(TextRange textRange) : base(textRange) { }

    [Child]
    internal OwnedList<PairedChildrenNode> Entries => entries ??= new OwnedList<PairedChildrenNode>(this);

    public override string NodeName => StringResolver.GetString(-322537814);
    /// <summary>
    /// Walks the entries in list order and skips null slots before the base children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {

        if (Entries != null)
        {
            foreach (var item in Entries)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Expression node that wraps a single subquery.
/// </summary>
sealed class SelectWrapperStatement : TeradataExpressionBase
{
    SubqueryExpression query;

    public SelectWrapperStatement(TextRange textRange) : base(textRange) { }


    [Child]
    internal SubqueryExpression Query
    {
        get { return query; }
        set { query = value; value?.SetParentNode(this); }
    }

    public override string NodeName => StringResolver.GetString(-322514192);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {

        if (Query != null)
        {
            visitor.Visit(Query);
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// External table node: an option kind set through Get/Set, a quoted data-source literal, file
/// format and location names, and a list of reject clauses.
/// </summary>
sealed class ExternalTableStatement : AstNode
{
    ExternalTableOptionType option;

    /// <summary>
    /// Backs the Options property, a list of reject clauses that is separate from the option field
    /// above.
    /// </summary>
    OwnedList<RejectClause> options;

    QuotedStringLiteral dataSource;

    SimpleName fileFormat;

    SimpleName location;


    public ExternalTableStatement(TextRange textRange) : base(textRange) { }

    internal ExternalTableOptionType GetOption()
    {
        return option;
    }

    internal void SetOption(ExternalTableOptionType option)
    {
        this.option = option;
    }

    [Child]
    internal QuotedStringLiteral DataSource
    {
        get { return dataSource; }
        set { dataSource = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName FileFormat
    {
        get { return fileFormat; }
        set { fileFormat = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName Location
    {
        get { return location; }
        set { location = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<RejectClause> Options => options ??= new OwnedList<RejectClause>(this);

    public override string NodeName => StringResolver.GetString(-322558794);
    /// <summary>
    /// Visits the data source, file format and location, then each reject clause. The option value
    /// is not a node and is not visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {

        if (DataSource != null)
        {
            visitor.Visit(DataSource);
        }

        if (FileFormat != null)
        {
            visitor.Visit(FileFormat);
        }

        if (Location != null)
        {
            visitor.Visit(Location);
        }

        if (Options != null)
        {
            foreach (var item in Options)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}


/// <summary>
/// Column reference list whose owned list is created in the constructor and never replaced.
/// </summary>
sealed class ColumnRefList : AstNode
{
    /// <summary>
    /// Readonly and assigned in the constructor, so GetColumns never returns null and the check in
    /// AcceptChildren always passes.
    /// </summary>
    readonly OwnedList<SimpleName> columns;

    internal ColumnRefList(TextRange textRange) : base(textRange)
    {
        columns = new OwnedList<SimpleName>(this);
    }

    internal OwnedList<SimpleName> GetColumns()
    {
        return columns;
    }

    public override string NodeName => StringResolver.GetString(-322516581);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (GetColumns() != null)
        {
            foreach (var item in GetColumns())
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
