/*
 * Describes a sequence by its name, data type, start, increment, optional bounds, cache settings
 * and definition text. The name is init-only, so it comes from a constructor or an object
 * initializer. Every other value can be set after construction.
 */
using System.Diagnostics.CodeAnalysis;
using Meta.Interfaces;

namespace Meta.Model;

public class Sequence : IDatabaseObject
{
    /// <summary>
    /// Leaves Name at its default unless an object initializer supplies it.
    /// </summary>
    public Sequence()
    {
    }

    public Sequence([AllowNull] string name)
    {
        Name = new QualifiedName(name, false);
    }

    /// <summary>
    /// The parent goes into QualifiedName first and the name second.
    /// </summary>
    public Sequence(string parent, [AllowNull] string name)
    {
        Name = new QualifiedName(parent, name);
    }

    public Sequence(QualifiedName name)
    {
        Name = name;
    }

    public QualifiedName Name
    {
        get => _name;
        init => _name = value;
    }

    public ColumnDataType DataType { get => _dataType; set => _dataType = value; }

    public long Start { get => _start; set => _start = value; }

    public long Increment { get => _increment; set => _increment = value; }

    /// <summary>
    /// Min, Max and CacheSize are nullable, so a missing value can be told apart from zero; Start
    /// and Increment always hold a number.
    /// </summary>
    public long? Min { get => _min; set => _min = value; }

    public long? Max { get => _max; set => _max = value; }

    public bool IsCycling { get => _isCycling; set => _isCycling = value; }

    public bool IsCached { get => _isCached; set => _isCached = value; }

    public int? CacheSize { get => _cacheSize; set => _cacheSize = value; }

    public string? Definition { get => _definition; set => _definition = value; }

    public string? DefinitionMapped { get => _definitionMapped; set => _definitionMapped = value; }

    public string ToReport()
    {
        return Definition;
    }

    #region Private

    private readonly QualifiedName _name;
    private ColumnDataType _dataType;
    private long _start;
    private long _increment;
    private long? _min;
    private long? _max;
    private bool _isCycling;
    private bool _isCached;
    private int? _cacheSize;
    private string? _definition;
    private string? _definitionMapped;

    #endregion
}
