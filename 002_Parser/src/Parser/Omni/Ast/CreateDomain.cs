/*
 * Models a create-domain statement: the domain's name, underlying data type, optional collation
 * and default, and a list of constraint nodes. Each child is made a child of the statement as it
 * is initialized. AcceptChildren visits the children in that order, constraints in array order,
 * then the base class's children.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast
{
    public enum CreateDomainConstraintType
    {
        Default,
        NotNull,
        Check
    }
    public sealed class CreateDomain : Statement
    {
        public CreateDomain(TextRange textRange)
            : base(textRange)
        {
        }

        [Child]
        public FullName Name { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public DataTypeDefinition DataType { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public Identifier Collation { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public Expression Default { get; init { field = value; value?.SetParentNode(this); } }
        /// <summary>
        /// Has no default value, so it stays null when not initialized; the null check in
        /// AcceptChildren covers that case, and null entries inside the array are neither parented
        /// nor visited.
        /// </summary>
        [Child]
        public CreateDomainConstraint[] Constraints { get; init { field = value; if (value is not null) { foreach (var c in value) { c?.SetParentNode(this); } } } }

        public override string NodeName => $"Create Domain";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (this.Name is not null)
            { visitor.Visit(this.Name); }
            if (this.DataType is not null)
            { visitor.Visit(this.DataType); }
            if (this.Collation is not null)
            { visitor.Visit(this.Collation); }
            if (this.Default is not null)
            { visitor.Visit(this.Default); }
            if (this.Constraints is not null)
            {
                foreach (var c in this.Constraints)
                {
                    if (c is not null)
                    { visitor.Visit(c); }
                }
            }

            base.AcceptChildren(ref visitor);
        }
    }

    /// <summary>
    /// One constraint of the domain, with an optional name and check expression. Type and the
    /// NotNull flag are plain values that are neither parented nor visited.
    /// </summary>
    public sealed class CreateDomainConstraint
        : AstNode
    {
        public CreateDomainConstraint(TextRange textRange) : base(textRange)
        {
        }

        [Child]
        public Identifier ConstraintName { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public Expression CheckExpression { get; init { field = value; value?.SetParentNode(this); } }
        public CreateDomainConstraintType Type { get; init { field = value; } }
        public bool NotNull { get; init { field = value; } }

        public override string NodeName => $"Create Domain Constraint";

        /// <summary>
        /// Visits the name before the check expression, skipping whichever is absent, then the base
        /// class's children.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (this.ConstraintName is not null)
            { visitor.Visit(this.ConstraintName); }
            if (this.CheckExpression is not null)
            { visitor.Visit(this.CheckExpression); }

            base.AcceptChildren(ref visitor);
        }
    }
}
