/*
 * The T-SQL node DeclareVariableStatement, split out of SybaseAstStatement.TSql.cs (which keeps
 * CreateTableStatement4, a node that needs the Sybase printer) as it stood there.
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
/// Variable declaration node: a declare type, an optional target name and value block, and a list
/// of declared type nodes.
/// </summary>
sealed class DeclareVariableStatement : IdentifiedStatement
{
    DeclareType declareType;

    OwnedList<DeclaredTypeNode> declarations;

    SimpleName target;

    /// <summary>
    /// The setter's implicit value parameter shadows this field, so the Value accessors must reach
    /// it through this.
    /// </summary>
    StatementBlock6 value;

    public DeclareVariableStatement(TextRange textRange) : base(textRange) { }

    internal DeclareType GetDeclareType()
    {
        return declareType;
    }

    internal void SetDeclareType(DeclareType declareType)
    {
        this.declareType = declareType;
    }

    [Child]
    internal SimpleName Target
    {
        get { return target; }
        set { target = value; value?.SetParentNode(this); }
    }

    [Child]
    internal StatementBlock6 Value
    {
        get { return this.value; }
        // this.value is the field and value is the incoming node. Without the prefix the parameter
        // would be assigned to itself and the child never stored.
        set { this.value = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<DeclaredTypeNode> Declarations => declarations ??= new OwnedList<DeclaredTypeNode>(this);

    public override string NodeName => StringResolver.GetString(-322556418);
    /// <summary>
    /// Visits the target, then the value block, then each non-null declaration, before the base
    /// children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {

        if (Target != null)
        {
            visitor.Visit(Target);
        }

        if (Value != null)
        {
            visitor.Visit(Value);
        }

        if (Declarations != null)
        {
            foreach (var item in Declarations)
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
