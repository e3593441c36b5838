/*
 * Represents a BULK INSERT statement: the target table or view, the data file literal and an array
 * of options, all set in an initializer and linked back to the statement. AcceptChildren visits
 * them in that order, skipping nulls.
 */
using System.Diagnostics.CodeAnalysis;
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Класс узла оператора BULK INSERT.
/// </summary>
public sealed class BulkInsert : Statement
{
    private FullName? _tableOrViewName;
    private StringLiteral? _dataFile;
    /// <summary>
    /// Starts as an empty array, so an initializer that leaves Options out still yields an empty
    /// list rather than null; passing null explicitly replaces it, which is why traversal checks
    /// for null.
    /// </summary>
    private BulkInsertOption[] _options = Array.Empty<BulkInsertOption>();

    /// <summary>
    /// Имя таблицы или представления
    /// </summary>
    [Child]
    public required FullName? TableOrViewName
    {
        get => _tableOrViewName;
        init
        {
            _tableOrViewName = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Имя файла, из которого будут получены данные
    /// </summary>
    [Child]
    public required StringLiteral? DataFile
    {
        get => _dataFile;
        init
        {
            _dataFile = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Параметры выполнения оператора
    /// </summary>
    [Child]
    public required BulkInsertOption[] Options
    {
        get => _options;
        init
        {
            _options = value;
            if (value != null)
            {
                // Null options stay in the array but are neither linked nor visited.
                foreach (var option in value)
                {
                    option?.SetParentNode(this);
                }
            }
        }
    }

    /// <summary>
    /// Because this constructor counts as setting required members, any property can be left out of
    /// the initializer.
    /// </summary>
    [SetsRequiredMembers]
    public BulkInsert(TextRange textRange)
        : base(textRange)
    {
    }

    public override string NodeName => "массовая_вставка";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableOrViewName != null)
        {
            visitor.Visit(TableOrViewName);
        }
        if (DataFile != null)
        {
            visitor.Visit(DataFile);
        }
        if (Options != null)
        {
            foreach (var option in Options)
            {
                if (option != null)
                {
                    visitor.Visit(option);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
