/*
 * Binds parsed statements to declared objects through a scope chain and a context manager, then
 * reports names that stayed unresolved and rewrites names in the source text using rename or
 * mapping rules. Each Bind overload clears the previous results, binds every declaration header
 * first and every statement body second, and counts exceptions instead of stopping. Lookups try
 * the current scope, then the context manager with the raw name, then the name qualified with the
 * current schema, and some callers add a "dbo" fallback. Unknown and ambiguous references build up
 * in lazily created lists that GetUnresolvedReferences merges with a scan of unresolved name
 * nodes. Rename methods collect (range, replacement) pairs from the bound tree and apply them to
 * the original text in one pass.
 */
using Meta;
using Meta.Interfaces;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Text;
using Util;

namespace Parser.Base.Binding;

/// <summary>
/// Engine-specific binders derive from this class and supply header binding, body binding and
/// child-context entry, while this class keeps the shared scope, the results and the name lookup
/// and rename rules.
/// </summary>
public abstract class BaseBinder : IBinder
{
    private Scope _scope;
    private BaseContextManager _context;
    /// <summary>
    /// Starts empty, so until a derived binder sets it, unqualified names are qualified with an
    /// empty schema.
    /// </summary>
    private string _currentSchema = string.Empty;
    /// <summary>
    /// Stays null until the first unknown is logged, so readers go through Unknowns or check for
    /// null.
    /// </summary>
    protected List<UnknownReference> _unknowns;
    protected List<AmbiguousReference> _ambiguities;
    private IObjectDeclaration _master;
    /// <summary>
    /// Reset to zero by every Bind overload and raised once for each header or body whose binding
    /// threw.
    /// </summary>
    private int _suppressedBindFailures;

    public ISemanticSqlEngine Engine => Context.GetSemanticEngine();
	
    protected Scope Scope { get { return _scope; } set { _scope = value; } }
    public BaseContextManager Context { get { return _context; } protected internal set { _context = value; } }
    /// <summary>
    /// Gives an empty collection while nothing has been logged, so callers never see null.
    /// </summary>
    protected IReadOnlyCollection<UnknownReference> Unknowns => _unknowns ?? [];
    protected IReadOnlyCollection<AmbiguousReference> Ambiguities => _ambiguities ?? [];
    protected IObjectDeclaration Master { get { return _master; } set { _master = value; } }
    protected internal string DefaultSchema => Context.DefaultSchema;
    protected bool HasDefaultSchema => !string.IsNullOrEmpty(DefaultSchema);
    protected internal string CurrentSchema { get { return _currentSchema; } set { _currentSchema = value; } }

	public abstract void BindObjectDeclarationHeader(IObjectDeclaration statement);

	public abstract void BindStatementBody(AstNode statementNode);

	public abstract void EnterChildContext();

	/// <summary>
	/// Searches for a context for a name
	/// </summary>
	/// <param name="name">The name to search for</param>
	/// <returns>The context information for the given name</returns>
	protected ContextInfo? Find(FullyQualifiedName name) => this.Scope.Find(name) ?? FindObject(name);

	
	/// <summary>
	/// An explicit schema in the declared name wins; otherwise the declaration belongs to
	/// CurrentSchema, e.g. "proc1" while CurrentSchema is "sales" gives "sales".
	/// </summary>
	protected string GetObjectSchema(IObjectDeclaration declaration)
	{
		var decls = declaration.DeclaredName.GetSchemaName();
		if (string.IsNullOrEmpty(decls))
		{
			return CurrentSchema;
		}
		return decls;
	}
	/// <summary>
	/// Enters the next outer scope.
	/// </summary>
	protected void PopScope()
	{
		// Scope.Leave supplies the outer scope that becomes current, so each
		// DeclareObjectAndEnterScope must be matched by one call here.
		this.Scope = this.Scope.Leave();
	}
	/// <summary>
	/// Gets the number of per-statement bind failures that have been suppressed
	/// since the last call of <see cref="Bind(BaseCompilationUnit)"/>,
	/// <see cref="Bind(AstNode)"/>, or <see cref="Bind(IReadOnlyList{BaseCompilationUnit})"/>.
	/// A non-zero value indicates that at least one statement was excluded from the reference
	/// graph because an internal binding error was thrown, which in turn can cause false-positive
	/// unknown-object reports downstream.
	/// </summary>
	public int SuppressedBindFailures
	{
		get { return _suppressedBindFailures; }
		protected set { _suppressedBindFailures = value; }
	}
	/// <summary>
	/// Binds a compilation unit
	/// </summary>
	/// <param name="unit">The compilation unit</param>
	/// <returns>True if the unit was bound successfully</returns>
	public bool Bind(BaseCompilationUnit unit)
	{
		// Results are reset before the syntax check, so a unit rejected for syntax errors still
		// leaves empty results and a zero failure count.
		_unknowns?.Clear();
		_ambiguities?.Clear();
		_suppressedBindFailures = 0;

		if (unit.HasSyntaxErrors)
			return false;

		// An existing array is reused as is; any other sequence is copied once, because it is
		// enumerated by both passes.
		var statements = unit.Statements as AstNode[] ?? [.. unit.Statements];

		// All headers are bound before any body, so whatever the header pass registers is
		// available to every body, whatever its position in the unit.
		BindStatementHeaders(statements);

		BindStatementBodies(statements);

		return true;
	}

