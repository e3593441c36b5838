/*
 * Describes how a project replaces its own values for source, target and general options, and
 * reports whether schema mapping was replaced and with what. Each of the three lookups takes an
 * option key and a value passed by reference. It returns whether the key is overridden and may
 * rewrite the value the caller then uses.
 */
namespace Util;

/// <summary>
/// Callers should set the ref value before a lookup, because a ref parameter need not be assigned
/// by an implementation that returns false; in that case the value passed in is the one the
/// operation keeps.
/// </summary>
public interface IProjectOverride
{
    /// <summary>
    /// Gets a value indicating whether the schema mapping was overridden.
    /// </summary>
    /// <value><c>true</c> if the schema mapping was overridden; otherwise, <c>false</c>.</value>
    public bool SchemaMappingOverridden { get; }

    /// <summary>
    /// Gets the type of the schema mapping.
    /// </summary>
    /// <value>The type of the schema mapping.</value>
    public string SchemaMapping { get; }

    /// <summary>
    /// Determines whether <paramref name="key"/> is an override for the source.
    /// </summary>
    /// <param name="key">The property key of the option.</param>
    /// <param name="value">The transformed option that will be used for the operation.</param>
    /// <returns><c>true</c> if overridden; otherwise, <c>false</c>.</returns>
    bool SourceOverridden(string key, ref string value);

    /// <summary>
    /// Determines whether <paramref name="key"/> is an override for the target.
    /// </summary>
    /// <param name="key">The property key of the option.</param>
    /// <param name="value">The transformed option that will be used for the operation.</param>
    /// <returns><c>true</c> if overridden; otherwise, <c>false</c>.</returns>
    bool TargetOverridden(string key, ref string value);

    /// <summary>
    /// Determines whether <paramref name="key"/> is an overriden for generic options.
    /// </summary>
    /// <param name="key">The property key of the option.</param>
    /// <param name="value">The transformed option that will be used for the operation.</param>
    /// <returns><c>true</c> if overridden; otherwise, <c>false</c>.</returns>
    bool OptionOverridden(string key, ref string value);
}
