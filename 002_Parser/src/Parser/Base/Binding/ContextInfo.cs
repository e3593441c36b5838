/*
 * Holds one bound name in a script's semantic tree: a declaration, a reference or a built-in, with
 * its kind, child items, parameters and an optional link to the node it refers to. Children are
 * attached through AddItem, AddParameter, AddItems or SetItems, each of which can set the child's
 * Parent. MakeReferenceTo links a node to a target and mirrors the target's items as reference
 * children. EndReference follows such links to their end, and the type queries at the bottom use
 * it. Most setters are write-once and do nothing after FreezeRecursively marks the subtree frozen.
 */
using System.Text;
using Parser.Base.Interfaces;
using Parser.Omni;
using Util;
using Meta;

namespace Parser.Base.Binding;

public class ContextInfo
{
    /// <summary>
    /// Packed boolean state kept in one byte; each member is a separate bit, so they combine
    /// freely.
    /// </summary>
    [Flags]
    private enum InfoFlags : byte
    {
        None = 0,
        IsFromOuterScope = 1 << 0,
        IsFrozen = 1 << 1,
        MatchItemsOnFullQualificationOnly = 1 << 2
    }
    
    /// <summary>
    /// Takes the name from node.FullName2 and links node and info both ways: NameNode points here,
    /// and the node receives this info through AssignInfo.
    /// </summary>
    public ContextInfo(INameNode node, ResolvedKind resolvedAs, ContextType type, AstNode? construct = null)
        : this(node.FullName2, resolvedAs, type, construct)
    {
        NameNode = node;
        NameNode.AssignInfo(this);
    }
    
    /// <summary>
    /// Makes the same two-way link as the constructor above, but binds asName instead of the node's
    /// own name, so the two may differ.
    /// </summary>
    public ContextInfo(INameNode node, FullyQualifiedName asName, ResolvedKind resolvedAs, ContextType type, AstNode? construct = null)
        : this(asName, resolvedAs, type, construct)
    {
        NameNode = node;
        NameNode.AssignInfo(this);
    }
    
    /// <summary>
    /// Wraps a plain string in a FullyQualifiedName (second argument false) and passes it to the
    /// main constructor.
    /// </summary>
    public ContextInfo(string name, ResolvedKind resolvedAs, ContextType type, AstNode? construct = null)
        : this(new FullyQualifiedName(name, false), resolvedAs, type, construct)
    {
    }
    
    /// <summary>
    /// Main constructor that every other one chains to; NameNode stays null here and is set only by
    /// the node-based overloads or by AssignNameNode.
    /// </summary>
    public ContextInfo(FullyQualifiedName name, ResolvedKind resolvedAs, ContextType type, AstNode? construct = null)
    {
        Name = name;
        
        SetContextType(type);
        SetResolvedKind(resolvedAs);

        Construct = construct;
    }

    /// <summary>
    /// Shared empty result for Items and Parameters while their backing lists are still null, so
    /// readers never see null and leaf nodes allocate no list.
    /// </summary>
    private static readonly IReadOnlyList<ContextInfo> EmptyContextList = [];

    /// <summary>
    /// Allocated on the first add; null means no children.
    /// </summary>
    private List<ContextInfo>? items;

    private List<ContextInfo>? parameters;

    public FullyQualifiedName Name { get; }
    
    public INameNode? NameNode { get; private set; }
    
    /// <summary>
    /// Next node in a reference chain, where null ends the chain; it is set through
    /// MakeReferenceTo, or directly for mirrored leaf items.
    /// </summary>
    public ContextInfo? ReferenceTo { get; private set; }
    
    /// <summary>
    /// Hierarchical info
    /// </summary>
    public ContextInfo? Parent { get; set; }
    
    public AstNode? Construct { get; private set; }

    public IReadOnlyList<ContextInfo> Items => items ?? EmptyContextList;
    
    public IReadOnlyList<ContextInfo> Parameters => parameters ?? EmptyContextList;

    /// <summary>
    /// <c>ContextType</c> of this instance.
    /// </summary>
    public ContextType Type { get; private set; }

    private void SetContextType(ContextType type) => Type = type;
    