	/// <summary>
	/// Binds the given parser AST node and its children
	/// </summary>
	/// <param name="statementNode">The top level node to bind (typically a single statement)</param>
	/// <returns>True if binding succeeded without syntax errors</returns>
	public bool Bind(AstNode statementNode)
	{
		// Unlike the unit overloads, this one never checks for syntax errors and always returns
		// true.
		_unknowns?.Clear();
		_ambiguities?.Clear();
		_suppressedBindFailures = 0;

		BindStatementHeaders([statementNode]);

		BindStatementBodies([statementNode]);

		return true;
	}

	/// <summary>
	/// Binds a collection of compilation units.
	/// </summary>
	/// <param name="units">The units to bind</param>
	/// <returns>True if at least one bind succeeded</returns>
	public bool Bind(IReadOnlyList<BaseCompilationUnit> units)
	{
		_unknowns?.Clear();
		_ambiguities?.Clear();
		_suppressedBindFailures = 0;

		// A single unit with syntax errors rejects the whole batch, and nothing is bound.
		if (units.Any(u => u.HasSyntaxErrors))
			return false;

		// The statements of all units are flattened, so the headers of every unit are bound before
		// the body of any unit.
		var statementNodes = units.SelectMany(u => u.Statements).ToArray();

		BindStatementHeaders(statementNodes);

		BindStatementBodies(statementNodes);

		return true;
	}

	/// <summary>
	/// Binds the headers of object declarations, including those that are the then-branch
	/// of an if statement. Suppresses and counts binder exceptions per declaration.
	/// </summary>
	/// <param name="statementNodes">The nodes to bind</param>
	protected virtual void BindStatementHeaders(IEnumerable<AstNode> statementNodes)
	{
		var declarations = new List<IObjectDeclaration>();
		// Top-level declarations are collected first and declarations nested as an if's
		// then-branch after them, so headers are not bound in source order.
		declarations.AddRange(statementNodes.OfType<IObjectDeclaration>());
		// Only the then-branch is looked at; a declaration elsewhere inside an if is not
		// header-bound here.
		declarations.AddRange(statementNodes.OfType<IIfStatement>().Select(s => s.GetThenStatement()).OfType<IObjectDeclaration>());

		foreach (var declaration in declarations)
		{
			try
			{
				BindObjectDeclarationHeader(declaration);
			}
			catch (Exception)
			{
				// The failure is only counted, so the remaining declarations still get their
				// headers bound.
				_suppressedBindFailures++;
			}
		}
	}

	/// <summary>
	/// Binds statement bodies. Suppresses and counts binder exceptions per statement
	/// so that a single buggy intercept doesn't skip subsequent statements.
	/// </summary>
	/// <param name="statementNodes">The nodes to bind</param>
	protected void BindStatementBodies(IEnumerable<AstNode> statementNodes)
	{
		// Arrays and lists take the indexed path; any other sequence is enumerated once.
		if (statementNodes is IReadOnlyList<AstNode> list)
		{
			for (int i = 0; i < list.Count; i++)
			{
				BindSingleStatementSafely(list[i]);
			}
		}
		else
		{
			foreach (AstNode node in statementNodes)
			{
				BindSingleStatementSafely(node);
			}
		}
	}

	/// <summary>
	/// Binds a single statement node via <see cref="BindStatementBody(AstNode)"/>.
	/// Exceptions from binder intercepts are counted but not re-thrown, so remaining
	/// statements still bind and the caller gets a populated reference graph.
	/// </summary>
	/// <param name="node">The node to bind</param>
	private void BindSingleStatementSafely(AstNode node)
	{
		try
		{
			BindStatementBody(node);
		}
		catch (Exception)
		{
			_suppressedBindFailures++;
		}
	}

    /// <summary>
    /// Registers the name qualified with CurrentSchema when it has no schema, e.g. "t1" becomes
    /// "sales.t1", then opens a child of the current scope for the declaration and makes it
    /// current; the caller must later call PopScope.
    /// </summary>
    protected ContextInfo DeclareObjectAndEnterScope(IFullName nameDeclaration, IObjectDeclaration declaration, ContextType type)
	{
		var newContext = Context.DeclareQualifiedObject(nameDeclaration, (QualifiedName)FullyQualifiedName(nameDeclaration.FullName2), type, declaration);
		declaration.AssignScope(this.Scope.Enter((AstNode)declaration));
		this.Scope = declaration.Scope;
		return newContext;
	}

