/*
 * A node carrying a boolean flag, a full name, an optional data-type expression, a list of
 * ConstraintEntry options and a list of column names. The flag is a plain value behind getter and
 * setter methods and is not visited. Name and data type are reparented on assignment, and both
 * lists are created on first read. Visitors see name, data type, each option, then each column.
 */
using Parser.Base;
using System.Runtime.CompilerServices;

internal sealed class FlaggedNode(TextRange range) : AstNode(range)
{
    /// <summary>
    /// False until SetFlagged is called; it is not part of the child tree.
    /// </summary>
    private bool _flagged;
    private OwnedList<ConstraintEntry>? _options;
    private OwnedList<SimpleName>? _columns;
    private FullyQualifiedNameNode? _name;
    private SqlExpression? _dataType;

    internal bool IsFlagged()
    {
        return _flagged;
    }

    internal void SetFlagged(bool flagged)
    {
        _flagged = flagged;
    }

    [Parser.Base.Child]
    internal FullyQualifiedNameNode? Name
    {
        get { return _name; }
        set
        {
            _name = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SqlExpression? DataType
    {
        get { return _dataType; }
        set
        {
            _dataType = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OwnedList<ConstraintEntry> Options
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return _options ??= new OwnedList<ConstraintEntry>(this); }
    }

    [Parser.Base.Child]
    internal OwnedList<SimpleName> Columns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return _columns ??= new OwnedList<SimpleName>(this); }
    }

    public override string NodeName => StringResolver.GetString(-322532332);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
            visitor.Visit(Name);

        if (DataType != null)
            visitor.Visit(DataType);

        // Options are visited before columns, and null entries in either list are skipped.
        if (Options != null)
        {
            foreach (var child in Options)
            {
                if (child is not null)
                    visitor.Visit(child);
            }
        }

        if (Columns != null)
        {
            foreach (var column in Columns)
            {
                if (column is not null)
                    visitor.Visit(column);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
