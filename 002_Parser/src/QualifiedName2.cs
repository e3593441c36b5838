/*
 * Represents a Db2 name of up to four parts: server, database, schema and object. It converts to
 * and from an Omni FullName, mapping Server to Parent3, Database to Parent2, Schema to Parent and
 * Object to Obj. Every factory that builds a name from tokens parses the whole range as one
 * identifier and stores it in Object alone. Binding info and resolution state are taken from the
 * object part only.
 */
using System.Text;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Omni = Parser.Omni;

internal sealed class QualifiedName2 : Parser.Db2.Ast.Expression, IFullName, INameNode
{
    /// <summary>
    /// This value is built on the first read of FullName2 and never rebuilt. Parts set after that
    /// read are missing from FullName2, AsString and ToString.
    /// </summary>
    private FullyQualifiedName? fqn;

    private IdentifierExpression? server;

    private IdentifierExpression? database; // second part before last dot

    private IdentifierExpression? schema;

    private IdentifierExpression? @object;

    public QualifiedName2(TextRange textRange) : base(textRange)
    {
    }

    public QualifiedName2(
        IdentifierExpression? server,
        IdentifierExpression? database,
        IdentifierExpression? schema,
        IdentifierExpression? obj,
        TextRange textRange) : this(textRange)
    {
        Server = server;
        Database = database;
        Schema = schema;
        Object = obj;
    }

    public QualifiedName2(IdentifierExpression obj) : this(obj.TextRange)
    {
        Object = obj;
    }

    /// <summary>
    /// Object must be set, while missing outer parts become null parents.
    /// </summary>
    internal Omni.Ast.FullName ToOmniFullName()
    {
        return new Omni.Ast.FullName(TextRange)
        {
            Parent3 = Server?.ToOmniIdentifier(),
            Parent2 = Database?.ToOmniIdentifier(),
            Parent = Schema?.ToOmniIdentifier(),
            Obj = Object!.ToOmniIdentifier()
        };
    }

    /// <summary>
    /// A null input gives null. The parts are assigned through the setters, so each converted
    /// identifier is attached to the new node.
    /// </summary>
    internal static QualifiedName2? FromOmniFullName(Omni.Ast.FullName? omniName)
    {
        if (omniName == null)
        {
            return null;
        }

        var ast = new QualifiedName2(omniName.TextRange);
        ast.Server = IdentifierExpression.FromOmniIdentifier(omniName.Parent3);
        ast.Database = IdentifierExpression.FromOmniIdentifier(omniName.Parent2);
        ast.Schema = IdentifierExpression.FromOmniIdentifier(omniName.Parent);
        ast.Object = IdentifierExpression.FromOmniIdentifier(omniName.Obj);
        return ast;
    }

    public override Omni.Ast.Expression AsOmniExpression() => ToOmniFullName();

    [Child]
    internal IdentifierExpression? Server
    {
        get => server;
        set
        {
            server = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierExpression? Database
    {
        get => database;
        set
        {
            database = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierExpression? Schema
    {
        get => schema;
        set
        {
            schema = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierExpression? Object
    {
        get => @object;
        set
        {
            @object = value;
            value?.SetParentNode(this);
        }
    }

    public string? GetSchemaName3() => Schema?.Name;

    public string? GetObjectName3() => Object?.Name;

    public FullyQualifiedName FullName2 =>
        fqn ??= new FullyQualifiedName(Server?.Name, Database?.Name, Schema?.Name, Object?.Name);

    public string AsString => $"{FullName2}";

    public bool HasSchema()
    {
        return Schema != null;
    }

    /// <summary>
    /// The server, database and schema parts stay null, so HasSchema returns false even if the span
    /// contains dots.
    /// </summary>
    internal static QualifiedName2 CreateFromTokenSpan(BaseSemantic bs, int start, int stop)
    {
        TextRange textRange = bs.TokenRange(start, stop);
        QualifiedName2 omniName = new QualifiedName2(textRange);
        omniName.Object = IdentifierExpression.ParseRange(bs, textRange);
        return omniName;
    }
    
    internal static QualifiedName2 CreateFromCurrentToken(BaseSemantic bs)
    {
        TextRange textRange = bs.Token.TextRange;
        QualifiedName2 omniName = new QualifiedName2(textRange);
        omniName.Object = IdentifierExpression.ParseRange(bs, textRange);
        return omniName;
    }
    
    /// <summary>
    /// Takes the next identifier from the semantic stream and wraps it as an object-only name.
    /// </summary>
    internal static QualifiedName2 CreateFromSemantic(BaseSemantic bs)
    {
        return new QualifiedName2(IdentifierExpression.ParseNext(bs));
    }

    public override string ToString() => AsString;

    /// <summary>
    /// Info, AssignInfo and IsResolved all require Object to be set.
    /// </summary>
    public ContextInfo Info => Object!.Info;

    public void AssignInfo(ContextInfo info)
    {
        Object!.AssignInfo(info);
    }

    public bool IsResolved => Object!.IsResolved;

    public IIdentifier? GetDatabase() => Database;

    public IIdentifier? GetSchema() => Schema;

    public IIdentifier? GetObject() => Object;

    public override string NodeName => StringResolver.GetString(-322513690);

    /// <summary>
    /// Parts are visited left to right as written, from server to object, and null parts are
    /// skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Server != null)
        {
            visitor.Visit(Server);
        }

        if (Database != null)
        {
            visitor.Visit(Database);
        }

        if (Schema != null)
        {
            visitor.Visit(Schema);
        }

        if (Object != null)
        {
            visitor.Visit(Object);
        }

        base.AcceptChildren(ref visitor);
    }
}
