/*
 * Describes the option list of an aggregate-function definition as syntax-tree nodes.
 * CreateAggregateFunctionOption holds each optional option value as its own child and links it to
 * the node when the object initializer runs. It then hands the set options to a visitor in a fixed
 * order, before the base class's children. CreateAggregateFunctionOrderByOption adds nothing
 * beyond its display name, so its traversal is whatever AggregateFunction provides.
 */
using Parser.Base;
namespace Parser.Omni.Ast
{
    public sealed class CreateAggregateFunctionOption : AggregateFunction
    {
        public CreateAggregateFunctionOption(TextRange textRange)
            : base(textRange)
        {
        }

        /// <summary>
        /// Each init accessor stores the value in the backing field and, when it is not null, makes
        /// this node its parent; a null leaves the option absent and it is skipped during
        /// traversal.
        /// </summary>
        [Child]
        public FullName SortOperator { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public FullName Mffunc { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public StringLiteral MinitialCondition { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public FullName Minvfunc { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public FullName Msfunc { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public IntegerLiteral MstateDataSize { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public DataTypeDefinition MstateDataType { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public FullName SerialFunctionName { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public FullName CombinefunctionName { get; init { field = value; value?.SetParentNode(this); } }
        [Child]
        public FullName DeSerialFunctionName { get; init { field = value; value?.SetParentNode(this); } }

        public override string NodeName => $"Create Aggregate Function Options";

        /// <summary>
        /// Visits only options that were set, in declaration order from SortOperator to
        /// DeSerialFunctionName, then calls the base so inherited children come last; a node with
        /// no options set yields only the base's visits.
        /// </summary>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {

            if (this.SortOperator is not null)
            { visitor.Visit(this.SortOperator); }
            if (this.Mffunc is not null)
            { visitor.Visit(this.Mffunc); }
            if (this.MinitialCondition is not null)
            { visitor.Visit(this.MinitialCondition); }
            if (this.Minvfunc is not null)
            { visitor.Visit(this.Minvfunc); }
            if (this.Msfunc is not null)
            { visitor.Visit(this.Msfunc); }
            if (this.MstateDataSize is not null)
            { visitor.Visit(this.MstateDataSize); }
            if (this.MstateDataType is not null)
            { visitor.Visit(this.MstateDataType); }
            if (this.SerialFunctionName is not null)
            { visitor.Visit(this.SerialFunctionName); }
            if (this.CombinefunctionName is not null)
            { visitor.Visit(this.CombinefunctionName); }
            if (this.DeSerialFunctionName is not null)
            { visitor.Visit(this.DeSerialFunctionName); }

            base.AcceptChildren(ref visitor);
        }
    }

    public sealed class CreateAggregateFunctionOrderByOption : AggregateFunction
    {
        public CreateAggregateFunctionOrderByOption(TextRange textRange)
            : base(textRange)
        {
        }

        public override string NodeName => $"Create Aggregate Function OrderBy Options";
    }
}
