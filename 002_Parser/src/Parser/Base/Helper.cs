/*
 * Helpers for walking syntax trees, patching script text, describing syntax errors and batching
 * query files. The tree helpers climb ParentNode links to the nearest statement or walk
 * DirectNonNullChildrenIncludingLists downward. WriteScriptBatches streams .txt queries into a
 * BatchState buffer. The header and flush helpers take that buffer by ref and turn it into
 * numbered .sql step scripts, each opened by a header and closed by an end step.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using Parser.Base.Interfaces.Ast;
using Util;

namespace Parser.Base;

public static class Helper
{
    /// <summary>
    /// Returns node itself or its nearest ancestor that is an IStatement, or null when there is
    /// none; parent only runs one step ahead of curr.
    /// </summary>
    internal static IStatement? FindEnclosingStatement(AstNode node)
    {
        AstNode? curr = node;
        AstNode? parent = node.ParentNode;
        while (curr != null)
        {
            if (curr is IStatement statement)
                return statement;

            curr = parent;
            parent = parent?.ParentNode;
        }

        return null;
    }

    internal static IStatement? FindContainingStatementOrNull(AstNode node)
    {
        AstNode? curr = node;
        while (curr != null && curr is not IStatement)
            curr = curr.ParentNode;

        return curr as IStatement;
    }

    /// <summary>
    /// Looks among the direct children of the containing statement's parent, matched by reference,
    /// for the nearest earlier statement. Example: with children [A, x, S] and node inside S, S is
    /// at index 2, x is skipped and A is returned. A first child or a missing parent gives null.
    /// </summary>
    internal static IStatement? FindPreviousSiblingStatement(AstNode node)
    {
        var statement = FindContainingStatementOrNull(node);
        if (statement is null) return null;

        var parent = ((AstNode)statement).ParentNode;
        if (parent is null) return null;

        var siblings = parent.DirectNonNullChildrenIncludingLists();
        var index = 0;
        foreach (var sibling in siblings)
        {
            if (!ReferenceEquals(sibling, statement))
            {
                index++;
                continue;
            }

            if (index <= 0) return null;

            for (var i = index - 1; i >= 0; i--)
            {
                var prev = siblings[i];
                if (prev is IStatement prevStatement)
                    return prevStatement;
            }

            return null;
        }

        return null;
    }

    internal static string FormatPair(string left, string right)
        => $"{left}\n{right}";

    /// <summary>
    /// Nulls are dropped. The range spans the first node's StartOffset to the last node's EndOffset
    /// in the order given, without sorting; no nodes give the default TextRange.
    /// </summary>
    public static TextRange NodesRange(IEnumerable<AstNode> nodesEnum)
    {
        var nodes = nodesEnum.Where(a => a is not null).ToArray();
        if (nodes.Length == 0) return default;

        var first = nodes[0];
        var last = nodes[nodes.Length - 1];
        return new TextRange(first.StartOffset, last.EndOffset);
    }

    /// <summary>
    /// Walks descendants depth-first: each match comes before the matches inside it, and node
    /// itself is never included.
    /// </summary>
    public static T[] FindNodes<T>(AstNode node) where T : AstNode
    {
        var list = new List<T>();
        var children = node.DirectNonNullChildrenIncludingLists();
        foreach (var child in children)
        {
            if (child is T typed)
                list.Add(typed);

            list.AddRange(FindNodes<T>(child));
        }

        return list.ToArray();
    }

    internal static string ApplyEditsDescending(string text, IEnumerable<(TextRange, string)> replacements)
    {
        var sortedByOffsetDesc = replacements
            .OrderByDescending(a => a.Item1.Offset);

        // Insert by descending ranges. When using an asc order, replacing a range, may alter next ranges, depending on whether
        // the replaced range length differed in size to the original.
        var result = new StringBuilder(text);
        // Example on "abcdef" with edits (offset 1, length 1, "XYZ") and (offset 4, length 1, ""):
        // 'e' is removed first, giving "abcdf", then 'b' is replaced, giving "aXYZcdf".
        foreach (var (textRange, content) in sortedByOffsetDesc)
        {
            result.Remove(textRange.Offset, textRange.Length);
            result.Insert(textRange.Offset, content);
        }

        return result.ToString().NormalizeLineEndingsAs(text);
    }

    /// <summary>
    /// Returns how many query files became steps. Files are found recursively in Directory.GetFiles
    /// order and read lazily as the loop runs. Lines starting with -- after leading whitespace are
    /// dropped, and the rest are joined and trimmed.
    /// </summary>
    internal static int WriteScriptBatches(string path, string outputDirectory, string outputFileName, string suffix, int chunkSize)
    {
        var ctx = new BatchState
        {
            OutputFileName = outputFileName,
            suffix = suffix,
            OutputDirectory = outputDirectory
        };

        var files = Directory.GetFiles(path, "*.txt", SearchOption.AllDirectories)
            .Select(static a =>
            {
                var lines = File.ReadAllLines(a)
                    .Where(b => !b.TrimStart().StartsWith("--"));
                var content = string.Join('\n', lines).Trim();
                return (Path.GetFileName(a), content);
            });

        // Keeps the dot-separated parts from "Export" on, so "app.Export.Sales" gives
        // "Export.Sales"; with no "Export" part, Skip(-1) keeps every part.
        var directoryParts = ctx.OutputDirectory.Split('.');
        ctx.SubSchema = string.Join('.', directoryParts.Skip(Array.IndexOf(directoryParts, "Export")));
        ctx.ChunkSb = new StringBuilder();
        ctx.QueryCount = 0;
        ctx.Index = 0;

        var directoryQueriesCount = 0;
        CombineDirectoryAppendHeader(ref ctx);

        foreach (var (name, query) in files)
        {
            // directoryQueriesCount keeps numbering across chunks, while QueryCount counts only
            // the current chunk.
            var filePartName = Path.GetFileNameWithoutExtension(name).Capitalize();
            ctx.ChunkSb.AppendLine($"""
                                   BRINENOR STEP "{filePartName}:{directoryQueriesCount + 1}";
                                   {query};
                                   """);
            ctx.ChunkSb.AppendLine();
            directoryQueriesCount++;
            ctx.QueryCount++;

            // The piece count is the number of semicolons plus one. With an empty suffix and no
            // ';' inside queries, the header adds one semicolon and each query adds two. So with
            // chunkSize 10 the fifth query makes 12 pieces and triggers a flush.
            if (ctx.ChunkSb.ToString().Split(';').Length > chunkSize)
                CombineDirectoryFlushChunk(ref ctx);
        }

        CombineDirectoryFlushChunk(ref ctx);
        return directoryQueriesCount;
    }

    /// <summary>
    /// Negative offsets are clamped to 0, and an offset past the end makes Substring throw. The
    /// split keeps empty entries, so extra spaces count as words.
    /// </summary>
    static string SourceExcerpt(string text, long offset, int wordCount)
    {
        offset = Math.Max(0L, offset);
        text = text.Substring((int)offset);
        var words = text.Replace('\n', ' ').Split(" ", StringSplitOptions.None);
        if (words.Length <= wordCount)
            return string.Join(' ', words);

        return string.Join(' ', words[..wordCount]);
    }

    /// <summary>
    /// Zero errors give an empty string; three give "3 errors found, first is: " plus the first
    /// error's description.
    /// </summary>
    public static string DescribeFirstError(IReadOnlyCollection<TextRange> errors, string sqlScript) => errors.Count switch
    {
        > 1 => $"{errors.Count} errors found, first is: {DescribeSyntaxError(errors.First(), sqlScript)}",
        1 => DescribeSyntaxError(errors.First(), sqlScript),
        _ => string.Empty
    };

    static int LineNumberAt(string text, long offset)
        => text.Take((int)Math.Clamp(offset, 0L, text.Length)).Count(c => c == '\n') + 1;

    public static string DescribeSyntaxError(TextRange error, string sqlScript)
    {
        return $"""
                Error found at:
                Line {LineNumberAt(sqlScript, error.Offset)} :
                {TextRange.AsLines(sqlScript, error)}
                Source :
                {SourceExcerpt(sqlScript, error.Offset, 10)}
                """;
    }

    /// <summary>
    /// Counts '\n' plus one, so "a\nb\n" gives 3.
    /// </summary>
    public static int TotalLinesOfCode(string sql)
        => sql.Split('\n').Length;

    public static int NonEmptyLinesOfCode(string sql)
        => sql.Split('\n').Count(a => !string.IsNullOrWhiteSpace(a));

    /// <summary>
    /// When errors are flagged but none are listed, it describes the first statement whose inner
    /// unit has errors, recursively and with the internal prefix, still against this script. Only
    /// the first listed error is shown.
    /// </summary>
    public static string SyntaxErrorDescription(BaseCompilationUnit unit, string script, bool internalUnit = false)
    {
        if (!unit.HasSyntaxErrors)
            return string.Empty;

        if (unit.SyntaxErrors.Count == 0)
        {
            var first = unit.Statements.OfType<IHaveInnerCompilationUnit>()
                .FirstOrDefault(static a => a.InnerCompilationUnit.HasSyntaxErrors);
            if (first is null) return string.Empty;

            return SyntaxErrorDescription(first.InnerCompilationUnit, script, true);
        }

        var error = unit.SyntaxErrors.First();
        var part = internalUnit ? "Internal syntax error found: " : string.Empty;
        return $"""
                {part}given syntax error at:
                Line {LineNumberAt(script, error.Offset)} :
                {TextRange.AsLines(script, error)}
                Source :
                {SourceExcerpt(script, error.Offset, 10)}
                """;
    }

    public static void ThrowTranspilationNotImplemented(string message)
        => throw new TranspilationException($"Not implemented: {message}");

    /// <summary>
    /// The first chunk is named "&lt;OutputFileName&gt;1", and suffix follows the start step's ';'
    /// on the same line.
    /// </summary>
    static void CombineDirectoryAppendHeader(ref BatchState ctx)
    {
        ctx.ChunkName = $"{ctx.OutputFileName}{ctx.Index + 1}";
        ctx.ChunkSb.AppendLine($$"""
                                 /*
                                    {{ctx.SubSchema}} schema version export script - Brinenor
                                  */
                                 BRINENOR STEP "{{ctx.ChunkName}}:start";{{ctx.suffix}}
                                 """);
    }

    /// <summary>
    /// Skips an empty chunk, so an unused header is never written. Otherwise it adds the end step,
    /// writes or overwrites &lt;ChunkName&gt;.sql, clears the buffer and starts the next header, so
    /// the buffer always opens with a header.
    /// </summary>
    static void CombineDirectoryFlushChunk(ref BatchState ctx)
    {
        if (ctx.QueryCount == 0)
            return;

        ctx.ChunkSb.AppendLine("BRINENOR STEP \"end\";");
        File.WriteAllText(Path.Join(ctx.OutputDirectory, ctx.ChunkName + ".sql"), ctx.ChunkSb.ToString());

        ctx.ChunkSb.Clear();
        ctx.QueryCount = 0;

        ctx.Index++;
        CombineDirectoryAppendHeader(ref ctx);
    }

    /// <summary>
    /// Passed by ref so the helpers' changes to Index, QueryCount and ChunkName persist for the
    /// caller.
    /// </summary>
    struct BatchState
    {
        public string ChunkName;
        public string OutputFileName;
        public int Index;
        public StringBuilder ChunkSb;
        public string SubSchema;
        public string suffix;
        public int QueryCount;
        public string OutputDirectory;
    }
}
