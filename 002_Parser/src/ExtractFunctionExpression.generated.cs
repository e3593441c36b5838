/*
 * Models a Teradata extract-style function call with a qualified name, an argument list, an
 * optional WindowFrame2 source and four plain settings. When the shared form is requested, it
 * becomes a standard function call built from Name, Arguments and the Distinct flag, with Source
 * as its OVER clause, and the conversion does not read the Day and Last flags or Field. Visitors
 * see Name, then Source, then each non-null argument.
 */
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;

internal sealed class ExtractFunctionExpression : TeradataExpressionBase
{
    private bool day;
    private bool last;
    private bool distinct;
    private ExtractField field;
    private OwnedList<Parser.Teradata.Ast.Expression> arguments;
    private QualifiedNameExpression name;
    private WindowFrame2 source;

    public ExtractFunctionExpression(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// This is the entry point reached through the base expression type, and it returns the
    /// standard-function result unchanged.
    /// </summary>
    public override Parser.Omni.Ast.Expression AsOmniExpression()
    {
        return ToOmniFunction();
    }

    internal Parser.Omni.Ast.StandardFunctionExpression ToOmniFunction()
    {
        // Name must be non-null or this throws. Each argument becomes one parameter carrying that
        // argument's range and its own converted expression, so two arguments give a two-element
        // Parameters array in the same order and no arguments give an empty one. DISTINCT is
        // marked on the first parameter, as the T-SQL parsers mark it.
        return new Parser.Omni.Ast.StandardFunctionExpression(TextRange)
        {
            Name = Name.ToOmniFullName(),
            Parameters = Arguments
                .Select((argument, i) => new Parser.Omni.Ast.FunctionCallParameter(argument.TextRange) { Distinct = i == 0 && GetDistinct(), Expression = argument.AsOmniExpression() })
                .ToArray(),
            Over = Source?.ToOmniOver(),
            Type = Parser.Omni.FunctionType.Standard
        };
    }

    internal bool GetDay() => this.day;

    internal void SetDay(bool value) => this.day = value;

    internal bool GetLast() => this.last;

    internal void SetLast(bool value) => this.last = value;

    internal bool GetDistinct() => this.distinct;

    internal void SetDistinct(bool value) => this.distinct = value;

    internal ExtractField GetField() => this.field;

    internal void SetField(ExtractField value) => this.field = value;

    [Child] internal QualifiedNameExpression Name 
    {
        get => this.name;
        set
        {
            this.name = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal WindowFrame2 Source 
    {
        get => this.source;
        set
        {
            this.source = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal OwnedList<Parser.Teradata.Ast.Expression> Arguments 
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this.arguments ?? (this.arguments = new OwnedList<Parser.Teradata.Ast.Expression>(this));
    }

    public override string NodeName => StringResolver.GetString(-322513807);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
            visitor.Visit(Name);
        if (Source != null)
            visitor.Visit(Source);
        if (Arguments != null)
            foreach (var item in Arguments)
            {
                if (item != null)
                    visitor.Visit(item);
            }

        base.AcceptChildren(ref visitor);
    }
}
