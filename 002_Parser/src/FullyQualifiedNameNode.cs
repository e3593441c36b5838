/*
 * Names a database object in up to four parts, server, database, schema and object, each a
 * SimpleName child. Only the object part is required: binding info, resolution state and the
 * combined Meta.FullyQualifiedName all read it without a null check. The other parts are optional
 * and count as empty strings in the combined name. Factories build one-part or schema-qualified
 * names with an empty text range, or a one-part name from the current token.
 */
using Parser.Base;

internal sealed class FullyQualifiedNameNode : SqlExpression, Parser.Base.Interfaces.Ast.IFullName, Parser.Base.Interfaces.INameNode
{
   /// <summary>
   /// Built on the first read of FullName2 and never rebuilt, so parts assigned after that read are
   /// not reflected in it.
   /// </summary>
   private Meta.FullyQualifiedName _fullName;
   private SimpleName _server;
   private SimpleName _database;
   private SimpleName _schema;
   private SimpleName _object;

   public FullyQualifiedNameNode(
      TextRange textRange) : base(textRange)
   {
   }

   internal FullyQualifiedNameNode(
      SimpleName server,
      SimpleName database,
      SimpleName schema,
      SimpleName objectName,
      TextRange textRange) : this(textRange)
   {
      Initialize(server, database, schema, objectName);
   }

   /// <summary>
   /// objectName must not be null, since its TextRange is read before anything else.
   /// </summary>
   public FullyQualifiedNameNode(
      SimpleName objectName) : this(objectName.TextRange)
   {
      ObjectIdentifier = objectName;
      ObjectIdentifier.SetParentNode(this);
   }

   [Child] internal SimpleName ServerIdentifier
   {
      get => _server;
      set
      {
         _server = value;
         value?.SetParentNode(this);
      }
   }

   [Child] internal SimpleName DatabaseIdentifier
   {
      get => _database;
      set
      {
         _database = value;
         value?.SetParentNode(this);
      }
   }

   [Child] internal SimpleName SchemaIdentifier
   {
      get => _schema;
      set
      {
         _schema = value;
         value?.SetParentNode(this);
      }
   }

   [Child] internal SimpleName ObjectIdentifier
   {
      get => _object;
      set
      {
         _object = value;
         value?.SetParentNode(this);
      }
   }

   /// <summary>
   /// Assigns all four parts; server, database and schema may be null, but objectName must not be,
   /// because its SetParentNode call has no null check.
   /// </summary>
   internal void Initialize(
      SimpleName server,
      SimpleName database,
      SimpleName schema,
      SimpleName objectName)
   {
      ServerIdentifier = server;
      DatabaseIdentifier = database;
      SchemaIdentifier = schema;
      ObjectIdentifier = objectName;
      ServerIdentifier?.SetParentNode(this);
      DatabaseIdentifier?.SetParentNode(this);
      SchemaIdentifier?.SetParentNode(this);
      ObjectIdentifier.SetParentNode(this);
   }

   /// <summary>
   /// Builds a one-part name whose text and range both come from the semantic's current token.
   /// </summary>
   internal static FullyQualifiedNameNode FromToken(
      BaseSemantic semantic)
   {
      TextRange textRange = semantic.Token.TextRange;
      return new FullyQualifiedNameNode(new SimpleName(semantic.GetText(textRange), textRange));
   }

   /// <summary>
   /// Absent server, database or schema parts become empty strings; a name with only schema and
   /// object set combines as empty, empty, schema, object.
   /// </summary>
   public Meta.FullyQualifiedName FullName2
      => _fullName ??= new Meta.FullyQualifiedName(
         ServerIdentifier?.Name ?? string.Empty,
         DatabaseIdentifier?.Name ?? string.Empty,
         SchemaIdentifier?.Name ?? string.Empty,
         ObjectIdentifier.Name);

   public Parser.Base.Interfaces.Ast.IIdentifier GetDatabase()
      => DatabaseIdentifier;

   public Parser.Base.Interfaces.Ast.IIdentifier GetSchema()
      => SchemaIdentifier;

   public Parser.Base.Interfaces.Ast.IIdentifier GetObject()
      => ObjectIdentifier;

   public bool HasDatabase()
      => DatabaseIdentifier != null;

   public bool HasSchema()
      => SchemaIdentifier != null;

   public string GetSchemaName4()
      => SchemaIdentifier?.Name ?? string.Empty;

   /// <summary>
   /// Compares the object part's name with a fixed resolved string using C# string equality, which
   /// is ordinal and case-sensitive.
   /// </summary>
   public bool IsStar
      => ObjectIdentifier.Name == StringResolver.GetString(-322505900);

   public string GetObjectName4()
      => ObjectIdentifier.Name;

   public string AsString
      => $"{FullName2}";

   /// <summary>
   /// Joins Parent3, Parent2, Parent and Name of FullName2 with the resolved separator, then strips
   /// leading '.' characters from the result.
   /// </summary>
   public string ToDottedName()
   {
      string separator = StringResolver.GetString(-322504098);
      return $"{FullName2.Parent3}{separator}{FullName2.Parent2}{separator}{FullName2.Parent}{separator}{FullName2.Name}"
         .TrimStart('.');
   }

   /// <summary>
   /// Binding state lives on the object part alone: Info, AssignInfo, IsResolved and ResolveObject
   /// all forward to ObjectIdentifier.
   /// </summary>
   public Parser.Base.Binding.ContextInfo Info
      => ObjectIdentifier.Info;

   public void AssignInfo(Parser.Base.Binding.ContextInfo info)
   {
      ObjectIdentifier.AssignInfo(info);
   }

   public bool IsResolved
      => ObjectIdentifier.IsResolved;

   internal void ResolveObject(ResolvedKind kind, ContextType contextType)
   {
      ObjectIdentifier.AssignInfo(new Parser.Base.Binding.ContextInfo(ObjectIdentifier, kind, contextType));
   }

   public override string ToString()
      => $"{StringResolver.GetString(-322536352)}{FullName2}";

   /// <summary>
   /// Object initializers go through the property setters, so the created names get the new node as
   /// their parent.
   /// </summary>
   internal static FullyQualifiedNameNode CreateFromObject(
      string objectName)
      => new(TextRange.Empty)
      {
         ObjectIdentifier = SimpleName.Create(objectName)
      };

   internal static FullyQualifiedNameNode CreateFromSchemaObject(
      string schemaName,
      string objectName)
      => new(TextRange.Empty)
      {
         ObjectIdentifier = SimpleName.Create(objectName),
         SchemaIdentifier = SimpleName.Create(schemaName)
      };

   public override string NodeName => StringResolver.GetString(-322513690);

   /// <summary>
   /// Parts are visited in the order server, database, schema, object, skipping any that are
   /// absent.
   /// </summary>
   public override void AcceptChildren<TVisitor>(
      ref TVisitor visitor)
   {
      if (ServerIdentifier is not null)
      {
         visitor.Visit(ServerIdentifier);
      }

      if (DatabaseIdentifier is not null)
      {
         visitor.Visit(DatabaseIdentifier);
      }

      if (SchemaIdentifier is not null)
      {
         visitor.Visit(SchemaIdentifier);
      }

      if (ObjectIdentifier is not null)
      {
         visitor.Visit(ObjectIdentifier);
      }

      base.AcceptChildren<TVisitor>(ref visitor);
   }
}
