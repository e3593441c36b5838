/*
 * Holds one option of a bulk insert. Type names the option; nothing here ties a Type to a
 * particular slot, so any mix of the sixteen single-value slots and the OrderColumns array may be
 * filled, and unused ones stay null. The first six slots take any Expression, the next ten only a
 * StringLiteral. Every slot is init-only and links its value to this option, and AcceptChildren
 * visits the non-null slots in declaration order, OrderColumns last.
 */
using System.Diagnostics.CodeAnalysis;
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Опция для операции массовой вставки.
/// </summary>
public sealed class BulkInsertOption : AstNode
{
    /// <summary>
    /// Readonly and written only by the init accessor of Type, so the option kind is fixed once the
    /// node is built.
    /// </summary>
    private readonly BulkInsertOptionType _type;
    private Expression? _batchSize;
    private Expression? _firstRow;
    private Expression? _kilobytesPerBatch;
    private Expression? _lastRow;
    private Expression? _maxErrors;
    private Expression? _rowsPerBatch;
    private StringLiteral? _codePage;
    private StringLiteral? _dataFileType;
    private StringLiteral? _dataSourceName;
    private StringLiteral? _errorFileDataSourceName;
    private StringLiteral? _fieldQuoteCharacters;
    private StringLiteral? _errorFileName;
    private StringLiteral? _fieldTerminator;
    private StringLiteral? _format;
    private StringLiteral? _formatFilePath;
    private StringLiteral? _rowTerminator;
    /// <summary>
    /// Defaults to an empty array, so leaving OrderColumns out of the initializer gives an empty
    /// list; an explicit null is still allowed.
    /// </summary>
    private OrderedColumn[]? _orderColumns = Array.Empty<OrderedColumn>();

