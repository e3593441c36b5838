/*
 * Records which BUILD option appears, as a Type value with no child nodes, so visitors find
 * nothing below it. The constructor counts as setting required members, so Type may be omitted and
 * then holds the enum default.
 */
using System.Diagnostics.CodeAnalysis;
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Инструкция "BUILD ...".
/// </summary>
public sealed class BuildClause : AstNode
{
    private readonly BuildClauseType _type;

    /// <summary>
    /// Указывает порядок создания объекта.
    /// Если BUILD IMMEDIATE, то объект будет трактоваться как snapshot.
    /// Если BUILD DEFERRED, то объект будет трактоваться как mviews.
    /// Если INTERVAL, то указывает частоту обновления данных.
    /// Если NEXT, то при BUILD DEFERRED дата следующей проверки.
    /// </summary>
    public required BuildClauseType Type
    {
        get => _type;
        init => _type = value;
    }

    [SetsRequiredMembers]
    public BuildClause(TextRange textRange)
        : base(textRange)
    {
    }

    public override string NodeName => "инструкция_BUILD";
}
