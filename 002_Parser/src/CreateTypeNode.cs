/*
 * A T-SQL statement node for creating a type, exposed through ICreateType. DeclaredName returns
 * the Name child, and ObjectType is always CreateType. The type kind and nullability are plain
 * values. The name, a DataTypeSpecifier, two simple names, an on/off option node and a list of
 * ColumnDefinitionNode4 members are children linked back to this node. Visitors see these in that
 * order, with members last and the base Statement after them.
 */
using System;
using System.Runtime.CompilerServices;
using Meta;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;

internal sealed class CreateTypeNode : Parser.TSQL.Base.Ast.Statement, ICreateType
{
    private TypeType _typeKind;
    /// <summary>
    /// Holds three states and stays null until SetNullable is called with a value.
    /// </summary>
    private Nullable<bool> _nullable;
    private OwnedList<ColumnDefinitionNode4> _members;
    private FullyQualifiedNameNode _name;
    private DataTypeSpecifier _parameters;
    private SimpleName _first;
    private SimpleName _second;
    private OnOffOptionNode _options;

    public CreateTypeNode(TextRange textRange) : base(textRange) { }

    internal TypeType GetTypeKind()
    {
        return _typeKind;
    }

    internal void SetTypeKind(TypeType value)
    {
        this._typeKind = value;
    }

    internal Nullable<bool> GetNullable()
    {
        return _nullable;
    }

    internal void SetNullable(Nullable<bool> value)
    {
        this._nullable = value;
    }

    [Child]
    internal FullyQualifiedNameNode Name { get => _name; set { _name = value; value?.SetParentNode(this); } }

    [Child]
    internal DataTypeSpecifier Parameters { get => _parameters; set { _parameters = value; value?.SetParentNode(this); } }

    [Child]
    internal SimpleName First { get => _first; set { _first = value; value?.SetParentNode(this); } }

    [Child]
    internal SimpleName Second { get => _second; set { _second = value; value?.SetParentNode(this); } }

    [Child]
    internal OnOffOptionNode Options { get => _options; set { _options = value; value?.SetParentNode(this); } }

    [Child]
    internal OwnedList<ColumnDefinitionNode4> Members
    {
        // Created on first read with this node as owner, so AcceptChildren always gets a list,
        // possibly empty.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _members ?? (_members = new OwnedList<ColumnDefinitionNode4>(this));
    }

    /// <summary>
    /// Returns the Name child itself, so it is null until Name is set and follows any later
    /// replacement of Name.
    /// </summary>
    public IFullName DeclaredName
    {
        get
        {
            return Name;
        }
    }

    public MetadataObjectType ObjectType
    {
        get
        {
            return MetadataObjectType.CreateType;
        }
    }

    public override string NodeName => StringResolver.GetString(-322514690);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (Parameters != null)
        {
            visitor.Visit(Parameters);
        }

        if (First != null)
        {
            visitor.Visit(First);
        }

        if (Second != null)
        {
            visitor.Visit(Second);
        }

        if (Options != null)
        {
            visitor.Visit(Options);
        }

        if (Members != null)
        {
            foreach (var n in Members)
            {
                if (n != null)
                    visitor.Visit(n);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