    /// <summary>
    /// What are we resolving to? <c>ResolvedKind</c>
    /// </summary>
    public ResolvedKind ResolvedAs { get; private set; }

    private void SetResolvedKind(ResolvedKind kind) => ResolvedAs = kind;
    
    /// <summary>
    /// Starts with every bit clear: not from an outer scope, not frozen, and matching items by
    /// short name.
    /// </summary>
    private InfoFlags flags = InfoFlags.None;
    
    public bool IsFromOuterScope
    {
        get => (flags & InfoFlags.IsFromOuterScope) != 0;
        // Sets or clears only its own bit and leaves the frozen and qualification bits as they
        // are.
        set => flags = value ? (flags | InfoFlags.IsFromOuterScope) : (flags & ~InfoFlags.IsFromOuterScope);
    }
    
    public bool IsFrozen => (flags & InfoFlags.IsFrozen) != 0;

    /// <summary>
    /// True once RequireFullQualification has been called on this node; nothing clears it again.
    /// </summary>
    internal bool RequiresFullQualification() => (flags & InfoFlags.MatchItemsOnFullQualificationOnly) != 0;
    
    /// <summary>
    /// Marks this node and every item and parameter below it as frozen, depth first.
    /// </summary>
    public void FreezeRecursively()
    {
        // Stops at nodes that are already frozen, which also keeps the walk from revisiting a
        // subtree it reaches twice.
        if (IsFrozen) return;

        flags |= InfoFlags.IsFrozen;
        
        if (items is not null)
            foreach (var item in items)
                item.FreezeRecursively();

        if (parameters is not null)
            foreach (var parameter in parameters)
                parameter.FreezeRecursively();
    }
    
    /// <summary>
    /// Returns only the last part of each item's name, in the order the items were added.
    /// </summary>
    internal string[] GetItemNames() => [.. Items.Select(static i => i.Name.Name)];
    
    private string GetContextTypeString() => GetContextTypeString(Type);

    /// <summary>
    /// Maps each context type to its display label; a type without a case throws
    /// ArgumentOutOfRangeException.
    /// </summary>
    private static string GetContextTypeString(ContextType type)
    {
        return type switch
        {
            ContextType.Invalid => StringResolver.GetString(-322508117),
            ContextType.Table => StringResolver.GetString(-322508067),
            ContextType.View => StringResolver.GetString(-322508079),
            ContextType.Procedure => StringResolver.GetString(-322508092),
            ContextType.Function => StringResolver.GetString(-322508044),
            ContextType.Trigger => StringResolver.GetString(-322508057),
            ContextType.Synonym => StringResolver.GetString(-322508263),
            ContextType.Index => StringResolver.GetString(-322508277),
            ContextType.Constraint => StringResolver.GetString(-322508225),
            ContextType.Sequence => StringResolver.GetString(-322508244),
            ContextType.Package => StringResolver.GetString(-322508193),
            ContextType.PackageBody => StringResolver.GetString(-322508207),
            ContextType.TableReference => StringResolver.GetString(-322508161),
            ContextType.XmlMethod => StringResolver.GetString(-322508184),
            ContextType.Type => StringResolver.GetString(-322507368),
            ContextType.Label => StringResolver.GetString(-322507377),
            ContextType.ObjectNamePart => StringResolver.GetString(-322507389),
            ContextType.TemporaryPlaceholder => StringResolver.GetString(-322507348),
            ContextType.Variable => StringResolver.GetString(-322507309),
            ContextType.PackageVariable => StringResolver.GetString(-322507326),
            ContextType.PackageConstant => StringResolver.GetString(-322507284),
            ContextType.Cursor => StringResolver.GetString(-322507498),
            ContextType.Savepoint => StringResolver.GetString(-322507509),
            ContextType.Incognito => StringResolver.GetString(-322507461),
            ContextType.TableColumn => StringResolver.GetString(-322507477),
            ContextType.DatasetAlias => StringResolver.GetString(-322507431),
            ContextType.WithExpressionAlias => StringResolver.GetString(-322507450),
            ContextType.WithExpressionColumn => StringResolver.GetString(-322507412),
            ContextType.ColumnAlias => StringResolver.GetString(-322507629),
            ContextType.Parameter => StringResolver.GetString(-322507647),
            ContextType.DataSet => StringResolver.GetString(-322507599),
            ContextType.DataSetColumn => StringResolver.GetString(-322507613),
            ContextType.CTE => StringResolver.GetString(-322507569),
            ContextType.FunctionReturnVariable => StringResolver.GetString(-322507579),
            ContextType.NestedType => StringResolver.GetString(-322507546),
            ContextType.ObjectTable => StringResolver.GetString(-322507753),
            ContextType.String => StringResolver.GetString(-322507771),
            ContextType.TemporaryTable => StringResolver.GetString(-322507722),
            ContextType.PivotedTable => StringResolver.GetString(-322507741),
            ContextType.Transaction => StringResolver.GetString(-322507698),
            ContextType.TableVariable => StringResolver.GetString(-322507652),
            ContextType.DerivedTable => StringResolver.GetString(-322507672),
            ContextType.Collation => StringResolver.GetString(-322506857),
            ContextType.Constant => StringResolver.GetString(-322506873),
            ContextType.XmlNodes => StringResolver.GetString(-322506826),
            ContextType.Exception => StringResolver.GetString(-322506839),
            ContextType.ObjectMember => StringResolver.GetString(-322506791),
            ContextType.TableSource => StringResolver.GetString(-322506812),
            ContextType.TableConstraint => StringResolver.GetString(-322506766),
            ContextType.FileGroup => StringResolver.GetString(-322506980),
            ContextType.PseudoColumn => StringResolver.GetString(-322506996),
            ContextType.DuplicateDeclaration => StringResolver.GetString(-322506949),
            ContextType.Role => StringResolver.GetString(-322506915),
            ContextType.TempReference or ContextType.Unspecified => type.ToString(),
            _ => throw new ArgumentOutOfRangeException(StringResolver.GetString(-322506928), type, null)
        };
    }