    /// <summary>
    /// Значение параметра
    /// </summary>
    [Child]
    public required Expression? BatchSize
    {
        // Typed as Expression, so the batch size may be any expression rather than only a number
        // literal.
        get => _batchSize;
        init
        {
            _batchSize = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Номер строки, с которой начинается загрузка данных.
    /// </summary>
    [Child]
    public required Expression? FirstRow
    {
        get => _firstRow;
        init
        {
            _firstRow = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Any Expression subtype can be stored here; it is linked to this option on init and is the
    /// third child visited.
    /// </summary>
    [Child]
    public required Expression? KilobytesPerBatch
    {
        get => _kilobytesPerBatch;
        init
        {
            _kilobytesPerBatch = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Конечная строка загрузки
    /// </summary>
    [Child]
    public required Expression? LastRow
    {
        get => _lastRow;
        init
        {
            _lastRow = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Set only in the object initializer; once built, the option cannot be given a different
    /// value.
    /// </summary>
    [Child]
    public required Expression? MaxErrors
    {
        get => _maxErrors;
        init
        {
            _maxErrors = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Last of the six Expression slots; the slots after it accept only StringLiteral nodes.
    /// </summary>
    [Child]
    public required Expression? RowsPerBatch
    {
        get => _rowsPerBatch;
        init
        {
            _rowsPerBatch = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Кодовая таблица данных
    /// </summary>
    [Child]
    public required StringLiteral? CodePage
    {
        // The StringLiteral type means a code page given as a general expression cannot be stored
        // here.
        get => _codePage;
        init
        {
            _codePage = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Тип файла с данными (native, char, widechar, widenative)
    /// </summary>
    [Child]
    public required StringLiteral? DataFileType
    {
        get => _dataFileType;
        init
        {
            _dataFileType = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Источник данных, откуда будут загружены исходные данные. Если не указан,
    /// то будет использоватся источник указанный в DataFile.
    /// </summary>
    [Child]
    public required StringLiteral? DataSourceName
    {
        get => _dataSourceName;
        init
        {
            _dataSourceName = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Источник данных, в который будет записан файл с ошибками.
    /// </summary>
    [Child]
    public required StringLiteral? ErrorFileDataSourceName
    {
        get => _errorFileDataSourceName;
        init
        {
            _errorFileDataSourceName = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Набор символов, указывающих обрамление колонок
    /// </summary>
    [Child]
    public required StringLiteral? FieldQuoteCharacters
    {
        get => _fieldQuoteCharacters;
        init
        {
            _fieldQuoteCharacters = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Separate from ErrorFileDataSourceName above; either may be set without the other.
    /// </summary>
    [Child]
    public required StringLiteral? ErrorFileName
    {
        get => _errorFileName;
        init
        {
            _errorFileName = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Набор символов, указывающих разделение колонок
    /// </summary>
    [Child]
    public required StringLiteral? FieldTerminator
    {
        get => _fieldTerminator;
        init
        {
            _fieldTerminator = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Format and FormatFilePath are independent slots, each visited on its own when non-null.
    /// </summary>
    [Child]
    public required StringLiteral? Format
    {
        get => _format;
        init
        {
            _format = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Файл, в котоом находится информация о формате вставляемых данных.
    /// </summary>
    [Child]
    public required StringLiteral? FormatFilePath
    {
        get => _formatFilePath;
        init
        {
            _formatFilePath = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Last single-value slot; its value is visited just before the order columns.
    /// </summary>
    [Child]
    public required StringLiteral? RowTerminator
    {
        get => _rowTerminator;
        init
        {
            _rowTerminator = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Each non-null column is linked to this option; null entries stay in the array but are
    /// skipped in traversal.
    /// </summary>
    [Child]
    public required OrderedColumn[]? OrderColumns
    {
        get => _orderColumns;
        init
        {
            _orderColumns = value;
            if (value != null)
            {
                foreach (var column in value)
                {
                    column?.SetParentNode(this);
                }
            }
        }
    }
    /// <summary>
    /// Тип параметра.
    /// </summary>
    public required BulkInsertOptionType Type
    {
        get => _type;
        init => _type = value;
    }

    /// <summary>
    /// Counts as setting all required members, so new BulkInsertOption(range) with no initializer
    /// gives a node with the default Type, every slot null and OrderColumns empty.
    /// </summary>
    [SetsRequiredMembers]
    public BulkInsertOption(TextRange textRange)
        : base(textRange)
    {
    }

    public override string NodeName => "опция_для_операции_массовой_вставки_BULK INSERT";

    /// <summary>
    /// Visits in field order: six expression slots, ten string slots, then each order column; null
    /// slots and entries are skipped, and base processing runs last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (BatchSize != null)
        {
            visitor.Visit(BatchSize);
        }
        if (FirstRow != null)
        {
            visitor.Visit(FirstRow);
        }
        if (KilobytesPerBatch != null)
        {
            visitor.Visit(KilobytesPerBatch);
        }
        if (LastRow != null)
        {
            visitor.Visit(LastRow);
        }
        if (MaxErrors != null)
        {
            visitor.Visit(MaxErrors);
        }
        if (RowsPerBatch != null)
        {
            visitor.Visit(RowsPerBatch);
        }
        if (CodePage != null)
        {
            visitor.Visit(CodePage);
        }
        if (DataFileType != null)
        {
            visitor.Visit(DataFileType);
        }
        if (DataSourceName != null)
        {
            visitor.Visit(DataSourceName);
        }
        if (ErrorFileDataSourceName != null)
        {
            visitor.Visit(ErrorFileDataSourceName);
        }
        if (FieldQuoteCharacters != null)
        {
            visitor.Visit(FieldQuoteCharacters);
        }
        if (ErrorFileName != null)
        {
            visitor.Visit(ErrorFileName);
        }
        if (FieldTerminator != null)
        {
            visitor.Visit(FieldTerminator);
        }
        if (Format != null)
        {
            visitor.Visit(Format);
        }
        if (FormatFilePath != null)
        {
            visitor.Visit(FormatFilePath);
        }
        if (RowTerminator != null)
        {
            visitor.Visit(RowTerminator);
        }
        if (OrderColumns != null)
        {
            foreach (var column in OrderColumns)
            {
                if (column != null)
                {
                    visitor.Visit(column);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
