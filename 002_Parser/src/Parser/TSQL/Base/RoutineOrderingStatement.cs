/*
 * Holds the parsed parts of a Teradata statement. Its scalar options are three kinds plus an
 * ordered flag and a recursive flag, kept in plain fields behind Get/Set pairs. Its child nodes
 * are three optional qualified names and a list of expressions. Each child property stores the
 * node and records this statement as its parent. The expression list is created on first read with
 * this statement as owner. AcceptChildren walks Target, Source and Condition, then each non-null
 * expression, then hands over to the base class for tokens and simple objects.
 */
namespace Parser.TSQL.Base
{
    using Parser.Base;
    using System;
    using System.Text;
    using System.Text.Json;
    using System.Text.Json.Serialization;

    /// <summary>
    /// Scalar state is reached only through the Get/Set methods, and AcceptChildren here does not
    /// pass it to the visitor. Every child goes through a property so that its parent link is kept.
    /// </summary>
    internal sealed class RoutineOrderingStatement : Parser.Teradata.Ast.Statement
    {
        // Properties
        bool isOrdered;
        /// <summary>
        /// The three kind fields start at their enum defaults until set, and nothing here checks
        /// that they agree with each other or with isOrdered.
        /// </summary>
        Parser.Teradata.OrderingKind orderingKind;
        Parser.Teradata.ByKind byKind;
        Parser.Teradata.RoutineKind routineKind;
        bool isRecursive;
        // Collections
        Parser.Base.OwnedList<Parser.Teradata.Ast.Expression> expressions;
         // Directives
        QualifiedNameExpression target;
        QualifiedNameExpression source;
        QualifiedNameExpression condition;

        // Methods
        public RoutineOrderingStatement(Parser.Base.TextRange range) : base(range)
        {
        }

        internal bool GetIsOrdered()
        {
            return this.isOrdered;
        }
        internal void SetIsOrdered(bool value)
        {
            this.isOrdered = value;
        }
        internal Parser.Teradata.OrderingKind GetOrderingKind()
        {
            return this.orderingKind;
        }
        internal void SetOrderingKind(Parser.Teradata.OrderingKind value)
        {
            this.orderingKind = value;
        }
        internal Parser.Teradata.ByKind GetByKind()
        {
            return this.byKind;
        }
        internal void SetByKind(Parser.Teradata.ByKind value)
        {
            this.byKind = value;
        }
        internal Parser.Teradata.RoutineKind GetRoutineKind()
        {
            return this.routineKind;
        }
        internal void SetRoutineKind(Parser.Teradata.RoutineKind value)
        {
            this.routineKind = value;
        }
        internal bool GetIsRecursive()
        {
            return this.isRecursive;
        }
        internal void SetIsRecursive(bool value)
        {
            this.isRecursive = value;
        }

        // Overrides

        /// <summary>
        /// Returns the node name.
        /// </summary>
        public override string NodeName => StringResolver.GetString(-322620790);

        /// <summary>
        /// Accepts the children of the node.
        /// </summary>
        /// <typeparam name="TVisitor">Type of the visitor.</typeparam>
        /// <param name="visitor">Visitor.</param>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // One nodes
            if (this.Target != null) visitor.Visit(this.Target);
            // The visiting order is fixed as Target, Source, Condition, whatever order the parser
            // assigned them in.
            if (this.Source != null) visitor.Visit(this.Source);
            if (this.Condition != null) visitor.Visit(this.Condition);
            // Many nodes
            foreach (var item in this.Expressions) if (item != null) visitor.Visit(item);
            // Tokens and simple objects
            base.AcceptChildren(ref visitor);
        }

        // Properties
        [Parser.Base.Child]
        internal QualifiedNameExpression Target
        {
            get
            {
                return this.target;
            }
            set
            {
                this.target = value;
                // A null value clears the field and skips SetParentNode; the node held before is
                // not detached by this setter.
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal QualifiedNameExpression Source
        {
            get
            {
                return this.source;
            }
            set
            {
                this.source = value;
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal QualifiedNameExpression Condition
        {
            get
            {
                return this.condition;
            }
            set
            {
                this.condition = value;
                value?.SetParentNode(this);
            }
        }

        // Collections
        [Parser.Base.Child]
        internal Parser.Base.OwnedList<Parser.Teradata.Ast.Expression> Expressions
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get
            {
                // The list is made on first read, and AcceptChildren reads it too, so visiting
                // allocates an empty list even on a node that never had expressions.
                return this.expressions ?? (this.expressions = new Parser.Base.OwnedList<Parser.Teradata.Ast.Expression>(this));
            }
        }
    }
}