    /// <summary>
    /// The same as DeclareObjectAndEnterScope above for a context of a given kind (a type, ...):
    /// maker builds the info from the qualified name, the resolved kind and the declaring node.
    /// </summary>
    protected TContextInfo DeclareObjectAndEnterScope<TContextInfo>(IFullName nameDeclaration, IObjectDeclaration declaration,
        Func<QualifiedName, ResolvedKind, AstNode?, TContextInfo> maker) where TContextInfo : ContextInfo
	{
		var newContext = Context.DeclareQualifiedObject(nameDeclaration, (QualifiedName)FullyQualifiedName(nameDeclaration.FullName2), declaration, maker);
		declaration.AssignScope(this.Scope.Enter((AstNode)declaration));
		this.Scope = declaration.Scope;
		return newContext;
	}

	/// <summary>
	/// Finds reference to an object
	/// </summary>
	/// Based on case sensitivity of the object, object name could be augmented with current schema name before search
	/// Also override of column resolution from the subqueries cross-scope context to the outer query scope
	/// <param name="qname">Name of the object</param>
	/// <returns>Information of the first context item in the contexts matching name</returns>
    public ContextInfo FindObject(FullyQualifiedName qname)
	{
		// Looked up in this order: the BigQuery INFORMATION_SCHEMA rule, the name as written, then
		// the name with CurrentSchema filled in; e.g. "orders" with CurrentSchema "sales" is tried
		// last as "sales.orders", and the first hit wins.
		ContextInfo sub = FindHelper(qname);
		if (sub != null)
			return sub;

		sub = Context.FindObject(qname);
		if (sub != null)
			return sub;

		var normalized = FullyQualifiedName(qname);
		sub = Context.FindObject(normalized);
		if (sub != null)
			return sub;

		return null;
	}

	/// <summary>
	/// For a name without a schema, the scope and global lookups run first, then explicit
	/// CurrentSchema and "dbo" qualifications, so "t" can resolve to "dbo.t" when nothing else
	/// matches; a qualified name never gets these fallbacks.
	/// </summary>
	internal ContextInfo FindUnqualifiedObject(FullyQualifiedName qname)
	{
		if (!qname.HasParent())
		{
			var info = this.Scope.Find(qname) ?? FindObject(qname);
			if (info == null)
			{
				info = FindObject(qname.WithParent(CurrentSchema)) ?? FindObject(qname.WithParent("dbo"));
			}
			return info;
		}
		return this.Scope.Find(qname) ?? FindObject(qname);
	}

	/// <summary>
	/// Scope entries win, for the name as written and then for the name qualified with
	/// CurrentSchema, before the global lookups are tried for both forms.
	/// </summary>
	internal ContextInfo FindObjectInScopeOrSchema(FullyQualifiedName qname)
	{
		var info = this.Scope.Find(qname);
		if (info == null)
		{
			var fqna = qname.WithParent(CurrentSchema);
			info = this.Scope.Find(fqna) ?? FindObject(qname) ?? FindObject(qname.WithParent(CurrentSchema));
		}
		return info;
	}
	/// <summary>
	/// Finds reference to a sub object from the root
	/// </summary>
	/// <param name="parent">the name of the parent of the sub object</param>
	/// <param name="name">the name of the sub object to find</param>
	/// <returns>information of the first context item of a subobject named name of the parent item</returns>
	public ContextInfo FindSubObject(FullyQualifiedName parent, string name)
	{
		var fqn = FullyQualifiedName(parent);
		var subName = Context.BuildQualifiedName(fqn, name);
		return FindObject(subName);
	}

	/// <summary>
	/// Leaves a name that already has a parent unchanged; e.g. "x" becomes CurrentSchema "s" as
	/// "s.x", while "a.x" stays "a.x".
	/// </summary>
	protected FullyQualifiedName FullyQualifiedName(FullyQualifiedName name)
	{
		if (name.HasParent()) return name;
		return name.WithParent(CurrentSchema);
	}

	/// <summary>
	/// Only for BigQuery and names whose parent is INFORMATION_SCHEMA with no further qualifier, or
	/// INFORMATION_SCHEMA again, the context chain is walked outward and the first context with a
	/// linked INFORMATION_SCHEMA context answers, even when its answer is null.
	/// </summary>
	private ContextInfo FindHelper(FullyQualifiedName qname)
	{
		if (((IEngine)Engine).Type == EngineType.BigQuery)
		{
			if (qname.Parent.EqInsensitive("INFORMATION_SCHEMA".AsSpan()) ||
				qname.Name.ToLower().StartsWith("INFORMATION_SCHEMA"))
			{
				if (!qname.HasParent2() || qname.Parent2.EqInsensitive("INFORMATION_SCHEMA".AsSpan()))
				{
					for (BaseContextManager context = Context;
						context != null;
						context = context.ParentContext)
					{
						var infoSchemaContext = context.GetLinkedContext("INFORMATION_SCHEMA");
						if (infoSchemaContext != null)
						{
							return infoSchemaContext.FindObject(qname);
						}
					}
				}
			}
		}

		return null;
	}

