/*
 * Represents a conversion function call: a kind value plus four optional children, namely the
 * default used on conversion error, a format, an NLS parameter and an expression. Each child is
 * linked back to this node when set.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ConversionFunction : BaseFunctionExpression {
    private readonly ConversionFunctionType akku;
    private DefaultValueOnConversionError akkv;
    private Expression akkw;
    private Expression akkx;
    private Expression akky;

    public ConversionFunction(TextRange textRange) : base(textRange) { }

    [Child]
    public DefaultValueOnConversionError DefaultOnConversionError {
        get => akkv;
        init {
            akkv = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression Format {
        get => akkw;
        init {
            akkw = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression NlsParam {
        get => akkx;
        init {
            akkx = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression Expression {
        get => akky;
        init {
            akky = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The backing field is readonly, so the kind is fixed after object initialization.
    /// </summary>
    public ConversionFunctionType Type {
        get => akku;
        init => akku = value;
    }

    public override string NodeName => "ConversionFunction";

    /// <summary>
    /// Expression is visited last, after the error default, the format and the NLS parameter; the
    /// kind value is never visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (DefaultOnConversionError != null) visitor.Visit(DefaultOnConversionError);
        if (Format != null) visitor.Visit(Format);
        if (NlsParam != null) visitor.Visit(NlsParam);
        if (Expression != null) visitor.Visit(Expression);
        base.AcceptChildren(ref visitor);
    }
}