    /// <summary>
    /// Follows ReferenceTo until it runs out and returns the last node, or this node itself when it
    /// refers to nothing; for A→B→C it returns C from A, B or C.
    /// </summary>
    public ContextInfo? EndReference
    {
        get
        {
            var cur = this;
            
            while (cur.ReferenceTo is not null)
                cur = cur.ReferenceTo;
                
            return cur;
        }
    }

    /// <summary>
    /// Appends item as a child and makes this node its Parent; a null item is ignored and the
    /// method returns null.
    /// </summary>
    public ContextInfo? AddItem(ContextInfo item)
    {
        if (item is null) return null;
        
        (items ??= []).Add(item);

        // A child may have only one parent, so an item that already has one raises an exception.
        if (item.Parent is null)
            item.Parent = this;
        else 
            throw new Exception(StringResolver.GetString(-322506937));
        
        return item;
    }
    
    /// <summary>
    /// Works like AddItem on the parameter list, except that null is not filtered out.
    /// </summary>
    public ContextInfo AddParameter(ContextInfo parameter)
    {
        (parameters ??= []).Add(parameter);

        if (parameter.Parent is null)
            parameter.Parent = this;
        else 
            throw new Exception(StringResolver.GetString(-322507110));
        
        return parameter;
    }
    
    public void AddItems(IEnumerable<ContextInfo> items)
    {
        // Materializes the sequence once so it is not enumerated twice; arrays are used as they
        // are.
        var list = items as ContextInfo[] ?? items.ToArray();
        if (list.Length == 0) return;
        
        (this.items ??= []).AddRange(list);
        
        // Unlike AddItem, items that already have a parent are still added but keep their existing
        // Parent and raise no error.
        foreach (var item in list)
        {
            if (item.Parent is null)
                item.Parent = this;
        }
    }
    
    /// <summary>
    /// Adds a fresh Reference-kind child for each given item instead of the item itself, so the
    /// originals keep their own Parent; a null list adds nothing.
    /// </summary>
    public void SetItems(IReadOnlyList<ContextInfo>? items)
    {
        foreach (var i in items ?? [])
        {
            var newItem = new ContextInfo(i.Name, ResolvedKind.Reference, i.Type);
            // Through MakeReferenceTo the new child also receives mirrored copies of the
            // original's own items.
            newItem.MakeReferenceTo(i);
            
            AddItem(newItem);
        }
    }

