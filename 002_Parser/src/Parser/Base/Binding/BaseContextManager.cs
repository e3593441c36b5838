/*
 * Stores declared database objects keyed by fully qualified name and resolves lookups against
 * them. Every declaration passes through RegisterObject, which fills a mutable dictionary until
 * Freeze replaces it with a frozen one. After that, any registration throws, so all declarations
 * must come before Freeze. Lookups check the frozen map first and fall back to the writable one,
 * since only one of them is in use at a time. FindObject tries a linked database for names with a
 * foreign database part, then this context, then the parent chain, and finally retries with the
 * default schema filled in.
 */
using System.Collections.Frozen;
using Meta;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;

namespace Parser.Base.Binding;

/// <summary>
/// Represents a context for managing and resolving database objects, including tables, views, procedures, functions,
/// triggers, and types, with support for hierarchical scoping and delimited identifiers.
/// </summary>
public partial class BaseContextManager
{
    private readonly Scope _scope;

    /// <summary>
    /// Holds declarations until Freeze; it stays null until the first registration and is set back
    /// to null by Freeze.
    /// </summary>
    private Dictionary<FullyQualifiedName, ContextInfo>? _writable;
    /// <summary>
    /// Non-null once frozen; its presence is what makes RegisterObject throw.
    /// </summary>
    private FrozenDictionary<FullyQualifiedName, ContextInfo>? _frozen;

    /// <summary>
    /// Contexts of other databases, keyed by the database name each one had when Link was called.
    /// </summary>
    private      Dictionary<string, BaseContextManager>? _linked;
    private readonly BaseContextManager?                 _parentContext;

    private readonly IdentifierComparisonMode _nameComparisonMode;
    private readonly ISemanticSqlEngine       _engine;

    /// <summary>
    /// Used to qualify names that have no schema part; when it is empty, unqualified names get an
    /// empty schema part.
    /// </summary>
    private string _defaultSchema;

    /// <summary>
    /// Name of this database; FindObject sends a name whose database part differs from it to a
    /// linked context.
    /// </summary>
    private string _dbName        = string.Empty;

    protected BaseContextManager(ISemanticSqlEngine engine, IdentifierComparisonMode cmpMode, string defaultSchema = "")
    {
        _scope = new( null, null, engine );

        _engine               = engine;
        _nameComparisonMode   = cmpMode;

        SetupDefaultSchema( defaultSchema );
    }

    /// <summary>
    /// The child copies the parent's engine, comparison mode and default schema at construction, so
    /// a later SetDefaultSchema on the parent does not reach the child.
    /// </summary>
    protected BaseContextManager( BaseContextManager parent )
        : this( parent.GetSemanticEngine(), parent.NameComparisonMode, parent.DefaultSchema )
    {
        _parentContext = parent;
    }

    public Scope Scope => _scope;
    /// <summary>
    /// Lists only this context's own objects, not the parent's, and is empty when nothing has been
    /// registered.
    /// </summary>
    public IEnumerable<ContextInfo> Objects => (IEnumerable<ContextInfo>?)_frozen?.Values ?? (IEnumerable<ContextInfo>?)_writable?.Values ?? [];

    internal int           CountObjects()      => _frozen?.Count ?? _writable?.Count ?? 0;
    internal bool          HasLinkedContexts() => _linked is { Count: > 0 };

    internal BaseContextManager? ParentContext                  => _parentContext;
    protected IdentifierComparisonMode   NameComparisonMode                  => _nameComparisonMode;
    internal ISemanticSqlEngine          GetSemanticEngine()                 => _engine;

    protected internal string            DefaultSchema                   => _defaultSchema;

    private void SetupDefaultSchema( string defaultSchema ) => _defaultSchema = defaultSchema;

    /// <summary>
    /// Returns this context's objects of the given type followed by those of each ancestor, nearest
    /// first; the Cast throws if a stored construct does not implement T.
    /// </summary>
    protected T[] GetObjects<T>( ContextType type )
    {
        var result = SelectByContextType( type ).Select( i => i.Construct ).Cast<T>().ToList();

        if (_parentContext is not null) // look in parent context
            result.AddRange( _parentContext.GetObjects<T>( type ) );

        return result.ToArray();
    }