	protected ContextInfo FindInfoIgnoringParent(string objName)
	{
		// Compares only the final name part and ignores case, so "s.T" and "x.t" both match "t";
		// the first match in the scope is returned.
		return this.Scope.FindMatching(info => string.Equals(info.Name.Name, objName, StringComparison.OrdinalIgnoreCase));
	}

	protected internal ContextInfo FindInfo(FullyQualifiedName objName)
	{
		// Scoped entries such as aliases and columns take priority over objects known to the
		// context manager.
		return FindScopedInfo(objName) ?? FindObject(objName);
	}


	/// <summary>
	/// Without linked contexts the outermost qualifier is dropped, so it never blocks a match.
	/// </summary>
	protected ContextInfo FindScopedInfo(FullyQualifiedName objName)
	{
		if (!Context.HasLinkedContexts())
		{
			objName = new FullyQualifiedName(string.Empty, objName.Parent2, objName.Parent, objName.Name);
		}

		if (objName.HasParent2())
		{
			// For names of three or more parts, the first scope entry that GetScopedInfo accepts
			// is taken, and the last part is then looked up as an item of that entry.
			var scopedInfo = this.Scope.FindMatching(info => GetScopedInfo(info) != null);
			if (scopedInfo != null)
				return scopedInfo.FindItem(objName.Name);
		}
		if (!objName.HasParent())
		{
			var info = this.Scope.Find(objName);
			if (info != null)
				return info;
			// A bare name falls back to any scope entry except data set columns, so a column never
			// shadows a table or alias of the same name.
			return this.Scope.FindExcludingTypes(objName, [ContextType.DataSetColumn]);
		}

		// For a two-part name such as "a.c", the qualifier "a" is looked up in scope and "c" is
		// looked up as its item; names whose qualifier still has a parent return null here.
		var partialName = objName.ShiftedRight();
		if (partialName.IsEmpty() || partialName.HasParent()) return null;

		var id = this.Scope.Find(partialName.Name);
		var scopedFn = id?.FindItem(objName.Name);

		if (scopedFn != null) return scopedFn;

		else if (id is { Type: ContextType.DatasetAlias } && id.ReferenceTo is { Type: ContextType.TableSource, ResolvedAs: ResolvedKind.Unresolved, ReferenceTo: null })
		{
			return id.AddItem(new(objName.WithoutParent(), ResolvedKind.Speculative, ContextType.DataSetColumn, null));
		}

		return null;

		// Accepts an alias whose own name equals the qualifier and which holds the item, or an
		// entry that is the whole name, or an entry whose name the engine matches to the qualifier
		// and which holds the item.
		ContextInfo? GetScopedInfo(ContextInfo info)
		{

			if (info.Type == ContextType.DatasetAlias)
			{
				if (objName.Parent == info.Name.Name)
				{
					var scopedInfo = info.FindItem(objName.Name);
					if (scopedInfo is not null)
						return scopedInfo;
				}
			}
			else
			{
				if (info.Name == objName)
					return info;
				if (Engine.NamesMatch(info.Name, objName.ShiftedRight()))
				{
					var scopedInfo = info.FindItem(objName.Name);
					if (scopedInfo is not null)
						return scopedInfo;
				}
			}
			return null;
		}
	}

	/// <summary>
	/// When nothing of the requested type is found and isRuntime is set, the name is resolved as a
	/// runtime object instead of staying unresolved.
	/// </summary>
	protected ContextInfo ResolveObjectReference(IFullName fname, ContextType type, AstNode callingConstruct = null, bool isRuntime = false)
	{
		var res = ResolveReferenceHelper(fname.FullName2, fname, type, callingConstruct);
		if (res == null & isRuntime)
		{
			return fname.Resolve(ResolvedKind.RuntimeObject, type);
		}
		return res;

	}


	/// <summary>
	/// Accepts either of two types, and the reference is defined with the type actually found
	/// rather than with either requested type.
	/// </summary>
	protected ContextInfo ResolveObjectReference(IFullName fname, ContextType typeA, ContextType typeB, AstNode callingConstruct = null)
	{
		return ResolveReferenceHelper(fname.FullName2, fname, typeA, typeB, callingConstruct);
	}

	private ContextInfo ResolveReferenceHelper(FullyQualifiedName fqn, IFullName fname, ContextType type, AstNode callingConstruct)
	{
		var res = GetContextFromFQN(fqn);
		if (res == null)
			return null;

		// A duplicate declaration matches whatever type was requested, so a name declared twice
		// still resolves.
		if (res.Type != ContextType.DuplicateDeclaration && res.Type != type)
			return null;

		DefineReference(fname, type, callingConstruct, res);
		return res;
	}

	private ContextInfo ResolveReferenceHelper(FullyQualifiedName fqn, IFullName fname, ContextType typeA, ContextType typeB, AstNode callingConstruct)
	{
		var res = GetContextFromFQN(fqn);
		if (res == null)
			return null;

		if (res.Type != ContextType.DuplicateDeclaration && res.Type != typeA && res.Type != typeB)
			return null;

		DefineReference(fname, res.Type, callingConstruct, res);
		return res;
	}

