/*
 * Keeps the names declared at one level of a nested scope chain and resolves a name by searching
 * this scope first, then each parent, so inner declarations shadow outer ones. Callers open child
 * scopes with Enter and close them with Leave, or with LeaveWithDeclarations, which hands the
 * child's declarations up to the parent. Declarations sit in an ordered list; once a scope holds
 * more than six, a case-insensitive index keyed on the Name part narrows lookups and duplicate
 * checks to one bucket, and every add or replacement must keep the list and index in step.
 * Replaced declarations are also recorded by identity so that frozen entries can be redirected to
 * their replacement.
 */
using Meta;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using System;
using System.Collections.Generic;

namespace Parser.Base.Binding
{
    public class Scope
    {
        /// <summary>
        /// Maps a replaced declaration, by reference identity, to its replacement; it is created on
        /// the first ReplaceDeclaration and read by ResolveReplacement in this scope and its
        /// parents.
        /// </summary>
        private Dictionary<ContextInfo, ContextInfo> _frozenMap;
        // Name-keyed index, built once the scope holds more than
        // IndexThreshold declarations.
        private Dictionary<string, List<ContextInfo>> _nameIndex;

        private readonly ISemanticSqlEngine _engine;
        private readonly Scope _parent;
        private readonly AstNode _belongsTo;
        /// <summary>
        /// Order matters because lookups return the first match: after a duplicate is appended, the
        /// earlier declaration is still the one found.
        /// </summary>
        private readonly List<ContextInfo> _declarations = new List<ContextInfo>();

        public Scope(
            Scope parent,
            AstNode belongsTo,
            ISemanticSqlEngine engine)
        {
            _engine = engine;
            _parent = parent;
            _belongsTo = belongsTo;
        }

        public IReadOnlyList<ContextInfo> Declarations => _declarations;

        /// <summary>
        /// Leave decides whether a scope is the root by Parent being null, not by this flag.
        /// </summary>
        public bool IsRoot { get; set; }

        public ISemanticSqlEngine Engine => _engine;

        public Scope Parent => _parent;

        private AstNode BelongsTo => _belongsTo;

        /// <summary>
        /// The first declaration in this scope that satisfies match, in declaration order, wins;
        /// otherwise the parent's result is returned, or null when no scope matches.
        /// </summary>
        internal ContextInfo FindMatching(Func<ContextInfo, bool> match)
        {
            foreach (var info in _declarations)
            {
                if (match(info))
                    return info;
            }

            return _parent?.FindMatching(match);
        }

        /// <summary>
        /// Builds an eager snapshot with this scope's declarations first, then the parent's,
        /// recursively, so a scope three deep copies all three lists; declarations added later do
        /// not appear in the returned array.
        /// </summary>
        internal ContextInfo[] GetAllDeclarations()
        {
            var results = new List<ContextInfo>();
            results.AddRange(_declarations);
            if (_parent != null)
                results.AddRange(_parent.GetAllDeclarations());
            return results.ToArray();
        }

        // Yields the declarations of this scope in order, then those of
        // every enclosing scope.
        internal IEnumerable<ContextInfo> EnumerateAll()
        {
            for (var i = 0; i < _declarations.Count; i++)
                yield return _declarations[i];

            if (Parent != null)
            {
                foreach (var info in Parent.EnumerateAll())
                    yield return info;
            }
        }

        /// <summary>
        /// Enters a new child scope.
        /// </summary>
        /// <returns>A new Scope instance representing the child.</returns>
        public Scope Enter(AstNode belongsTo)
        {
            // The child shares this scope's engine and starts with no declarations and no index.
            return new Scope(this, belongsTo, Engine);
        }

        public Scope Enter()
        {
            return new Scope(this, null, Engine);
        }

        /// <summary>
        /// Only walks back to the parent, so the child's declarations drop out of lookup; calling
        /// this on a scope without a parent throws.
        /// </summary>
        public Scope Leave()
        {
            if (Parent == null)
                throw new Exception($"You have left beyond the root scope.");
            return Parent;
        }