    public  ICreateTable[]       GetTables()     => GetObjects<                 ICreateTable >( ContextType.Table );
    public  ICreateView[]        GetViews()      => GetObjects<                  ICreateView >( ContextType.View );
    public  ICreateProcedure[]   GetProcedures() => GetObjects<             ICreateProcedure >( ContextType.Procedure );
    public  ICreateFunction[]    GetFunctions()  => GetObjects<               ICreateFunction >( ContextType.Function );
    public  ICreateTrigger[]     GetTriggers()   => GetObjects<                ICreateTrigger >( ContextType.Trigger );
    public  ICreateType[]        GetTypes()      => GetObjects<                   ICreateType >( ContextType.Type );

    internal ICreateTable? FindTable( FullyQualifiedName name )
        => FindObjectConstruct<ICreateTable>( name );

    internal ICreateView? FindView( FullyQualifiedName name )
        => FindObjectConstruct<ICreateView>( name );

    protected ICreateProcedure? FindProcedure( FullyQualifiedName name )
        => FindObjectConstruct<ICreateProcedure>( name );

    internal ICreateFunction? FindFunction( FullyQualifiedName name )
        => FindObjectConstruct<ICreateFunction>( name );

    internal ICreateTrigger? FindTrigger( FullyQualifiedName name )
        => FindObjectConstruct<ICreateTrigger>( name );

    internal ICreateType? FindType( FullyQualifiedName name )
        => FindObjectConstruct<ICreateType>( name );

    /// <summary>
    /// The construct (the declaring statement) of the object the name finds, when it is a T; null
    /// when the name finds nothing or something else.
    /// </summary>
    protected T? FindObjectConstruct<T>( FullyQualifiedName name ) where T : class
        => FindObject( name )?.Construct as T;

    public void SetDefaultSchema( string schema ) => _defaultSchema = schema;
    public void SetDatabaseName( string dbName )  => _dbName        = dbName;

    /// <summary>
    /// Reads each field into a local once, so the null test and the enumeration use the same
    /// dictionary; the result is a materialized array.
    /// </summary>
    internal IEnumerable<ContextInfo> SelectByContextType( ContextType type )
    {
        var frozen = _frozen;
        if (frozen is not null)
            return frozen.Values.Where( info => info.Type == type ).ToArray();

        var writable = _writable;
        if (writable is null)
            return [];

        return writable.Values.Where( info => info.Type == type ).ToArray();
    }

    /// <summary>
    /// Lookup order: when the name has a Parent2 (database) part but no Parent3 part, and that part
    /// differs from this database, only the matching linked context is asked, e.g. db2.dbo.T with
    /// this database db1 is looked up in db2 as dbo.T. Otherwise the name is looked up here, then
    /// in the parent chain, then retried with the default schema.
    /// </summary>
    public ContextInfo? FindObject(FullyQualifiedName name)
    {
       if (!name.HasParent3() && name.HasParent2() 
                              && !name.Parent2.Equals( _dbName, StringComparison.OrdinalIgnoreCase ) 
                              && HasLinkedContexts())
        {
            if (!_linked!.TryGetValue(name.Parent2.ToLowerInvariant(), out var dbEvaluationContext)) return null;
            var ansi = dbEvaluationContext;

            if (ansi == null) throw new Exception( $"context for database {name.Parent2.ToLowerInvariant()} not found or is of incorrect type" );

            // Drops the database part so the linked context sees a schema-qualified name.
            var xFind = new FullyQualifiedName(name.Parent, name.Name);

            return !ansi.TryGetObject(xFind, out var info) ? null : info;
        }

       if (TryGetObject( name, out var value ))
           return value;

       // With no linked databases, a database part cannot select another context, so it is dropped
       // and the lookup retried; for example, x.dbo.T becomes dbo.T.
       if (!HasLinkedContexts() && !name.HasParent3())
       {
           name = new FullyQualifiedName(name.Parent3, string.Empty, name.Parent, name.Name);
       }
       if (TryGetObject( name, out value ))
           return value;

       var parentResult = _parentContext?.FindObject( name );
       if (parentResult != null) return parentResult;

       // An unqualified T with default schema dbo becomes dbo.T and the search restarts; a name
       // that already has a schema comes back unchanged, which ends the recursion with null.
       var defaultSchemaName = ParseDefaultSchema( name );
       return defaultSchemaName == name ? null : FindObject( defaultSchemaName );
   }

