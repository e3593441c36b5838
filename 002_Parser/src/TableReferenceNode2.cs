/*
 * Represents one FROM-clause table reference and converts it into the shared cross-dialect
 * TableReference form. The node may hold several possible sources: a table name, a derived
 * subquery, a function table or a parenthesized item. It may also hold an alias, column aliases,
 * arguments, expressions and hints, and each of these is reparented to this node when set.
 * BuildTableReference checks the sources in a fixed priority order to pick the output shape.
 * AcceptChildren walks the same children for visitors and then hands off to the base node.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

#nullable enable
internal sealed class TableReferenceNode2 : AstNode
{
    /// <summary>
    /// Set through SetUnsupported. When true, BuildTableReference throws before it looks at any
    /// child.
    /// </summary>
    private bool unsupported;
    /// <summary>
    /// The list fields stay null until their property is first read, because each getter creates
    /// its list on demand with this node passed as owner.
    /// </summary>
    private OwnedList<Expression> arguments;
    private OwnedList<IdentifierNode> columnAliases;
    private OwnedList<Expression> expressions;
    private OwnedList<HintNode> hints;
    private QualifiedNameExpression tableName;
    private SubqueryExpression derivedTable;
    private IdentifierNode alias;
    private Expression? functionTable;
    private FromItem parenthesizedTable;
    public TableReferenceNode2(TextRange a) : base(a)
    {
    }
    /// <summary>
    /// Picks the result by priority: table name first, then derived table, then parenthesized item,
    /// so a node with more than one of these set converts only the first one found. The unsupported
    /// flag, a function table or any hint stops conversion with NotImplementedException, and so
    /// does a node with no source at all. Arguments and Expressions take no part in the result.
    /// </summary>
    internal global::Parser.Omni.Ast.TableReference BuildTableReference()
    {
        // Reading Hints here creates an empty list if none exists yet, so Count is 0 rather than a
        // null dereference.
        if (IsUnsupported() || this.FunctionTable != null || this.Hints.Count > 0)
            throw new NotImplementedException(StringResolver.GetString(-322623204));
        if (TableName != null)
        {
            // The TableNameAlias shape built below is given only a name and an alias, so column
            // aliases on a named table are rejected instead of being dropped.
            if (this.ColumnAliases.Count > 0)
                throw new NotImplementedException(StringResolver.GetString(-322623153));
            return new global::Parser.Omni.Ast.TableReference(this.TextRange)
            {
                Type = global::Parser.Omni.TableReferenceType.TableNameAlias,
                NameAlias = new global::Parser.Omni.Ast.TableNameAlias(this.TextRange)
                {
                    // The null-conditional call leaves Alias null when no alias node was set.
                    Name = TableName.ToOmniFullName(),
                    Alias = this.Alias?.ToOmniIdentifier()
                }
            };
        }
        if (this.DerivedTable != null)
        {
            global::Parser.Omni.Ast.TableReference reference = new global::Parser.Omni.Ast.TableReference(this.TextRange)
            {
                Type = global::Parser.Omni.TableReferenceType.DerivedTable
            };
            global::Parser.Omni.Ast.DerivedTable derivedTableReference = new global::Parser.Omni.Ast.DerivedTable(this.TextRange)
            {
                Type = global::Parser.Omni.DerivedTableType.Subquery,
                Subquery = this.DerivedTable.BuildSubquery()
            };
            // An Alias object is built only when there is a table alias or at least one column
            // alias. Example: subquery AS t(a, b) gives Identifier t and Columns [a, b]. A
            // subquery with only (a, b) gives a null Identifier and two columns. With neither, the
            // derived table's Alias stays null.
            global::Parser.Omni.Ast.Alias? tableAlias;
            if (this.Alias != null || this.ColumnAliases.Count > 0)
                tableAlias = new global::Parser.Omni.Ast.Alias(this.TextRange)
                {
                    Identifier = this.Alias?.ToOmniIdentifier(),
                    Columns = (from column in this.ColumnAliases
                    select column.ToOmniIdentifier()).ToArray<global::Parser.Omni.Ast.Identifier>()
                };
            else
                tableAlias = null;
            derivedTableReference.Alias = tableAlias;
            reference.DerivedTable = derivedTableReference;
            return reference;
        }
        // The parenthesized item is converted by its own BuildTableReference, so whether that
        // succeeds is decided there.
        if (this.ParenthesizedTable != null)
            return new global::Parser.Omni.Ast.TableReference(this.TextRange)
            {
                Type = global::Parser.Omni.TableReferenceType.Parenthesized,
                Parenthesized = this.ParenthesizedTable.BuildTableReference()
            };
        // Reached only when none of the three convertible sources is set.
        throw new NotImplementedException(StringResolver.GetString(-322623344));
    }
    internal bool IsUnsupported()
    {
        return this.unsupported;
    }
    internal void SetUnsupported(bool a)
    {
        this.unsupported = a;
    }
    /// <summary>
    /// Each child setter stores the value first and, when it is non-null, makes this node its
    /// parent. Assigning null clears the slot and does not touch the previous child's parent link.
    /// </summary>
    [Child]
    internal QualifiedNameExpression TableName
    {
        set
        {
            this.tableName = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.tableName;
        }
    }
    [Child]
    internal SubqueryExpression DerivedTable
    {
        set
        {
            this.derivedTable = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.derivedTable;
        }
    }
    [Child]
    internal IdentifierNode Alias
    {
        set
        {
            this.alias = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.alias;
        }
    }
    [Child]
    internal Expression? FunctionTable
    {
        set
        {
            this.functionTable = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.functionTable;
        }
    }
    [Child]
    internal FromItem ParenthesizedTable
    {
        set
        {
            this.parenthesizedTable = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.parenthesizedTable;
        }
    }
    [Child]
    internal OwnedList<Expression> Arguments
    {
        get
        {
            return this.arguments ?? (this.arguments = new OwnedList<Expression>(this));
        }
    }
    [Child]
    internal OwnedList<IdentifierNode> ColumnAliases
    {
        get
        {
            return this.columnAliases ?? (this.columnAliases = new OwnedList<IdentifierNode>(this));
        }
    }
    [Child]
    internal OwnedList<Expression> Expressions
    {
        get
        {
            return this.expressions ?? (this.expressions = new OwnedList<Expression>(this));
        }
    }
    [Child]
    internal OwnedList<HintNode> Hints
    {
        get
        {
            return this.hints ?? (this.hints = new OwnedList<HintNode>(this));
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322623326);
        }
    }
    /// <summary>
    /// Visits the single children in a fixed order (table name, derived table, alias, function
    /// table, parenthesized item), then each list in turn skipping null entries, and finally the
    /// base class's children. Reading a list property allocates it if it is missing, so the list
    /// null checks always pass.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.TableName != null)
        {
            a.Visit(this.TableName);
        }
        if (this.DerivedTable != null)
        {
            a.Visit(this.DerivedTable);
        }
        if (this.Alias != null)
        {
            a.Visit(this.Alias);
        }
        if (this.FunctionTable != null)
        {
            a.Visit(this.FunctionTable);
        }
        if (this.ParenthesizedTable != null)
        {
            a.Visit(this.ParenthesizedTable);
        }
        if (this.Arguments != null)
        {
            foreach (Expression expression in ((IEnumerable<Expression>)this.Arguments))
            {
                if (expression != null)
                {
                    a.Visit(expression);
                }
            }
        }
        if (this.ColumnAliases != null)
        {
            foreach (IdentifierNode columnAlias in ((IEnumerable<IdentifierNode>)this.ColumnAliases))
            {
                if (columnAlias != null)
                {
                    a.Visit(columnAlias);
                }
            }
        }
        if (this.Expressions != null)
        {
            foreach (Expression expression2 in ((IEnumerable<Expression>)this.Expressions))
            {
                if (expression2 != null)
                {
                    a.Visit(expression2);
                }
            }
        }
        if (this.Hints != null)
        {
            foreach (HintNode hint in ((IEnumerable<HintNode>)this.Hints))
            {
                if (hint != null)
                {
                    a.Visit(hint);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
