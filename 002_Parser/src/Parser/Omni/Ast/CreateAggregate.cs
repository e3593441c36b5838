/*
 * Models a create-aggregate statement with four parts: an aggregate name, a state function name
 * and a state data type as single children; four arrays for parameters, order-by parameters,
 * options and order-by options; and a kind value. Every init setter links its non-null value, or
 * each non-null array entry, back to this statement. AcceptChildren visits the three single
 * children first and then each array in declaration order, skipping null arrays and null entries,
 * before calling the base implementation.
 */
#nullable enable

using Parser.Base;

namespace Parser.Omni.Ast;

 public sealed class CreateAggregate : Statement
{
    private readonly CreateAggregateType          aklc;
    private          FullName                     akld;
    private          FullName                akle;
    private          DataTypeDefinition                     aklf;
    private          ParameterDeclaration[]       aklg;
    private          AggregateFunctionOrderByParameter[] aklh;
    private          CreateAggregateFunctionOption[] akli;
    private          CreateAggregateFunctionOrderByOption[] aklj;

    public CreateAggregate(TextRange textRange) : base(textRange)
    {
    }

    // name
    [Child]
    public FullName AggregateName{
        get => this.akld;
        init
        {
            this.akld = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public FullName StateFunctionName
    {
        get => this.akle;
        init
        {
            this.akle = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public DataTypeDefinition StateDataType {
        get => this.aklf;
        init
        {
            this.aklf = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The kind lives in a readonly field and is not a child, so it is never visited.
    /// </summary>
    public CreateAggregateType Type
    {
        get => this.aklc;
        init => this.aklc = value;
    }

    // parameters
    [Child]
    public ParameterDeclaration[] Parameters
    {
        get => this.aklg;
        init
        {
            this.aklg = value;
            // A null array links nothing; an empty array is accepted too, and its visit loop
            // simply does nothing.
            if (value != null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    [Child]
    public AggregateFunctionOrderByParameter[] OrderByParameters
    {
        get => this.aklh;
        init
        {
            this.aklh = value;
            if (value != null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    [Child]
    public CreateAggregateFunctionOption[] Options
    {
        get => this.akli;
        init
        {
            this.akli = value;
            if (value != null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    [Child]
    public CreateAggregateFunctionOrderByOption[] OrderByOptions
    {
        get => this.aklj;
        init
        {
            this.aklj = value;
            if (value != null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    public override string NodeName => "CreateAggregate";

    /// <summary>
    /// For example, with two parameters, one option and no order-by lists, the visitor receives the
    /// name, the state function, the state type, both parameters in array order and then the
    /// option.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.AggregateName != null) visitor.Visit(this.AggregateName);
        if (this.StateFunctionName != null) visitor.Visit(this.StateFunctionName);
        if (this.StateDataType != null) visitor.Visit(this.StateDataType);
        // All parameters are visited before any order-by parameter, and all options before any
        // order-by option, so each pair is visited as separate groups and never interleaved.
        if (this.Parameters != null)
            foreach (var child in this.Parameters)
                if (child != null)
                    visitor.Visit(child);

        if (this.OrderByParameters != null)
            foreach (var child in this.OrderByParameters)
                if (child != null)
                    visitor.Visit(child);

        if (this.Options != null)
            foreach (var child in this.Options)
                if (child != null)
                    visitor.Visit(child);

        if (this.OrderByOptions != null)
            foreach (var child in this.OrderByOptions)
                if (child != null)
                    visitor.Visit(child);

        base.AcceptChildren(ref visitor);
    }
}
