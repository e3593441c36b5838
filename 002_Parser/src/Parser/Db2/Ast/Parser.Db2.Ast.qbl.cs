/*
 * Holds a table definition: a name, an options node, a comment node, a list of columns and a list
 * of index entries. All of these are children that take this statement as their parent. The two
 * lists are created on first read, so they are never null when read. AcceptChildren visits the
 * name, options and comment, then every column and every index entry in list order, then the base
 * class's children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

#nullable disable

namespace Parser.Db2.Ast;

internal sealed class TableDefinitionStatement2 : Parser.TSQL.Base.Ast.Statement
{
    public TableDefinitionStatement2(TextRange TextRange) : base(TextRange)
    {
    }

    private SimpleName tableName;

    [Child]
    internal SimpleName TableName { get => tableName; set { tableName = value; value?.SetParentNode(this); } }

    private FullyQualifiedNameNode tableOptions;

    [Child]
    internal FullyQualifiedNameNode TableOptions { get => tableOptions; set { tableOptions = value; value?.SetParentNode(this); } }

    private WhereClause2 tableComment;

    [Child]
    internal WhereClause2 TableComment { get => tableComment; set { tableComment = value; value?.SetParentNode(this); } }

    private OwnedList<SimpleName> columns;

    /// <summary>
    /// Columns are held as SimpleName nodes, and their order in the list is the order visitors see.
    /// </summary>
    [Child]
    internal OwnedList<SimpleName> Columns { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => columns ??= new OwnedList<SimpleName>(this); }

    private OwnedList<StatisticsNode> indexes;

    /// <summary>
    /// Index entries are StatisticsNode children and are visited after all columns.
    /// </summary>
    [Child]
    internal OwnedList<StatisticsNode> Indexes { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => indexes ??= new OwnedList<StatisticsNode>(this); }

    public override string NodeName => StringResolver.GetString(-322554069);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.TableName is not null) visitor.Visit(TableName);
        if (this.TableOptions is not null) visitor.Visit(TableOptions);
        if (this.TableComment is not null) visitor.Visit(TableComment);
        if (this.Columns is not null)
        {
            foreach (var item in Columns)
            {
                if (item is not null) visitor.Visit(item);
            }
        }

        if (this.Indexes is not null)
        {
            foreach (var item in Indexes)
            {
                if (item is not null) visitor.Visit(item);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
