/*
 * Models a create-database statement as a database name plus a list of parameter nodes, each
 * holding whichever setting it carries. Children are parented as they are assigned in the
 * initializer. AcceptChildren walks the name, then each parameter in array order, then the base
 * class's children.
 */
using Parser.Base;
using System;
using System.Data.Common;
using System.Text;

namespace Parser.Omni.Ast
{
    /// <summary>
    /// Names the kind of setting a CreateDatabaseParameter carries; AllowConnections and IsTemplate
    /// have no member here and are held as flags on the parameter instead.
    /// </summary>
    public enum CreateDatabaseParameterType
    {
        Owner,
        Tablespace,
        Template,
        Encoding,
        LcCollate,
        LcType,
        ConnectionLimit
    }
    public sealed class CreateDatabase : Statement
    {
        public CreateDatabase(TextRange textRange)
            : base(textRange)
        {
        }

        [Child]
        public FullName Name { get; init { field = value; value?.SetParentNode(this); } }

        /// <summary>
        /// Defaults to an empty array, so a statement without parameters traverses nothing here;
        /// null entries are neither parented nor visited.
        /// </summary>
        [Child]
        public CreateDatabaseParameter[] Parameters { get; init { field = value; if (value is not null) { foreach (var c in value) { c?.SetParentNode(this); } } } } = [];

        public override string NodeName => $"Create Database";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (this.Name is not null)
            { visitor.Visit(this.Name); }
            if (this.Parameters is not null)
            {
                foreach (var c in this.Parameters)
                {
                    if (c is not null)
                    { visitor.Visit(c); }
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }

    /// <summary>
    /// One setting of the statement. Several child slots exist, but nothing in this class forces
    /// only one to be set or ties Type to the filled slot, so Type and the matching slot have to be
    /// read together.
    /// </summary>
    public sealed class CreateDatabaseParameter
        : AstNode
    {
        public CreateDatabaseParameter(TextRange textRange) : base(textRange)
        {
        }

        [Child]
        public Identifier OwnerName { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public Identifier TableSpace { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public Identifier Template { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public Identifier Encoding { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public StringLiteral Lccollate { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public StringLiteral Lcctype { get; init { field = value; value?.SetParentNode(this); } }
        /// <summary>
        /// Held as a general Expression rather than a literal, so it may be any parsed expression
        /// node.
        /// </summary>
        [Child]
        public Expression ConnectionLimit { get; init { field = value; value?.SetParentNode(this); } }

        /// <summary>
        /// Plain values with no parent link that are never visited; only the node-typed properties
        /// take part in traversal.
        /// </summary>
        public CreateDatabaseParameterType Type { get; init { field = value; } }
        public bool AllowConnections { get; init { field = value; } }
        public bool IsTemplate { get; init { field = value; } }

        public override string NodeName => $"Create Database Paramters";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (this.OwnerName is not null)
            { visitor.Visit(this.OwnerName); }
            if (this.TableSpace is not null)
            { visitor.Visit(this.TableSpace); }
            if (this.Template is not null)
            { visitor.Visit(this.Template); }
            if (this.Encoding is not null)
            { visitor.Visit(this.Encoding); }
            if (this.Lccollate is not null)
            { visitor.Visit(this.Lccollate); }
            if (this.Lcctype is not null)
            { visitor.Visit(this.Lcctype); }
            if (this.ConnectionLimit is not null)
            { visitor.Visit(this.ConnectionLimit); }

            base.AcceptChildren(ref visitor);
        }
    }
}