	/// <summary>
	/// Only an unqualified name that fails the usual lookups is retried under "dbo", e.g. "t"
	/// becomes "dbo.t".
	/// </summary>
	private ContextInfo GetContextFromFQN(FullyQualifiedName fqn)
	{
		var res = FindObject(fqn);
		if (res == null && !fqn.HasParent())
		{
			res = FindObject(fqn.WithParent("dbo"));
		}

		return res;
	}

	/// <summary>
	/// The new ContextInfo is discarded, so this call matters only for what the constructor does
	/// with the name node.
	/// </summary>
	protected static void ResolveNameAs(INameNode name, ResolvedKind kind, ContextType type)
	{
		var _ = new ContextInfo(name, kind, type);
	}

	/// <summary>
	/// Results are keyed by text range so each position is reported once: logged unknowns come
	/// first, then ambiguities at new ranges, then any unresolved name nodes still left in the
	/// tree.
	/// </summary>
	public InvalidReference[] GetUnresolvedReferences(IEnumerable<IStatement> statements)
	{
		var dict = new Dictionary<TextRange, InvalidReference>();
		if (_unknowns != null)
		{
			foreach (var item in _unknowns)
			{
				dict.TryAdd(item.Range, item);
			}
		}
		if (_ambiguities != null)
		{
			foreach (var item in _ambiguities)
			{
				dict.TryAdd(item.Range, item);
			}

		}
		foreach (AstNode node in statements.Cast<AstNode>())
		{
			foreach (var child in node.GetAllChildrenRecursivelyWhere(ic =>
			{
				// An identifier inside a full name is skipped, so an unresolved "s.t" gives one
				// report for the whole name instead of one for each part.
				if (ic is IFullName fname && !fname.IsResolved) return true;
				if (ic is IIdentifier iden && !iden.IsResolved &&
					ic.ParentNode is not IFullName)
				{
					return true;
				}
				return false;
			}))
			{
				var range = child.TextRange;
				if (!dict.ContainsKey(range))
					dict[range] = new UnknownReference(((INameNode)child).FullName2, range, InvalidReferenceType.Reference);
			}
		}
		var res = new InvalidReference[dict.Count];
		dict.Values.CopyTo(res, 0);
		// Sorted by start offset, so reports follow source order whatever list they came from.
		Array.Sort(res, (a, b) => { return a.Range.Offset.CompareTo(b.Range.Offset); });
		return res;
	}

	public ContextInfo[] GetContextObjects()
	{
		return [.. Context.Objects];
	}

	public void Declare(ContextInfo info)
	{
		// Registered under the info's own name with no declaration node attached.
		Context.RegisterObject(info.Name, info, null);
	}

	/// <summary>
	/// Selects full names and standalone identifiers; identifiers that are parts of a full name are
	/// left out so each name is rewritten once.
	/// </summary>
	private static IEnumerable<INameNode> GetNameNodes(AstNode node)
	{
		return node.CollectAllChildrenRecursively()
			.Where(ic => ic is IFullName || (ic is IIdentifier && ic.ParentNode is not IFullName))
			.Cast<INameNode>();
	}

	/// <summary>
	/// When a column cannot be found, it is attributed to the only entry in scope, or failing that
	/// to the only CTE; e.g. a single alias "o" and column "x" logs "o.x", while two entries and
	/// two CTEs log nothing and return false. Variables and parameters hold no columns and are
	/// not counted.
	/// </summary>
	protected bool LogMissingAutomaticallyQualifiedColumn(IFullName fname)
	{
		ContextInfo localTable = null;

		int count = 0;
		ContextInfo alias;
		int cteCount;

		foreach (var info in this.Scope.EnumerateAll())
		{
			if (info.Type is ContextType.Variable or ContextType.Parameter)
				continue;
			count++;
			if (count == 1)
			{
				localTable = info;
			}
			else
			{
				localTable = null;
				break;
			}
		}

		if (count == 1 && localTable != null)
		{
			LogUnknown(localTable.Name.AddChild(fname.FullName2.Name), (AstNode)fname, InvalidReferenceType.Column);
			return true;
		}

		alias = null;
		cteCount = 0;
		foreach (var info in this.Scope.EnumerateAll())
		{
			if (info.Type == ContextType.CTE)
			{
				cteCount++;
				if (cteCount == 1)
				{
					alias = info;
				}
				else
				{
					alias = null;
					break;
				}
			}
		}

		if (cteCount == 1 && alias != null)
		{
			LogUnknown(alias.Name.AddChild(fname.FullName2.Name), (AstNode)fname, InvalidReferenceType.Column);
			return true;
		}

		return false;
	}

	/// <summary>
	/// Logs an unknown object reference
	/// </summary>
	/// <param name="name">The name of the object</param>
	/// <param name="node">The node that couldn't be resolved</param>
	/// <param name="type">The type to write out the information being displayed to the user</param>
	protected void LogUnknown(FullyQualifiedName name, AstNode node, InvalidReferenceType type)
	{
		// Created on first use, so a bind that finds nothing never allocates the list.
		_unknowns ??= [];
		_unknowns.Add(new UnknownReference(name, node.TextRange, type));
	}