    private bool TryGetObject(FullyQualifiedName name, out ContextInfo? info )
    {
        var frozen = _frozen;
        if (frozen is not null)
        {
            if (frozen.TryGetValue( name, out var v ))
            {
                info = v;
                return true;
            }

            info = null;
            return false;
        }

        var writable = _writable;
        if (writable is null)
        {
            info = null;
            return false;
        }

        return writable.TryGetValue( name, out info );
    }

    public ContextInfo? DeclareSubObject( FullyQualifiedName parentName, IIdentifier nameNode, ContextType type )
    {
        var name = BuildQualifiedName( parentName, nameNode.Name );

        return RegisterObject( name, nameNode.Info, nameNode );
    }

    /// <summary>
    /// Gives parentName the default schema when it has none, e.g. parent T with default schema dbo
    /// becomes dbo.T, then joins it with the member name parsed with the engine's delimiters.
    /// </summary>
    internal FullyQualifiedName BuildQualifiedName( FullyQualifiedName parentName, string name )
    {
        if (!parentName.HasParent() && !string.IsNullOrEmpty(_defaultSchema))
        {
            parentName = parentName.WithParent( _defaultSchema );
        }

        // FQN = (parent.)name
        var parsedName = FullyQualifiedName.ParseDelimited(name, _engine.OpeningDelimiter, _engine.ClosingDelimiter);

        var nameCaseSensitive  = FullyQualifiedName.ParsedCaseSensitivity(parentName, NameComparisonMode);

        return new FullyQualifiedName( $"{nameCaseSensitive}.{parsedName}", false );
    }

    public void AddObject(ContextInfo info)
    {
        RegisterObject( info.Name, info, null );
    }

    /// <summary>
    /// Applies the default schema before building the info, so the info's name and the registry key
    /// agree. AssignInfo attaches the info to the node before registration, so the node carries it
    /// even when the name turns out to be a duplicate.
    /// </summary>
    internal ContextInfo DeclareObject( IFullName obj, ContextType type, IObjectDeclaration decl )
    {
        var name = ParseDefaultSchema(obj.FullName2);
        name = name.HasParent() ? name : name.WithParent( DefaultSchema );

        var info = new ContextInfo( name, ResolvedKind.Declaration, type, (AstNode) decl );

        obj.AssignInfo( info );

        if (!name.HasParent() && !string.IsNullOrWhiteSpace( DefaultSchema ))
        {
            name = name.WithParent( DefaultSchema );
        }

        return RegisterObject( name, info, obj );
    }

    internal ContextInfo DeclareQualifiedObject( IFullName obj, QualifiedName name, ContextType type, IObjectDeclaration decl )
    {
        name = name.HasParent() ? name : name.WithParent( DefaultSchema );

        var info = new ContextInfo( name, ResolvedKind.Declaration, type, (AstNode) decl );

        obj.AssignInfo( info );

        if (!name.HasParent() && !string.IsNullOrWhiteSpace( DefaultSchema ))
        {
            name = name.WithParent( DefaultSchema );
        }

        return RegisterObject( name, info, obj );
    }

    /// <summary>
    /// Works like the untyped overload but lets the caller build a ContextInfo subtype; the cast
    /// back holds because RegisterObject either returns the info it was given or throws.
    /// </summary>
    internal TContextInfo DeclareQualifiedObject<TContextInfo>( IFullName obj, QualifiedName name, IObjectDeclaration decl, Func<QualifiedName, ResolvedKind, AstNode?, TContextInfo> maker  )
        where TContextInfo : ContextInfo
    {
        name = name.HasParent() ? name : name.WithParent( DefaultSchema );

        var info = maker( name, ResolvedKind.Declaration, (AstNode) decl );

        obj.AssignInfo( info );

        if (!name.HasParent() && !string.IsNullOrWhiteSpace( DefaultSchema ))
        {
            name = name.WithParent( DefaultSchema );
        }

        return (TContextInfo)RegisterObject( name, info, obj );
    }

