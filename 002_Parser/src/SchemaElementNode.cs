/*
 * A schema element node, moved out of SqlDom.cs as it stood there, so that the other nodes of that file
 * build without CreateTableStatement7 and the T-SQL printer it calls.
 */
using System;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.SqlServer;

/// <summary>
/// One element of a schema definition: an element kind plus up to five optional child nodes, one of
/// which is a general TSQL statement.
/// </summary>
internal sealed class SchemaElementNode : AstNode
{
    /// <summary>
    /// Kept outside the child properties, so visitors must call GetElementKind to learn which
    /// element this is.
    /// </summary>
    private SchemaElementType _elementKind;
    private CreateTableStatement7 _name;
    private PrivilegeStatement2 _option;
    private PrivilegeStatement3 _body;
    private GrantStatement3 _owner;
    private Parser.TSQL.Base.Ast.Statement _statement;
    public SchemaElementNode(TextRange textRange) : base(textRange)
    {
    }
    internal SchemaElementType GetElementKind()
    {
        return _elementKind;
    }
    internal void SetElementKind(SchemaElementType value)
    {
        _elementKind = value;
    }
    [Child]
    internal CreateTableStatement7 Name
    {
        get
        {
            return _name;
        }
        set
        {
            _name = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal PrivilegeStatement2 Option
    {
        get
        {
            return _option;
        }
        set
        {
            _option = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal PrivilegeStatement3 Body
    {
        get
        {
            return _body;
        }
        set
        {
            _body = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal GrantStatement3 Owner
    {
        get
        {
            return _owner;
        }
        set
        {
            _owner = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal Parser.TSQL.Base.Ast.Statement Statement
    {
        get
        {
            return _statement;
        }
        set
        {
            _statement = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName => StringResolver.GetString(-322572500);
    /// <summary>
    /// Visits Name, Option, Body, Owner, then Statement, skipping any that are null. The wrapped
    /// statement is therefore always reached after the other parts of the element.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name is not null)
        {
            visitor.Visit(Name);
        }
        if (Option is not null)
        {
            visitor.Visit(Option);
        }
        if (Body is not null)
        {
            visitor.Visit(Body);
        }
        if (Owner is not null)
        {
            visitor.Visit(Owner);
        }
        if (Statement is not null)
        {
            visitor.Visit(Statement);
        }
        base.AcceptChildren(ref visitor);
    }
}
