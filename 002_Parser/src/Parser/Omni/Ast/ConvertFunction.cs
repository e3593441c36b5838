/*
 * A convert call with a target data type, an expression and an optional style, each linked to this
 * node when set and visited in that order.
 */
#nullable enable

using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ConvertFunction : SpecificFunction
{
    private DataTypeDefinition akkz;

    private Expression akla;

    private Expression? aklb;

    public ConvertFunction(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public DataTypeDefinition DataType {
        get => this.akkz;
        init {
            this.akkz = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression Expression {
        get => this.akla;
        init {
            this.akla = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Marked nullable because it may be omitted; AcceptChildren skips it when null.
    /// </summary>
    [Child]
    public Expression? Style {
        get => this.aklb;
        init {
            this.aklb = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Set for TRY_CONVERT, which gives NULL where the conversion fails.
    /// </summary>
    public bool IsTry { get; init; }


    public override string NodeName => "ConvertFunction";

    /// <summary>
    /// The data type is visited before the expression, so a visitor sees the target type first.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (DataType != null) visitor.Visit(DataType);
        if (Expression != null) visitor.Visit(Expression);
        if (this.Style != null) visitor.Visit(this.Style);
        base.AcceptChildren(ref visitor);
    }
}