	protected void LogUnknown(string name, AstNode node, InvalidReferenceType type)
	{
		_unknowns ??= [];
		_unknowns.Add(new UnknownReference(new(name, false), node.TextRange, type));
	}

	protected void LogAmbiguous(FullyQualifiedName name, AstNode node, InvalidReferenceType type, IEnumerable<ContextInfo> matches)
	{
		_ambiguities ??= [];
		_ambiguities.Add(new AmbiguousReference(name, node.TextRange, type, matches));
	}

	/// <summary>
	/// A null target defines nothing and returns null, so callers can pass a lookup result straight
	/// in.
	/// </summary>
	protected static ContextInfo DefineReference(INameNode name, ContextType type, IObjectDeclaration callingConstruct, ContextInfo referenced)
	{
		if (referenced == null)
			return null;
		return DefineReference(name, type, (AstNode)callingConstruct, referenced);
	}

	protected static ContextInfo DefineReference(INameNode name, ContextType type, AstNode callingConstruct, ContextInfo referenced)
	{
		if (referenced == null)
			return null;
		// The reference info is built for the name node and linked to its target, and the node's
		// Info is returned afterwards instead of the local variable.
		var r = new ContextInfo(name, ResolvedKind.ResolvedReference, type, null);
		r.MakeReferenceTo(referenced);
		return name.Info;
	}

	protected static ContextInfo DefineDeclaration(INameNode nameNode, ContextType type, AstNode construct)
	{
		var contextInfo = new ContextInfo(nameNode, ResolvedKind.ResolvedDeclaration, type, construct);
		return contextInfo;
	}

	/// <summary>
	/// Collects replacements from object and schema rules for full names and from column rules for
	/// identifiers bound to columns; hasChanges is true only when at least one replacement was
	/// found, and with null rules the text comes back unchanged.
	/// </summary>
	public string MappedRename(string original, out bool hasChanges, IEnumerable<IStatement> statements, MappingRules mapping)
	{
		hasChanges = false;
		if (mapping == null)
			return original;

		var changes = new List<(TextRange, string)>();

		foreach (AstNode node in statements.Cast<AstNode>())
		{
			foreach (INameNode child in GetNameNodes(node).ToArray())
			{
				if (child is IFullName fname)
				{
					if (!RenameFQN(fname, mapping, Engine, DefaultSchema, out var rename))
						continue;

					changes.Add(rename);
				}
				else if (child is IIdentifier id)
				{
					// Identifiers bound to a table or data set column, or whose reference chain
					// ends at a table column, qualify; the column rule is looked up by the name as
					// written.
					if (id.Info?.Type is ContextType.TableColumn or ContextType.DataSetColumn
						|| id.Info?.EndReference?.Type == ContextType.TableColumn)
					{
						if (mapping.ColumnRules?.ContainsKey(id.Name) is true)
						{
							changes.Add((id.TextRange, mapping.ColumnRules[id.Name]));
						}
					}
				}
			}
		}

		hasChanges = changes != null && changes.Count > 0;

		return ApplyNameChanges(original, changes);
	}

	public string MappedRename(string original, IEnumerable<IStatement> statements, RenameMapping mapping)
	{
		if (mapping == null)
			return original;

		// Keyed by object name; ToDictionary throws when two mapping entries share a name.
		var objectLookup = mapping.Objects.ToDictionary(a => a.Name);

		var changes = new List<(TextRange, string)>();

		foreach (AstNode node in statements.Cast<AstNode>())
		{
			foreach (INameNode child in GetNameNodes(node).ToArray())
			{
				if (child is IFullName fname)
				{
					if (!RenameFQN(fname, objectLookup, Engine, out var rename))
						continue;

					changes.Add(rename);
				}
				else if (child is IIdentifier id)
				{
					if (RenameObject(id, objectLookup, out var rename))
						changes.Add(rename);
				}
			}
		}

		return ApplyNameChanges(original, changes);
	}

	/// <summary>
	/// Replacements are applied from the highest offset down so that earlier offsets stay valid;
	/// e.g. with edits at 10 and 30, rewriting 30 first leaves position 10 where it was.
	/// </summary>
	private static string ApplyNameChanges(string original, List<(TextRange Range, string Name)> changes)
	{
		var ordered = changes.OrderByDescending(x => x.Range.Offset);

		var sb = new StringBuilder(original);
		foreach (var (range, replacement) in ordered)
		{
			sb.Remove(range.Offset, range.Length);
			sb.Insert(range.Offset, replacement);
		}

		// The result is given the same line endings as the input text.
		return sb.ToString().NormalizeLineEndingsAs(original);
	}

