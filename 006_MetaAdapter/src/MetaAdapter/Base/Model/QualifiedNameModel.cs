/*
 * Holds the parts of a qualified object name, from Parent3 down to Name, with a database alias and
 * a file path, and converts both ways with the core QualifiedName. Every setter stores an empty
 * string as null, so the record's generated equality treats "" and null alike. The mixed ==
 * operators compare a model with a QualifiedName by hash value.
 */
using System;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Text;
using Meta;
using Util.Json.Attributes;

namespace MetaAdapter.Base.Model;

[ToJson(IgnoreEmptyNotNullString = true)]
[DebuggerDisplay("{debuggerDisplay,nq}")]
public record QualifiedNameModel
{
    public QualifiedNameModel(string name) => Name = name;

    private string name;
    
    public string Name
    {
        get => name;
        set => name = GetPropertyValue(value);
    }
    
    private string databaseAlias;
    
    public string DatabaseAlias
    {
        get => databaseAlias;
        set => databaseAlias = GetPropertyValue(value);
    }
    
    private string filePath;
    
    public string FilePath
    {
        get => filePath;
        set => filePath = GetPropertyValue(value);
    }
    
    private string parent3;
    
    public string Parent3
    {
        get => parent3;
        set => parent3 = GetPropertyValue(value);
    }
    
    private string parent2;
    
    public string Parent2
    {
        get => parent2;
        set => parent2 = GetPropertyValue(value);
    }
    
    private string parent;
    
    public string Parent
    {
        get => parent;
        set => parent = GetPropertyValue(value);
    }

    /// <summary>
    /// Only exactly empty text becomes null, and whitespace is kept as given.
    /// </summary>
    private static string GetPropertyValue(string value) => value == string.Empty ? null : value;
    
    [return: NotNullIfNotNull("item")]
    public static implicit operator QualifiedName(QualifiedNameModel item)
    {
        return item is not null
            ? new QualifiedName
            {
                Name = item.Name,
                Parent = item.Parent,
                Parent2 = item.Parent2,
                Parent3 = item.Parent3,
                FilePath = item.FilePath,
                DatabaseAlias = item.DatabaseAlias
            }
            : null;
    }

    [return: NotNullIfNotNull("item")]
    public static implicit operator QualifiedNameModel(QualifiedName item)
    {
        if (item == (QualifiedName)null)
        {
            return null;
        }

        // Both the constructor and the initializer go through the setter, so an empty source Name
        // still ends up as null.
        return new QualifiedNameModel(item.Name)
        {
            Name = item.Name,
            Parent = item.Parent,
            Parent2 = item.Parent2,
            Parent3 = item.Parent3,
            FilePath = item.FilePath,
            DatabaseAlias = item.DatabaseAlias
        };
    }

    public static bool operator ==(QualifiedNameModel item1, QualifiedName item2)
    {
        // A null on either side gives false, even when both are null, and != then gives true.
        if (item1 is null || item2 is null)
        {
            return false;
        }

        // Equality holds only when the QualifiedName's GetHashCode equals the combined hash of
        // DatabaseAlias, Parent2, Parent and Name, in that order. Parent3 and FilePath take no
        // part.
        return HashCode.Combine(item1.DatabaseAlias, item1.Parent2, item1.Parent, item1.Name) == item2.GetHashCode();
    }

    public static bool operator ==(QualifiedName item1, QualifiedNameModel item2)
    {
        if (item1 is null || item2 is null)
        {
            return false;
        }

        return HashCode.Combine(item2.DatabaseAlias, item2.Parent2, item2.Parent, item2.Name) == item1.GetHashCode();
    }

    public static bool operator !=(QualifiedNameModel item1, QualifiedName item2) => !(item1 == item2);

    public static bool operator !=(QualifiedName item1, QualifiedNameModel item2) => !(item1 == item2);

    /// <summary>
    /// {this} calls ToString, so the alias is put before the full joined name, and then leading '.'
    /// characters are trimmed.
    /// </summary>
    public string AliasedName => $"{DatabaseAlias}{StringResolver.GetString(1332342697)}{this}".TrimStart('.');

    /// <summary>
    /// Null parts render as empty text, and TrimStart removes any '.' characters at the start of
    /// the joined result.
    /// </summary>
    public override string ToString() => $"{Parent3}{StringResolver.GetString(1332342697)}{Parent2}{StringResolver.GetString(1332342697)}{Parent}{StringResolver.GetString(1332342697)}{Name}".TrimStart('.');

    private string debuggerDisplay => $"{StringResolver.GetString(1332242264)}{ToString()}";
}
