/*
 * A Db2 CREATE SCHEMA: the schema name, the AUTHORIZATION owner, the data capture clause and the schema's own statements. ToOmniCreateSchema keeps the names.
 */
using Parser.Base;
using Parser.Db2;

/// <summary>
/// Holds a Db2 CREATE SCHEMA as parented children: schema and owner identifiers, a data capture
/// clause and a nested statement list. Traversal visits them in that order, skipping unset ones and
/// null statements. The neutral form drops the data capture clause and the nested statements.
/// </summary>
internal sealed class CreateSchemaStatement : Parser.Db2.Ast.Statement
{
    private IdentifierExpression _schemaNameNode;
    private IdentifierExpression _ownerNameNode;
    private DataCaptureClause _body;
    private OwnedList<Parser.Db2.Ast.Statement> _statements;

    public CreateSchemaStatement(TextRange range) : base(range)
    {
    }

    [Child]
    internal IdentifierExpression SchemaNameNode
    {
        get => _schemaNameNode;
        set
        {
            _schemaNameNode = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierExpression OwnerNameNode
    {
        get => _ownerNameNode;
        set
        {
            _ownerNameNode = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal DataCaptureClause Body
    {
        get => _body;
        set
        {
            _body = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Reading this allocates the list, and AcceptChildren reads it through the property, so every
    /// traversal leaves an empty list behind even for a schema with no statements.
    /// </summary>
    [Child]
    internal OwnedList<Parser.Db2.Ast.Statement> Statements => _statements ??= new OwnedList<Parser.Db2.Ast.Statement>(this);

    /// <summary>
    /// A missing schema or owner node yields a null name through the null-conditional calls rather
    /// than an exception.
    /// </summary>
    internal Parser.Omni.Ast.CreateSchema ToOmniCreateSchema() => new(TextRange)
    {
        SchemaName = SchemaNameNode?.ToOmniIdentifier(),
        OwnerName = OwnerNameNode?.ToOmniIdentifier(),
    };

    public override string NodeName => nameof(CreateSchemaStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (SchemaNameNode != null)
            visitor.Visit(SchemaNameNode);
        if (OwnerNameNode != null)
            visitor.Visit(OwnerNameNode);
        if (Body != null)
            visitor.Visit(Body);
        foreach (var item in Statements)
            if (item != null)
                visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