        /// <summary>
        /// Returns the first match in the nearest scope; if x is declared in both the parent and
        /// this scope, this scope's x is returned. In an indexed scope a missing bucket goes
        /// straight to the parent, without a linear scan.
        /// </summary>
        public ContextInfo Find(string name)
        {
            // Indexed scopes only look at the bucket for the name; others
            // scan their declarations linearly.
            if (_nameIndex is not null && name is not null)
            {
                if (_nameIndex.TryGetValue(name, out var bucket))
                {
                    for (var i = 0; i < bucket.Count; i++)
                    {
                        var d = bucket[i];
                        // The bucket only groups keys that are equal ignoring case; Is still
                        // decides the actual match.
                        if (d.Is(name, Engine)) return d;
                    }
                }
            }
            else if (_declarations is { } decls)
            {
                for (var i = 0; i < decls.Count; i++)
                {
                    var info = decls[i];
                    if (info.Is(name, Engine))
                        return info;
                }
            }

            return _parent?.Find(name);
        }

        public ContextInfo Find(INameNode node)
        {
            return Find(node.FullName2);
        }

        public ContextInfo Find(FullyQualifiedName name)
        {
            // See Find(string) for the indexed lookup.
            if (_nameIndex is not null && name.Name is not null)
            {
                // Buckets are keyed on the Name part only, so names that differ in other parts
                // share a bucket and Is tells them apart.
                if (_nameIndex.TryGetValue(name.Name, out var bucket))
                {
                    for (var i = 0; i < bucket.Count; i++)
                    {
                        var d = bucket[i];
                        if (d.Is(name, Engine)) return d;
                    }
                }
            }
            else if (_declarations is { } decls)
            {
                for (var i = 0; i < decls.Count; i++)
                {
                    var info = decls[i];
                    if (info.Is(name, Engine))
                        return info;
                }
            }

            return _parent?.Find(name);
        }

        /// <summary>
        /// Always scans linearly and skips ColumnAlias entries in every scope on the chain, because
        /// the recursive call repeats the same filter.
        /// </summary>
        public ContextInfo FindExceptColumnAlias(FullyQualifiedName parentName)
        {
            if (_declarations is { } decls)
            {
                for (var i = 0; i < decls.Count; i++)
                {
                    var declaration = decls[i];
                    if (declaration.Type != ContextType.ColumnAlias && declaration.Is(parentName, Engine))
                        return declaration;
                }
            }

            return _parent?.FindExceptColumnAlias(parentName);
        }

        /// <summary>
        /// Searches only this scope and never its parents, which is what duplicate detection relies
        /// on: a name declared in a parent can be redeclared in a child without being flagged.
        /// </summary>
        private ContextInfo FindLocalInfo(FullyQualifiedName name)
        {
            if (_declarations is not { } decls) return null;
            for (var i = 0; i < decls.Count; i++)
            {
                var info = decls[i];
                if (info.Is(name, Engine))
                    return info;
            }
            return null;
        }

        /// <summary>
        /// Adds info and marks it DuplicateDeclaration when this scope already has a matching name;
        /// the duplicate is still stored, after the original.
        /// </summary>
        public void Declare(ContextInfo info)
        {
            var name = info.Name;

            // Duplicate detection: indexed scopes limit work to the same-name
            // bucket.
            bool duplicate;
            // With an index and a bucket, only that bucket is scanned; with no index, no bucket or
            // a null Name, the whole local list is scanned.
            if (_nameIndex is not null && name.Name is not null
                && _nameIndex.TryGetValue(name.Name, out var bucket))
            {
                duplicate = false;
                for (var i = 0; i < bucket.Count; i++)
                {
                    if (bucket[i].Is(name, Engine)) { duplicate = true; break; }
                }
            }
            else
            {
                duplicate = FindLocalInfo(name) is not null;
            }
            if (duplicate)
                info.OverrideContextType(ContextType.DuplicateDeclaration);

            // Adding before MaybeIndexOnAdd matters because, when this add crosses the threshold,
            // the index is built from the list, which must already contain info.
            _declarations.Add(info);
            MaybeIndexOnAdd(info);
        }