    /// <summary>
    /// Scans linearly by the last name part with a case-insensitive ordinal comparison; the first
    /// match in insertion order wins, and null means no match. It is virtual, so subclasses can
    /// replace the lookup.
    /// </summary>
    public virtual ContextInfo? FindItem(string name)
    {
        var localItems = Items;
        for (var i = 0; i < localItems.Count; i++)
        {
            var item = localItems[i];
            if (string.Equals(item.Name.Name, name, StringComparison.OrdinalIgnoreCase))
                return item;
        }

        return null;
    }

    /// <summary>
    /// Uses the same lookup as FindItem, over parameters; this one is not virtual.
    /// </summary>
    public ContextInfo? FindParameter(string name)
    {
        var localParameters = Parameters;
        for (var i = 0; i < localParameters.Count; i++)
        {
            var parameter = localParameters[i];
            if (string.Equals(parameter.Name.Name, name, StringComparison.OrdinalIgnoreCase))
                return parameter;
        }

        return null;
    }

    /// <summary>
    /// The engine decides whether two names match, so the matching rules come from the engine
    /// rather than from this class.
    /// </summary>
    public bool Is(FullyQualifiedName other, ISemanticSqlEngine engine)
        => engine.NamesMatch(Name, other);
    
    public bool Is(string other, ISemanticSqlEngine engine)
        => engine.NamesMatch(Name, new FullyQualifiedName(other, false));

    /// <summary>
    /// Starts the mirroring walk at depth zero.
    /// </summary>
    public void MakeReferenceTo(ContextInfo? info) => MakeReferenceToInternal(info);

    /// <summary>
    /// Points this node at info and gives it a TempReference child for each of info's items,
    /// recursing into items that have children of their own, so lookups on a reference find the
    /// target's members.
    /// </summary>
    private void MakeReferenceToInternal(ContextInfo? info, int depth = 0)
    {
        // Nothing to do when both nodes already end at the same node, which also covers info being
        // this node.
        if (info == null || ReferenceEquals(EndReference, info.EndReference)) return;
        if (IsFrozen) return;
        if (ReferenceTo is not null) return; // we really can't be pointing myultiple places
        
        // Refuses a link that would make EndReference loop forever, for example linking X to Y
        // when Y already refers back to X.
        if (IsReferenceLoop(info)) throw new Exception(StringResolver.GetString(-322507094));
        
        ReferenceTo = info;

        // Limits nested mirroring: at this depth the reference is still set, but the target's
        // items are no longer copied.
        const int maxDepth = 100;
        
        var infoItems = info.Items;
        var count = infoItems.Count;
       
        if (depth < maxDepth)
        {
            for (var i = 0; i < count; i++)
            {
                var oItem = infoItems[i];
                // Mirrored items are new TempReference nodes, not the originals, so the target's
                // items keep their own Parent.
                var nItem = new ContextInfo(oItem.Name, ResolvedKind.Reference, ContextType.TempReference);

                (items ??= []).Add(nItem);

                if (nItem.Parent is null)
                    nItem.Parent = this;
             
                // Leaf items are pointed at directly, and items with children recurse one level
                // deeper. For example, if info has A with no items and B with items b1 and b2,
                // this node gets A'→A and B'→B, and B' in turn gets b1' and b2'.
                if (oItem.items is null || oItem.items.Count == 0)
                    nItem.ReferenceTo = oItem;
                else
                    nItem.MakeReferenceToInternal(oItem, depth + 1);
            }
        }
        
        // Linking upgrades an unresolved node to a reference and keeps any kind already assigned.
        if (ResolvedAs == ResolvedKind.Unresolved)
            SetResolvedKind(ResolvedKind.Reference);
    }
    
