/*
 * Normalizes folder strings and classifies path text as URI-like, relative or rooted.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using Util.Extensions;

internal static class PathHelper
{
    /// <summary>
    /// Turns backslashes into slashes, then strips leading and trailing slashes: "\a\b\" becomes
    /// "a/b"; null stays null.
    /// </summary>
    public static string NormalizeFolderPath([NotNullIfNotNull(nameof(folderPath))] string? folderPath) => folderPath?.Replace('\\', '/').Trim(trimChar: '/');

    /// <summary>
    /// Trims dots first, then slashes, so "./x/" and "../x" both become "x"; null becomes empty.
    /// </summary>
    public static string TrimPathSegments(string? folderPath) => folderPath?.Trim(trimChar: '.').Trim(trimChar: '/') ?? string.Empty;

    public static bool IsRelativeLocation(string path) => !IsUrlLike(path);

    /// <summary>
    /// A leading "/" counts as URI-like; otherwise the text must parse as an absolute URI, which
    /// includes drive paths such as "C:\x" read as file URIs.
    /// </summary>
    public static bool IsUrlLike(string path)
    {
        if (path.StartsWithSimple("/"))
            return true;

        return Uri.TryCreate(path, UriKind.RelativeOrAbsolute, out var streamPath) && streamPath.IsAbsoluteUri;
    }

    public static bool IsValidUri(string? uriPath)
    {
        return uriPath.HasContent() && Uri.TryCreate(uriPath, UriKind.RelativeOrAbsolute, out var streamPath) && streamPath.IsAbsoluteUri;
    }

    /// <summary>
    /// Requires a rooted path with no invalid characters whose root is more than the bare
    /// separator, so "C:\data" passes on Windows while "\data" there, or "/data" on Unix, fails.
    /// </summary>
    public static bool IsRootedPath(string? data)
    {
        return data.HasContent() && data.IndexOfAny(Path.GetInvalidPathChars().ToArray()) == -1 && Path.IsPathRooted(data) && !Path.GetPathRoot(data).EqualsSimple(Path.DirectorySeparatorChar.ToString());
    }
}
