/*
 * Statement node combining a key type, kept as a plain field, with four optional children: a key
 * name, a column name, a quoted string value and an options expression. Setters make this node the
 * parent of each assigned child. AcceptChildren visits the children in that order, skipping unset
 * ones, before the base class.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

//Nodo semántico usado para crear Alter Column Master Key
internal sealed class AlterColumnEncryptionKeyStatement : Statement
{
    public AlterColumnEncryptionKeyStatement(TextRange textRange) : base(textRange)
    {

    }
    internal AlterColumnEncryptionKeyType GetKeyType()
    {
        return this.keyType;
    }

    internal void SetKeyType(AlterColumnEncryptionKeyType value)
    {
        keyType = value;
    }

    /// <summary>
    /// The key type is not a child node, so visitors never reach it; it can only be read through
    /// GetKeyType.
    /// </summary>
    private AlterColumnEncryptionKeyType keyType;
    private SimpleName keyName;
    private SimpleName columnName;
    private QuotedStringLiteral value;
    private SqlExpression options;

    [Child]
    internal SimpleName KeyName
    {
        get
        {
            return this.keyName;
        }
        set
        {
            this.keyName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName ColumnName
    {
        get
        {
            return this.columnName;
        }
        set
        {
            this.columnName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral Value
    {
        get
        {
            return this.value;
        }
        set
        {
            // The field must be named through this, because inside the setter the bare name value
            // refers to the parameter.
            this.value = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Options
    {
        get
        {
            return this.options;
        }
        set
        {
            this.options = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "SemanticAlterColumnMasterKey";

    public override
    void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {

        if (this.KeyName != null)
        {

            visitor.Visit(this.KeyName);

        }

        if (this.ColumnName != null)
        {

            visitor.Visit(this.ColumnName);

        }

        if (this.Value != null)
        {

            visitor.Visit(this.Value);

        }

        if (this.Options != null)
        {

            visitor.Visit(this.Options);

        }

        // Base class children are visited last.
        base.AcceptChildren(ref visitor);
    }
}