    /// <summary>
    /// Prints this node's type, kind and name, then the same for each node along the reference
    /// chain, each one preceded by a separator string.
    /// </summary>
    public override string ToString()
    {
        var sb = new StringBuilder();

        sb.Append(ToShortString());
     
        for (var cur = ReferenceTo; cur is not null; cur = cur.ReferenceTo)
            sb.Append(StringResolver.GetString(-322507026) + cur.ToShortString());
        
        return sb.ToString();
    }
    
    private string ToShortString() => Type + StringResolver.GetString(-322508315) + ResolvedAs + StringResolver.GetString(-322508315) + Name;

    internal void OverrideContextType(ContextType type)
    {
        if (IsFrozen) return;
    
        // A type can be set only while it is still Unspecified, except that any node may switch to
        // DuplicateDeclaration; any other change throws, and frozen nodes ignore the call.
        if (Type == ContextType.Unspecified || type == ContextType.DuplicateDeclaration)
            SetContextType(type);
        else
            throw new Exception(StringResolver.GetString(-322507035));
    }    

    public void AssignConstruct(AstNode construct)
    {
        if (IsFrozen) return;
        // Write-once: a second assignment throws, while a frozen node returns before reaching this
        // check.
        if (Construct is not null) throw new Exception(StringResolver.GetString(-322507203));

        Construct = construct;
    }

    public void AssignKind(ResolvedKind kind)
    {
        if (IsFrozen) return;
        // Only an Unresolved node can be given a kind; once it is resolved, another call throws.
        if (ResolvedAs != ResolvedKind.Unresolved) throw new Exception(StringResolver.GetString(-322507177));

        SetResolvedKind(kind);
    }

    public void AssignNameNode(INameNode nameNode)
    {
        if (IsFrozen) return;
        // Write-once, like AssignConstruct.
        if (NameNode is not null) throw new Exception(StringResolver.GetString(-322507156));

        NameNode = nameNode;
    }

    /// <summary>
    /// Sets the bit read by RequiresFullQualification and QualificationRequiredInReferences;
    /// nothing clears it.
    /// </summary>
    public void RequireFullQualification()
    {
        flags |= InfoFlags.MatchItemsOnFullQualificationOnly;
    }

    /// <summary>
    /// True if any node along the reference chain, starting at this node or at its Parent, carries
    /// the full-qualification flag; the Parent's own ancestors are not checked, only what it refers
    /// to.
    /// </summary>
    public bool QualificationRequiredInReferences(bool startFromParent = false)
    {
        for (var item = startFromParent ? Parent : this; item is not null; item = item.ReferenceTo)
        {
            if (item.RequiresFullQualification())
                return true;
        }

        return false;
    }

    /// <summary>
    /// Builds a readable sentence from ResolvedAs: declarations add their item count and parent,
    /// references and XML methods add the parent, and every other kind returns a fixed text.
    /// </summary>
    public string Describe()
    {
        switch (ResolvedAs)
        {
            case ResolvedKind.Unresolved: return StringResolver.GetString(-322510459);
            
            case ResolvedKind.Declaration:
                var rd = StringResolver.GetString(-322510422) + Name + StringResolver.GetString(-322510381) + GetContextTypeString();
            
                // The count goes through Helper.Pluralize, so the word agrees with the number of
                // items.
                if (Items.Count > 0) rd += StringResolver.GetString(-322510393) + global::Util.Helper.Pluralize(Items.Count, StringResolver.GetString(-322510340)) + StringResolver.GetString(-322502800);
            
                if (Parent is not null) rd += StringResolver.GetString(-322510349) + Parent.Name + StringResolver.GetString(-322510381) + Parent.GetContextTypeString();
                
                return rd;

            case ResolvedKind.Reference:
                var rr = StringResolver.GetString(-322510363) + Name + StringResolver.GetString(-322510381) + GetContextTypeString();
                
                if (Parent is not null) rr += StringResolver.GetString(-322510349) + Parent.Name + StringResolver.GetString(-322510381) + Parent.GetContextTypeString();

                return rr;

            case ResolvedKind.BuiltInParameterlessFunction: return StringResolver.GetString(-322510580);
            case ResolvedKind.BuiltInFunction: return StringResolver.GetString(-322510554);
            case ResolvedKind.BuiltInProcedure: return StringResolver.GetString(-322510514);
            case ResolvedKind.BuiltInTable: return StringResolver.GetString(-322510473);
            case ResolvedKind.Collation: return StringResolver.GetString(-322506857);
            case ResolvedKind.ClrObjectFunction: return StringResolver.GetString(-322510496);
            case ResolvedKind.GeographyMethod: return StringResolver.GetString(-322510714);
            case ResolvedKind.DatePart: return StringResolver.GetString(-322510671);
            case ResolvedKind.AllColumnsStar: return StringResolver.GetString(-322510687);

            case ResolvedKind.XmlMethod:
                var rm = StringResolver.GetString(-322510648) + Name + StringResolver.GetString(-322510381) + GetContextTypeString();
                
                if (Parent is not null) rm += StringResolver.GetString(-322510349) + Parent.Name + StringResolver.GetString(-322510381) + Parent.GetContextTypeString();
                
                return rm;
                
            case ResolvedKind.DataSetColumn: return StringResolver.GetString(-322510610);
            case ResolvedKind.RuntimeObject: return StringResolver.GetString(-322510822);
            case ResolvedKind.PackageProcedure: return StringResolver.GetString(-322510787);
            case ResolvedKind.PackageFunction: return StringResolver.GetString(-322510811);
            case ResolvedKind.ParameterName: return StringResolver.GetString(-322510772);
            case ResolvedKind.BuiltInException: return StringResolver.GetString(-322510727);
            default: return StringResolver.GetString(-322509922);
        }
    }
    
