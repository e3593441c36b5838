/*
 * Collects the options of one opaque format item: a field terminator, bad, discard and log files,
 * a skip count, an enclosing expression, a records delimiter, a character set, DnsReadBuffers and
 * a field list. Every option is optional and set once. A non-null option is linked to this node
 * when initialized and later visited. The visit follows declaration order, with the field list
 * walked last, element by element, before the base class's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OpaqueFormatSpecItem : AstNode
{
    /// <summary>
    /// FieldTerminator and FieldsEnclosedBy are general expressions, while RecordsDelimiter must be
    /// a string literal node.
    /// </summary>
    private Expression fieldTerminator;

    /// <summary>
    /// The three file options share the DirectoryObjectFile type but sit in separate fields. Their
    /// roles are told apart only by which property holds them.
    /// </summary>
    private DirectoryObjectFile badFile;

    /// <summary>
    /// Skip and DnsReadBuffers are IntegerLiteral nodes, not numbers, so their values are read
    /// through that node.
    /// </summary>
    private IntegerLiteral skip;

    private DirectoryObjectFile discardFile;

    private DirectoryObjectFile logFile;

    private Expression fieldsEnclosedBy;

    private StringLiteral recordsDelimiter;

    private Identifier characterSet;

    private IntegerLiteral dnsReadBuffers;

    private IdentifierWithDataType[] fields;

    public OpaqueFormatSpecItem(TextRange textRange) : base(textRange) { }

    [Child]
    public Expression FieldTerminator
    {
        get => fieldTerminator;
        init
        {
            fieldTerminator = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public DirectoryObjectFile BadFile
    {
        get => badFile;
        init
        {
            badFile = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public IntegerLiteral Skip
    {
        get => skip;
        init
        {
            skip = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public DirectoryObjectFile DiscardFile
    {
        get => discardFile;
        init
        {
            discardFile = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public DirectoryObjectFile LogFile
    {
        get => logFile;
        init
        {
            logFile = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression FieldsEnclosedBy
    {
        get => fieldsEnclosedBy;
        init
        {
            fieldsEnclosedBy = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public StringLiteral RecordsDelimiter
    {
        get => recordsDelimiter;
        init
        {
            recordsDelimiter = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier CharacterSet
    {
        get => characterSet;
        init
        {
            characterSet = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public IntegerLiteral DnsReadBuffers
    {
        get => dnsReadBuffers;
        init
        {
            dnsReadBuffers = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public IdentifierWithDataType[] Fields
    {
        get => fields;
        // The list is stored as given; null entries are neither linked nor visited.
        init
        {
            fields = value;
            if (value != null)
            {
                foreach (IdentifierWithDataType i in value)
                    i?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => nameof(OpaqueFormatSpecItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FieldTerminator != null)
            visitor.Visit(FieldTerminator);
        if (BadFile != null)
            visitor.Visit(BadFile);
        if (Skip != null)
            visitor.Visit(Skip);
        if (DiscardFile != null)
            visitor.Visit(DiscardFile);
        if (LogFile != null)
            visitor.Visit(LogFile);
        if (FieldsEnclosedBy != null)
            visitor.Visit(FieldsEnclosedBy);
        if (RecordsDelimiter != null)
            visitor.Visit(RecordsDelimiter);
        if (CharacterSet != null)
            visitor.Visit(CharacterSet);
        if (DnsReadBuffers != null)
            visitor.Visit(DnsReadBuffers);
        // Fields come after all single options, so visitors see every single option before any
        // field entry.
        if (Fields != null)
        {
            foreach (IdentifierWithDataType child in Fields)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