        // Builds the name index once the declarations exceed IndexThreshold;
        // after that keeps it in sync with each added declaration.
        private void MaybeIndexOnAdd(ContextInfo info)
        {
            if (_nameIndex is null)
            {
                // For example, the seventh declaration makes Count 7, which is above 6, so the
                // index is built from all seven and the method returns without adding info a
                // second time.
                if (_declarations.Count <= IndexThreshold) return;
                _nameIndex = new Dictionary<string, List<ContextInfo>>(StringComparer.OrdinalIgnoreCase);
                for (var i = 0; i < _declarations.Count; i++)
                    AddToIndex(_declarations[i]);
                return;
            }

            AddToIndex(info);
        }

        private void AddToIndex(ContextInfo info)
        {
            var name = info.Name.Name;
            // Declarations without a Name part are never indexed, so only the linear scans can
            // reach them.
            if (name is null) return;
            if (!_nameIndex.TryGetValue(name, out var bucket))
            {
                bucket = new List<ContextInfo>(IndexBucketInitialCapacity);
                _nameIndex[name] = bucket;
            }
            bucket.Add(info);
        }

        /// <summary>
        /// Swaps existing for replacement in place, keeping its position in the list and in the
        /// bucket, and records the pair for ResolveReplacement. Only this scope's list and index
        /// change.
        /// </summary>
        internal void ReplaceDeclaration(ContextInfo existing, ContextInfo replacement)
        {
            // Reference equality keeps two distinct ContextInfo objects apart even when they
            // compare equal by value.
            _frozenMap ??= new Dictionary<ContextInfo, ContextInfo>(System.Collections.Generic.ReferenceEqualityComparer.Instance);
            _frozenMap[existing] = replacement;

            if (_declarations is { } decls)
            {
                var idx = decls.IndexOf(existing);
                if (idx >= 0)
                    decls[idx] = replacement;
            }

            // The bucket is looked up by existing's name, so replacement takes existing's slot in
            // that bucket.
            if (_nameIndex is not null
                && existing.Name.Name is { } n
                && _nameIndex.TryGetValue(n, out var bucket))
            {
                var idx = bucket.IndexOf(existing);
                if (idx >= 0)
                    bucket[idx] = replacement;
            }
        }

        /// <summary>
        /// Entries that are not frozen come back unchanged. For a frozen entry, the nearest scope
        /// with a mapping wins, and its replacement is returned as is, without looking up a further
        /// replacement.
        /// </summary>
        internal ContextInfo ResolveReplacement(ContextInfo info)
        {
            if (!info.IsFrozen) return info;
            for (Scope scope = this; scope is not null; scope = scope.Parent)
            {
                var map = scope._frozenMap;
                if (map is not null && map.TryGetValue(info, out var replacement))
                    return replacement;
            }
            return info;
        }

        /// <summary>
        /// Declares without a duplicate check; the cast requires name to also be an INameNode,
        /// otherwise it throws InvalidCastException.
        /// </summary>
        public ContextInfo Declare(Parser.Base.Interfaces.Ast.IFullName name, ContextType contextType, AstNode construct)
        {
            var info = new ContextInfo((INameNode)name, ResolvedKind.Declaration, contextType);
            _declarations.Add(info);
            MaybeIndexOnAdd(info);
            if (construct != null)
                info.AssignConstruct(construct);
            return info;
        }