	/// <summary>
	/// Four checks in order, and the first that fits wins: a database-qualified name mapped through
	/// its parent, an item rule of the parent for a name with no schema, a direct rule for the
	/// object or its final reference, and last a column renamed through its table's item targets.
	/// </summary>
	private static bool RenameFQN(IFullName node, Dictionary<ObjectName, ObjectRenameMapping> namingLookup, ISemanticSqlEngine engine, out (TextRange, string) rename)
	{
		rename = default((TextRange, string));
		if (node.Info is not {} info)
			return false;

		{
			var db = node.GetDatabase();
			if (db is not null)
			{
				// The name without its last part is looked up; when its rule type equals the type
				// of the referenced object's parent, the text becomes the mapped parent name, with
				// the mapped item name appended when an item rule matches case-insensitively.
				var shifted = node.FullName2.ShiftedRight();
				if (namingLookup.TryGetValue(shifted, out var objectRename))
				{
					var parentType = info.EndReference?.Parent?.Type;
					if (parentType == objectRename.Type)
					{
						// e.g. [testone] to [testtwo]
						var itemRename = objectRename.Items?.FirstOrDefault(a => string.Equals(a.Name, node.GetObjectName(), StringComparison.OrdinalIgnoreCase));
						var parentTarget = engine.ExpandedIfNeeded(objectRename.TargetName);
						rename = itemRename is not null ? (node.TextRange, $"{parentTarget}.{engine.ExpandedIfNeeded(itemRename.TargetName)}") : (node.TextRange, parentTarget); 
						return true;
					}
				}
			}
		}

		{
			// Applies only when no schema is written in the text and the name is bound to a final
			// reference.
			if (node.GetSchema() is null && info.EndReference is not null)
			{
				if (RenameUsingParent(node, namingLookup, engine, out rename))
					return true;
			}
		}

		if (namingLookup.TryGetValue(info.Name, out var namingInfo) ||
			(info.EndReference is not null && namingLookup.TryGetValue(info.EndReference.Name, out namingInfo)))
		{
			// A type mismatch is allowed only when the rule type equals the final reference's
			// type, e.g. a reference whose own type differs but which points at a mapped table.
			if (namingInfo.Type != info.Type)
			{
				var type = namingInfo.Type;
				if (type != info.EndReference?.Type)
				{
					return false;
				}
			}

			// When the object must be qualified in references, no bare rename is emitted here.
			if (info.QualificationRequiredInReferences(false)) // allow renames to force qualification if its required
				return false;

			rename = (node.TextRange, engine.ExpandedIfNeeded(namingInfo.TargetName));
			return true;
		}

		info = info.EndReference;
		if (info is null)
			return false;

		if (info.Type is ContextType.TableColumn)
		{
			var parent = info.Parent;
			if (parent is null)
				return false;
			if (!namingLookup.TryGetValue(parent.Name, out var tableInfo))
				return false;

			if (!tableInfo.TryGetItemTarget(info.Name.Name, out var itemName))
				return false;
			// For XML methods the column is the parent part of the name, so the new column name
			// replaces the parent; otherwise it replaces the last part.
			var isXmlMethod = node.Info.Type is ContextType.XmlMethod or ContextType.XmlNodes;
			var newFqn = isXmlMethod ? node.FullName2.WithParent(itemName) : node.FullName2.WithName(itemName);
			rename = (node.TextRange, engine.ExpandedIfNeeded(newFqn));
			return true;
		}

		return false;
	}

	/// <summary>
	/// Renames an unqualified name that the parent's mapping lists as an item, with the parent type
	/// and rule type required to be equal; the new name is expanded by the engine.
	/// </summary>
	private static bool RenameUsingParent(IFullName node, Dictionary<ObjectName, ObjectRenameMapping> namingLookup, ISemanticSqlEngine engine, out (TextRange, string) rename)
	{
		rename = default((TextRange, string));
		
		var parent = node.Info.EndReference?.Parent;
		if (parent is null)
			return false;
		if (!namingLookup.TryGetValue(parent.Name, out var parentNaming))
			return false;
		
		if (parentNaming.Type != parent.Type)
			return false;

		var item = parentNaming.Items?.FirstOrDefault(a => string.Equals(a.Name, node.GetObjectName(), StringComparison.OrdinalIgnoreCase));
		if (item is null)
			return false;

		rename = (node.TextRange, engine.ExpandedIfNeeded(item.TargetName));
		return true;
	}

	/// <summary>
	/// Renames object identifiers that use mapping.
	/// </summary>
	/// <param name="node">The node of the object</param>
	/// <param name="namingLookup">The mapping to check for objects in</param>
	/// <returns></returns>
	private static bool RenameObject(IIdentifier node, Dictionary<ObjectName, ObjectRenameMapping> namingLookup, out (TextRange, string) rename)
	{
		rename = default((TextRange, string));
		// Uses the parent of the final reference, e.g. the table owning the column this identifier
		// resolves to.
		var endRef = node?.Info?.EndReference?.Parent;

		if (endRef is null)
			return false;

		if (!namingLookup.TryGetValue(endRef.Name, out var parentNaming))
			return false;

		if (parentNaming.Type != endRef.Type)
			return false;

		var item = parentNaming.Items?.FirstOrDefault(a => string.Equals(a.Name, node.Name, StringComparison.OrdinalIgnoreCase));
		if (item is null)
			return false;

		// The target is used as written, without the engine expansion that the full-name renames
		// apply.
		rename = (node.TextRange, item.TargetName);
		return true;
	}