    /// <summary>
    /// Checks the end of the reference chain, so a reference to a member gives the same answer as
    /// the member itself.
    /// </summary>
    public bool IsMemberOfType(OmniType type)
        => EndReference is MemberContextInfo {TypeInfo.DataType: {} dt } && dt == type;

    /// <summary>
    /// True for a member whose type info is a table type.
    /// </summary>
    public bool IsAssociativeArray()
        => EndReference is MemberContextInfo { TypeInfo: { TypeType: TypeType.Table } };
    
    /// <summary>
    /// Also requires an index-by type, and that type must equal the given one.
    /// </summary>
    public bool IsAssociativeArrayIndexBy(IndexByType type) =>
        EndReference is MemberContextInfo { TypeInfo: { TypeType: TypeType.Table, IndexedByType: not null } ti }
        && ti.IndexedByType.Value == type;

    /// <summary>
    /// Null when the chain does not end at a member that has type info.
    /// </summary>
    public OmniType? MemberDataType =>
        EndReference is MemberContextInfo { TypeInfo: { } ti } ? ti.DataType : null;

    /// <summary>
    /// Asks about the type itself, not about a member of that type.
    /// </summary>
    public bool IsAssociativeArrayType()
        => EndReference is TypeContextInfo { TypeType: TypeType.Table, IndexedByType: not null };
    
    public bool IsAssociativeArrayTypeIndexBy(IndexByType type)
        => EndReference is TypeContextInfo { TypeType: TypeType.Table, IndexedByType: not null} ti
           && ti.IndexedByType.Value == type;
    
    public bool IsNestedAssociativeArray() =>
        EndReference is MemberContextInfo { TypeInfo: { } ti } 
        && ti.IsNestedAssociativeArrayType();

    /// <summary>
    /// True for a table type indexed by some key whose nested type is itself an indexed table type.
    /// </summary>
    public bool IsNestedAssociativeArrayType() =>
        EndReference is TypeContextInfo { TypeType: TypeType.Table } ti
        && ti.IndexedByType is not null
        && ti.NestedTypeInfo is { TypeType: TypeType.Table } nti
        && nti.IndexedByType is not null;

    /// <summary>
    /// Walks from info along its ReferenceTo chain; reaching this node means that linking to info
    /// would form a cycle.
    /// </summary>
    private bool IsReferenceLoop(ContextInfo info)
    {
        if (ReferenceEquals(info, this)) return true;
        
        var current = info;
        while (current.ReferenceTo is not null)
        {
            current = current.ReferenceTo;

            if (ReferenceEquals(current, this))
                return true;
        }
        
        return false;
    }
}