        /// <summary>
        /// Like the other name-based overloads, this skips duplicate detection; the construct is
        /// attached after indexing, and indexing does not use it.
        /// </summary>
        public ContextInfo Declare(INameNode name, ContextType contextType, AstNode construct = null)
        {
            var info = new ContextInfo(name, ResolvedKind.Declaration, contextType);

            _declarations.Add(info);
            MaybeIndexOnAdd(info);

            if (construct != null)
            {
                info.AssignConstruct(construct);
            }
            return info;
        }

        public ContextInfo Declare(string name, ContextType contextType, AstNode construct = null)
        {
            var info = new ContextInfo(new FullyQualifiedName(name), ResolvedKind.Declaration, contextType);

            _declarations.Add(info);
            MaybeIndexOnAdd(info);

            if (construct != null)
            {
                info.AssignConstruct(construct);
            }
            return info;
        }

        /// <summary>
        /// A null sequence does nothing and null entries are skipped; each name goes through the
        /// overload that has no duplicate check.
        /// </summary>
        public void Declare(IEnumerable<INameNode> names, ContextType contextType, AstNode construct = null)
        {
            if (names == null) return;
            foreach (var name in names)
            {
                if (name != null)
                    Declare(name, contextType, construct);
            }
        }

        /// <summary>
        /// Returns the first local match whose Type is not in excludedTypes; an empty array
        /// excludes nothing.
        /// </summary>
        internal ContextInfo FindExcludingTypes(FullyQualifiedName name, ContextType[] excludedTypes)
        {
            foreach (var info in _declarations)
            {
                if (info.Is(name, Engine) && !excludedTypes.AsSpan().Contains(info.Type))
                    return info;
            }

            return _parent?.FindExcludingTypes(name, excludedTypes);
        }

        /// <summary>
        /// Appends this scope's declarations to the end of the parent's list in order, keeping the
        /// parent's index in step and doing no duplicate check; the parent may build its index
        /// partway through the loop once it passes six.
        /// </summary>
        public Scope LeaveWithDeclarations()
        {
            var parent = Leave();
            foreach (var info in _declarations)
            {
                parent._declarations.Add(info);
                parent.MaybeIndexOnAdd(info);
            }

            return parent;
        }

        public override string ToString()
        {
            return $": Scope has {_declarations.Count} Declarations :";
        }

        /// <summary>
        /// Checks whether itemName is declared in this scope or any enclosing scope.
        /// </summary>
        /// <param name="itemName">The name to find.</param>
        /// <returns>True if a declaration was found; otherwise false.</returns>
        public bool HasDeclaration(INameNode itemName)
        {
            return Find(itemName) is not null;
        }

        // Indexed bucket for name, or the whole declarations list when the
        // scope has no index or no bucket for the name.
        internal IReadOnlyList<ContextInfo> GetNamedDeclarations(string name)
        {
            if (_nameIndex is { } idx && name is not null && idx.TryGetValue(name, out var bucket))
                return bucket;
            // The fallback returns every declaration, so callers must still test each entry.
            return _declarations;
        }

        internal bool HasNameIndex()
        {
            return _nameIndex != null;
        }

        /// <summary>
        /// Searches only this scope, not its parents, asking each declaration in order for the item
        /// and returning the first hit.
        /// </summary>
        public ContextInfo FindItem(string name)
        {
            foreach (var info in _declarations)
            {
                var item = info.FindItem(name);
                if (item != null)
                    return item;
            }
            return null;
        }

        // Initial capacity for per-name bucket lists.
        private const int IndexBucketInitialCapacity = 1;

        // Scopes with strictly more than this many declarations switch to
        // a name-keyed index.
        private const int IndexThreshold = 6;

        /// <summary>
        /// Declares the identifier only when it is non-null. Returns the
        /// created <see cref="ContextInfo"/>, or null when nothing was declared.
        /// </summary>
        public ContextInfo DeclareIfNotNull(
            Parser.Base.Interfaces.Ast.IIdentifier identifier,
            ContextType contextType,
            AstNode construct = null)
        {
            if (identifier == null) return null;
            return Declare(identifier, contextType, construct);
        }

