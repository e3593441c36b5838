/*
 * Stores a Teradata two-operand expression and converts it to the dialect-neutral Omni form.
 * AsOmniExpression builds an Omni BinaryExpression with the same text range, converts both
 * operands recursively through their own AsOmniExpression and maps the operator through
 * ToOmniOperator. The operator sits in a plain field behind Get/SetOperatorKind, while the
 * operands go through properties that also make this node their parent. The class is not sealed,
 * so derived expressions inherit this conversion.
 */
namespace Parser.TSQL.Base
{
    using Parser.Base;
    using System;
    using System.Text;
    using System.Text.Json;
    using System.Text.Json.Serialization;

    /// <summary>
    /// Represents the binary expression.
    /// </summary>
    internal class TeradataBinaryExpression : Parser.Teradata.Ast.Expression
    {
        // Properties
        Parser.Teradata.OperatorType operatorKind;
        // Directives
        Parser.Teradata.Ast.Expression left;
        Parser.Teradata.Ast.Expression right;

        // Methods
        public TeradataBinaryExpression(Parser.Base.TextRange range) : base(range)
        {
        }

        // Overrides

        /// <summary>
        /// Converts the node to an omni expression.
        /// </summary>
        public override Parser.Omni.Ast.Expression AsOmniExpression() => new Parser.Omni.Ast.BinaryExpression(this.TextRange)
        {
            LeftExpression = this.Left.AsOmniExpression(),
            RightExpression = this.Right.AsOmniExpression(),
            OperatorType = TeradataBinaryExpression.ToOmniOperator(this.GetOperatorKind()),
        };
        /// <summary>
        /// Maps each of the fourteen handled Teradata operators to the Omni operator of the same
        /// name, for example Teradata Modulo to Omni Modulo. Any other value throws
        /// NotImplementedException, which makes AsOmniExpression fail for that node.
        /// AsOmniExpression also reads Left and Right without a null check, so both operands must
        /// be set before conversion.
        /// </summary>
        internal static Parser.Omni.OperatorType ToOmniOperator(Parser.Teradata.OperatorType type) => type switch
        {
            Parser.Teradata.OperatorType.Addition => Parser.Omni.OperatorType.Addition,
            Parser.Teradata.OperatorType.Subtraction => Parser.Omni.OperatorType.Subtraction,
            Parser.Teradata.OperatorType.Multiplication => Parser.Omni.OperatorType.Multiplication,
            Parser.Teradata.OperatorType.Division => Parser.Omni.OperatorType.Division,
            Parser.Teradata.OperatorType.Equality => Parser.Omni.OperatorType.Equality,
            Parser.Teradata.OperatorType.Inequality => Parser.Omni.OperatorType.Inequality,
            Parser.Teradata.OperatorType.GreaterThan => Parser.Omni.OperatorType.GreaterThan,
            Parser.Teradata.OperatorType.LessThan => Parser.Omni.OperatorType.LessThan,
            Parser.Teradata.OperatorType.GreaterThanOrEqual => Parser.Omni.OperatorType.GreaterThanOrEqual,
            Parser.Teradata.OperatorType.LessThanOrEqual => Parser.Omni.OperatorType.LessThanOrEqual,
            Parser.Teradata.OperatorType.And => Parser.Omni.OperatorType.And,
            Parser.Teradata.OperatorType.Or => Parser.Omni.OperatorType.Or,
            Parser.Teradata.OperatorType.Modulo => Parser.Omni.OperatorType.Modulo,
            Parser.Teradata.OperatorType.Concatenation => Parser.Omni.OperatorType.Concatenation,
            _ => throw new NotImplementedException(),
        };
        /// <summary>
        /// The operator starts at the enum default and is not validated on set; the mapping applies
        /// to whatever value is stored at conversion time.
        /// </summary>
        internal Parser.Teradata.OperatorType GetOperatorKind()
        {
            return this.operatorKind;
        }
        internal void SetOperatorKind(Parser.Teradata.OperatorType value)
        {
            this.operatorKind = value;
        }

        /// <summary>
        /// Returns the node name.
        /// </summary>
        public override string NodeName => StringResolver.GetString(-322511637);

        /// <summary>
        /// Accepts the children of the node.
        /// </summary>
        /// <typeparam name="TVisitor">Type of the visitor.</typeparam>
        /// <param name="visitor">Visitor.</param>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // One nodes
            if (this.Left != null) visitor.Visit(this.Left);
            // Unlike AsOmniExpression, visiting tolerates a missing operand and simply skips it.
            if (this.Right != null) visitor.Visit(this.Right);
            // Tokens and simple objects
            base.AcceptChildren(ref visitor);
        }

        // Properties
        [Parser.Base.Child]
        internal Parser.Teradata.Ast.Expression Left
        {
            get
            {
                return this.left;
            }
            set
            {
                this.left = value;
                // The parent link is set after the field is written and only for a non-null
                // operand; the previous operand is not detached here.
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal Parser.Teradata.Ast.Expression Right
        {
            get
            {
                return this.right;
            }
            set
            {
                this.right = value;
                value?.SetParentNode(this);
            }
        }
    }
}
