/*
 * Keeps a statement as four strings (SourceDialect, ObjectKind, SourceNode and SourceText), all
 * set once at construction. It has no child nodes, so a visitor walking it reaches only what the
 * base class offers.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class NativeStatement : Statement
{
    private readonly string sourceDialect;

    private readonly string objectKind;

    private readonly string sourceNode;

    private readonly string sourceText;

    public NativeStatement(TextRange textRange) : base(textRange) { }

    public string SourceDialect
    {
        get => sourceDialect;
        init => sourceDialect = value;
    }

    public string ObjectKind
    {
        get => objectKind;
        init => objectKind = value;
    }

    public string SourceNode
    {
        get => sourceNode;
        init => sourceNode = value;
    }

    public string SourceText
    {
        get => sourceText;
        init => sourceText = value;
    }

    public override string NodeName => nameof(NativeStatement);
}