        /// <summary>
        /// Declares the identifier only when no declaration for its name can
        /// be found, and returns whichever ContextInfo wins.
        /// </summary>
        public ContextInfo DeclareIfNotPresent(
            Parser.Base.Interfaces.Ast.IIdentifier identifier,
            ContextType contextType)
        {
            if (identifier == null) return null;
            // Find searches enclosing scopes too, so a name already declared in a parent is
            // returned and nothing is declared locally.
            var existing = Find(identifier.Name);
            if (existing != null) return existing;
            return Declare(identifier, contextType);
        }
        /// <summary>
        /// Creates a reference to the existing declaration that the
        /// identifier's name resolves to. The new <see cref="ContextInfo"/>
        /// refers to that declaration and takes over its items; it is not
        /// added to the scope.
        /// </summary>
        /// <param name="identifier">AST node identifying the reference.</param>
        /// <param name="contextType">ContextType the resolution target must
        /// match.</param>
        /// <param name="construct">Construct attached to the new reference.</param>
        public ContextInfo DeclareReference(
            Parser.Base.Interfaces.Ast.IIdentifier identifier,
            ContextType contextType,
            AstNode construct)
        {
            if (identifier == null) return null;
            var existing = Find(identifier.Name);
            // Find stops at the nearest match, so if that match has another type the result is
            // null, even when an outer scope holds one of the right type.
            if (existing is null || existing.Type != contextType) return null;

            var info = new ContextInfo(identifier, ResolvedKind.Reference, contextType, construct);
            info.MakeReferenceTo(existing);
            info.AddItems(existing.Items);
            return info;
        }

        /// <summary>
        /// Bulk declare pre-built ContextInfos in one scope. Same end state
        /// as N <see cref="Declare(ContextInfo)"/> calls, with the name index
        /// built once up front when the batch pushes the scope past the
        /// index threshold.
        /// </summary>
        public void Declare(IReadOnlyList<ContextInfo> items)
        {
            // items must not be null; an empty list returns before the index is touched.
            var count = items.Count;
            if (count == 0) return;

            // Materialize the index before adding items, so they are added
            // to it as they arrive.
            if (_nameIndex is null && _declarations.Count + count > IndexThreshold)
            {
                // For example, 4 existing plus 3 new gives 7, which is above 6, so the 4 are
                // indexed now and each new item is indexed as it is added below.
                _nameIndex = new Dictionary<string, List<ContextInfo>>(StringComparer.OrdinalIgnoreCase);
                for (var i = 0; i < _declarations.Count; i++)
                    AddToIndex(_declarations[i]);
            }

            for (var i = 0; i < count; i++)
            {
                var info = items[i];
                var name = info.Name;

                bool duplicate = false;
                // Items with a null Name get no duplicate check and are not indexed.
                if (name.Name is not null)
                {
                    // Because the check runs against the index as it grows, duplicates within the
                    // batch are caught too: of two equal names in items, the second is marked.
                    // With an index but no bucket, the name is new and needs no scan.
                    if (_nameIndex is not null && _nameIndex.TryGetValue(name.Name, out var bucket))
                    {
                        for (var j = 0; j < bucket.Count; j++)
                        {
                            if (bucket[j].Is(name, Engine)) { duplicate = true; break; }
                        }
                    }
                    else if (_nameIndex is null)
                    {
                        // Without an index, the whole list is scanned, including items already
                        // added from this batch.
                        for (var j = 0; j < _declarations.Count; j++)
                        {
                            if (_declarations[j].Is(name, Engine)) { duplicate = true; break; }
                        }
                    }
                }

                if (duplicate)
                    info.OverrideContextType(ContextType.DuplicateDeclaration);

                _declarations.Add(info);
                if (_nameIndex is not null && name.Name is not null)
                    AddToIndex(info);
            }
        }
    }
}