    /// <summary>
    /// Stores info under its name with the default schema applied. On a duplicate key the first
    /// entry is kept and the new info is still returned. A full-name or identifier node has its
    /// info marked DuplicateDeclaration, a null node marks nothing, and any other node kind causes
    /// an ArgumentException.
    /// </summary>
    internal ContextInfo RegisterObject(FullyQualifiedName name, ContextInfo info, INameNode? nameNode)
    {
        if (_frozen is not null)
            throw new InvalidOperationException("Context is frozen and cannot be modified.");

        _writable ??= new Dictionary<FullyQualifiedName, ContextInfo>();

        name = ParseDefaultSchema (name);

        if (_writable.TryAdd( name, info ))
            return info;

        var invalidNode = nameNode is not null && nameNode is not (IFullName or IIdentifier);

        if (invalidNode)
        {
            throw new ArgumentException("An object with the same name already exists in this context.");
        }

        nameNode?.Info?.OverrideContextType( ContextType.DuplicateDeclaration );
        return info;
    }

    /// <summary>
    /// Clears the declarations but keeps the dictionary; does nothing once frozen.
    /// </summary>
    public void ResetWritable()
    {
        if (_frozen is not null)
            return;

        _writable?.Clear();
    }

    /// <summary>
    /// Snapshots the writable map, using an empty frozen map if nothing was registered; calling it
    /// again does nothing, and nothing in the class makes the context writable again.
    /// </summary>
    public void Freeze()
    {
        if (_frozen is not null)
            return;

        if (_writable is null)
            _frozen = FrozenDictionary<FullyQualifiedName, ContextInfo>.Empty;
        else
            _frozen = FrozenDictionary.ToFrozenDictionary( _writable );

        _writable = null;
    }

    /// <summary>
    /// When the identifier already has info of the requested type, only its kind is updated;
    /// otherwise a fresh ContextInfo is constructed from the identifier with no declaration node.
    /// </summary>
    public static void ResolveAs(IIdentifier ident, ResolvedKind kind, ContextType type)
    {
        var info = ident.Info;
        if (info is not null && info.Type == type)
        {
            info.AssignKind( kind );
        }
        else
        {
            new ContextInfo( ident, kind, type, null );
        }
    }

    /// <summary>
    /// Returns names that already have a schema unchanged; with an empty DefaultSchema the result
    /// has an empty schema part.
    /// </summary>
    private FullyQualifiedName ParseDefaultSchema(FullyQualifiedName name)
    {
        if (name.HasParent())
            return name;

        return name.WithParent(DefaultSchema ?? string.Empty);
    }

    /// <summary>
    /// Runs both names through ParsedCaseSensitivity under this context's comparison mode and
    /// compares the results.
    /// </summary>
    public bool IsSameIdentifier(string name, IIdentifier identifier)
    {
        var caseSensitive     = FullyQualifiedName.ParsedCaseSensitivity(name, NameComparisonMode);
        var identCaseSensitive = FullyQualifiedName.ParsedCaseSensitivity(identifier.Name, NameComparisonMode);

        return caseSensitive == identCaseSensitive;
    }

    #region Linked Databases

    /// <summary>
    /// Keys the linked context by its current database name, compared in any case; Dictionary.Add
    /// throws if a context with the same name is already linked.
    /// </summary>
    public void Link( BaseContextManager sqlServerContext )
    {
        _linked ??= new(StringComparer.OrdinalIgnoreCase);
        _linked.Add( sqlServerContext._dbName, sqlServerContext );
    }

    public void AddObjects(IReadOnlyCollection<ContextInfo> infos)
    {
        foreach (var info in infos)
            RegisterObject( info.Name, info, null );
    }

    /// <summary>
    /// Registers each object of the given type a second time under ownerSchema.name, so that schema
    /// finds it as well. The matches are copied to a list first because RegisterObject adds to the
    /// dictionary being scanned. Does nothing when nothing is registered or the context is frozen,
    /// since _writable is then null.
    /// </summary>
    public void RegisterOwnerSchemaAlias( string ownerSchema, ContextType type )
    {
        if (_writable is null)
            return;

        var objects = new List<ContextInfo>();

        foreach (var info in _writable.Values)
        {
            if (info.Type == type)
                objects.Add( info );
        }

        foreach (var info in objects)
        {
            RegisterObject( new FullyQualifiedName( ownerSchema, info.Name.Name ), info, null );
        }
    }

    /// <summary>
    /// Looks up the context linked under this database name, in any case; returns null when nothing
    /// is linked or no context matches.
    /// </summary>
    internal BaseContextManager? GetLinkedContext( string lower )
    {
        if (_linked is null)
            return null;

        return _linked.GetValueOrDefault( lower );
    }

    #endregion
}