	/// <summary>
	/// Tries a rename of a resolved object of a table-like type, then a rename of a declared
	/// function or procedure name, then a column rule for a data set column that points at a table
	/// column.
	/// </summary>
	private static bool RenameFQN(IFullName fullName, MappingRules mapping, ISemanticSqlEngine engine, string defaultSchema, out (TextRange, string) rename)
	{
		rename = default((TextRange, string));

		var info = fullName.Info;
		if (info == null)
			return false;

		var endRef = info.EndReference;

		// Check if this is a simple object reference (to a table, etc.) that we are seeking to map

		var simpleMatch = endRef?.Type switch
		{
			ContextType.TableName or
			ContextType.Database or
			ContextType.Collation or
			ContextType.Schema or
			ContextType.ForeignKey or
			ContextType.Type => (info.Type != ContextType.DatasetAlias) && (endRef.ResolvedAs is not ResolvedKind.InvalidReference and
				not ResolvedKind.Unresolved &&
				endRef.ResolvedAs is not ResolvedKind.ParameterizedFunction and not ResolvedKind.BuiltInParameterlessFunction) &&
			RenameUsingLeaf(fullName, mapping, engine, defaultSchema, out rename),
			_ => false,
		};

		if (simpleMatch)
			return true;

		// Check if this is a CREATE FUNCTION / CREATE PROCEDURE RPC where name is declared that we are trying to map

		if (endRef?.Construct is IObjectDeclaration &&
			RenameUsingLeaf(fullName, mapping, engine, defaultSchema, out rename))
		{
			return true;
		}

		// A data set column that refers to a table column is renamed by the column rules

		if (endRef?.Type != ContextType.TableColumn || info.Type != ContextType.DataSetColumn)
			return false;

		var columnName = fullName.GetObjectName();
		if (mapping.ColumnRules?.ContainsKey(columnName) is not true)
			return false;

		// The schema part written in the text is kept and only the column name is replaced by the
		// rule's target.
		rename = (fullName.TextRange, engine.ExpandedIfNeeded(new ObjectName(fullName.GetSchemaName(), mapping.ColumnRules[columnName])));
		return true;
	}

	/// <summary>
	/// Attempts to rename any table-like items in this identifier (which is a sub-object 
	/// like a field name or index name), using any naming mapping provided in <paramref name="mapping"/>.
	/// </summary>
	/// <param name="fullName">The fully qualified name of the table in which this object resides, e.g. "s.t".</param>
	/// <param name="mapping">The naming mappings to check.</param>
	/// <param name="rename">The rename made.</param>
	/// <returns>True if a rename was made</returns>
	private static bool RenameUsingLeaf(IFullName fullName, MappingRules mapping, ISemanticSqlEngine engine, string defaultSchema, out (TextRange, string) rename)
	{
		// Both callers reach this method only with a non-null final reference, which the lookups
		// below depend on.
		rename = default((TextRange, string));

		var info = fullName.Info;
		if (info is null)
			return false;

		// A name without a schema is treated as being in the default schema; with neither, nothing
		// is renamed.
		var schema = string.IsNullOrEmpty(fullName.GetSchemaName()) ? defaultSchema : fullName.GetSchemaName();

		if (string.IsNullOrEmpty(schema))
			return false;

		var simpleFQN = fullName.FullName2;

		if (simpleFQN.Equals(info.EndReference.Name))
			simpleFQN = info.EndReference.Name; // Use qualified name from prior declaration/etc.

		// Schema rules are keyed by lower-case schema and table rules by the name as given, so a
		// name passes when either one matches.
		if (!mapping.SchemaRules.ContainsKey(schema.ToLowerInvariant()) &&
			!mapping.TableRules.ContainsKey(simpleFQN.Name))
			return false;

		var newFQN = fullName.FullName2;

		// When an unqualified name resolves to the object in the default schema, that schema is
		// added, so "t" with default "dbo" is mapped as "dbo.t".
		if (fullName.GetSchema() is null && fullName.FullName2.WithParent(defaultSchema).Equals(info.EndReference.Name))
			newFQN = fullName.FullName2.WithParent(defaultSchema);

		var renamedFQN = global::Meta.Helper.SchemaMappedName(newFQN.AsQualified(), mapping.SourceDatabase, mapping.TargetDatabase,
			mapping.SchemaMapping ?? string.Empty, mapping.TableMapping ?? string.Empty, mapping.ColumnMapping ?? string.Empty);

		// A mapping that yields the name as written is not recorded as a change.
		if (renamedFQN.Equals((QualifiedName)fullName.FullName2))
			return false;

		rename = (fullName.TextRange, engine.ExpandedIfNeeded(new FullyQualifiedName(renamedFQN)));
		return true;
	}

}
