/*
 * Recognises particular option and name shapes in parsed statements and, on a match, binds their
 * operand expressions or links the name to a column, alias, keyword or parameter context. Each
 * handler is a static method that takes the binder and a node. It first checks the name against
 * resolved key strings and returns false, with no side effects, when that check fails. For
 * qualified names, one part is shifted off, and the remaining last part is looked up in one of
 * three places: an owner scope found by its qualifier, the current scope, or the enclosing
 * create-table statement's info.
 */
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;
using Meta;
using Util.Extensions;

namespace Parser.TSQL.Synapse.Binding
{
    public partial class SynapseBinder : BaseBinder
    {
        /// <summary>
        /// Clause names accepted by BindNamedClause. The set compares ordinally, so lookups are
        /// case-sensitive and exact.
        /// </summary>
        static readonly HashSet<string> NamedClauseKeys = new HashSet<string>(new[]
        {
            StringResolver.GetString(-322445156),
            StringResolver.GetString(-322562328),
            StringResolver.GetString(-322444226),
            StringResolver.GetString(-322560514),
            StringResolver.GetString(-322560763),
            StringResolver.GetString(-322534027),
            StringResolver.GetString(-322439126),
            StringResolver.GetString(-322443718),
            StringResolver.GetString(-322443671),
            StringResolver.GetString(-322447151),
            StringResolver.GetString(-322534055),
            StringResolver.GetString(-322439062),
            StringResolver.GetString(-322560624),
            StringResolver.GetString(-322439110),
            StringResolver.GetString(-322445198),
            StringResolver.GetString(-322443479),
            StringResolver.GetString(-322438356),
            StringResolver.GetString(-322558392),
            StringResolver.GetString(-322447030),
            StringResolver.GetString(-322547876),
            StringResolver.GetString(-322444082),
            StringResolver.GetString(-322445247),
            StringResolver.GetString(-322561606),
            StringResolver.GetString(-322561641),
            StringResolver.GetString(-322548570),
            StringResolver.GetString(-322561672),
            StringResolver.GetString(-322444052),
            StringResolver.GetString(-322564504),
            StringResolver.GetString(-322444786),
            StringResolver.GetString(-322444751),
            StringResolver.GetString(-322667993),
            StringResolver.GetString(-322551640),
            StringResolver.GetString(-322546681),
            StringResolver.GetString(-322443705),
            StringResolver.GetString(-322443502),
            StringResolver.GetString(-322445085),
            StringResolver.GetString(-322445234),
            StringResolver.GetString(-322560696),
            StringResolver.GetString(-322443394),
            StringResolver.GetString(-322443768),
            StringResolver.GetString(-322447190),
            StringResolver.GetString(-322547926),
            StringResolver.GetString(-322443651),
            StringResolver.GetString(-322444706),
            StringResolver.GetString(-322547751),
            StringResolver.GetString(-322444034),
            StringResolver.GetString(-322443892),
            StringResolver.GetString(-322547908),
            StringResolver.GetString(-322445096),
            StringResolver.GetString(-322444679),
            StringResolver.GetString(-322548222),
            StringResolver.GetString(-322443564),
            StringResolver.GetString(-322445214),
            StringResolver.GetString(-322548257),
            StringResolver.GetString(-322444405),
            StringResolver.GetString(-322444726),
            StringResolver.GetString(-322443618),
            StringResolver.GetString(-322548194),
            StringResolver.GetString(-322548284),
            StringResolver.GetString(-322444701),
            StringResolver.GetString(-322547737)
        }, StringComparer.Ordinal);

        /// <summary>
        /// Keywords accepted by BindQualifiedReference. That method upper-cases the candidate
        /// before this ordinal lookup, so only entries written in upper case can ever match.
        /// </summary>
        static readonly HashSet<string> QualifiedOptionKeys = new HashSet<string>(new[]
        {
            StringResolver.GetString(-322550983),
            StringResolver.GetString(-322667948),
            StringResolver.GetString(-322443282),
            StringResolver.GetString(-322667920),
            StringResolver.GetString(-322550950),
            StringResolver.GetString(-322550968),
            StringResolver.GetString(-322551000),
            StringResolver.GetString(-322667961),
            StringResolver.GetString(-322667932),
            StringResolver.GetString(-322550924)
        }, StringComparer.Ordinal);

        /// <summary>
        /// Binds every option's operand when the clause name is in NamedClauseKeys. A null name is
        /// rejected before the set lookup.
        /// </summary>
        private static bool BindNamedClause(SynapseBinder binder, QueryOptionsNode node, string name)
        {
            SynapseBinder current = binder;
            if (name == null || !NamedClauseKeys.Contains(name))
            {
                return false;
            }
            node.Options.ForEach<WrappedNode6>(delegate (WrappedNode6 option)
            {
                current.BindNode(option.Operand);
            });
            return true;
        }
        /// <summary>
        /// Only compares the name with one resolved string. Neither binder nor node is used, so a
        /// match has no side effects.
        /// </summary>
        private static bool MatchesLiteralName(SynapseBinder binder, QueryOptionsNode node, string name)
        {
            if (!(name == (StringResolver.GetString(-322443605))))
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Handles four clause names whose first option names a function and whose remaining
        /// options are ordinary expressions.
        /// </summary>
        private static bool BindFunctionArguments(SynapseBinder binder, QueryOptionsNode node, string name)
        {
            if (!(name == (StringResolver.GetString(-322564532)) || name == (StringResolver.GetString(-322567071)) || name == (StringResolver.GetString(-322564569)) || name == (StringResolver.GetString(-322439045))))
            {
                return false;
            }
            // The first operand gets a function context only when it is a fully qualified name. It
            // is never bound here, because the loop below starts at the second option.
            FullyQualifiedNameNode target = node.Options[0].Operand as FullyQualifiedNameNode;
            if (target != null)
            {
                new ContextInfo(target, ResolvedKind.Function, ContextType.TableTypeDestination);
            }
            foreach (SqlExpression expression in from a in node.Options.Skip(1) select a.Operand)
            {
                binder.BindNode(expression);
            }
            return true;
        }
        /// <summary>
        /// Resolves a schema-qualified option name to a keyword context. The qualifier must name a
        /// known column, and the last part must be in QualifiedOptionKeys.
        /// </summary>
        internal static bool BindQualifiedReference(SynapseBinder binder, QueryOptionsNode node)
        {
            if (!node.Name.HasSchema())
            {
                return false;
            }
            // Shifting right drops the last part. For t.c.k, parentName is t.c and parentName.Name
            // is c.
            FullyQualifiedName parentName = node.Name.FullName2.ShiftedRight();
            ContextInfo item;
            // With no further qualifier, as in c.k, the column is looked up in the enclosing
            // CreateTableStatement6. Outside such a statement, or when it has no Info, nothing is
            // bound.
            if (!parentName.HasParent())
            {
                CreateTableStatement6 statement = node.FindParentOfType<CreateTableStatement6>();
                if (statement?.Info == null)
                {
                    return false;
                }
                item = statement.Info.FindItem(parentName.Name);
            }
            else
            {
                // For t.c.k this is t, the owner whose scope entry must hold column c. An unknown
                // owner ends the attempt.
                FullyQualifiedName ownerName = parentName.ShiftedRight();

                var q = binder.Scope.Find(ownerName);
                if (q == null)
                {
                    return false;
                }
                item = q.FindItem(parentName.Name);
            }
            if (item == null)
            {
                return false;
            }
            // Only the last name part is compared, upper-cased with the invariant culture so that
            // input case does not matter.
            string option = node.Name.GetObjectName4().ToUpperInvariant();
            if (option == null || !QualifiedOptionKeys.Contains(option))
            {
                return false;
            }
            new ContextInfo(node.Name, ResolvedKind.Keyword, ContextType.TableTypeDestination);
            return true;
        }
        /// <summary>
        /// Links the column named in the target to a new alias declared in the current scope. The
        /// type given by node.Second is attached to the alias as a child item.
        /// </summary>
        internal static bool BindDataSetColumnAlias(SynapseBinder binder, TripleOperandNode node)
        {
            QueryOptionsNode target = node.Target;
            // The target's last part must equal one resolved string. The column is identified by
            // the part before it.
            if (!(target.Name.FullName2.NameIs(StringResolver.GetString(-322667109))))
            {
                return false;
            }
            FullyQualifiedName parentName = target.Name.FullName2.ShiftedRight();
            ContextInfo column;
            if (parentName.HasParent())
            {
                FullyQualifiedName ownerName = parentName.ShiftedRight();

                var q = binder.Scope.Find(ownerName);
                if (q == null)
                {
                    return false;
                }
                column = q.FindItem(parentName.Name);
            }
            else
            {
                // An unqualified column is searched in the current scope rather than in a named
                // owner.
                column = binder.Scope.FindItem(parentName.Name);
            }
            // Only data-set columns qualify here. A table column of the same name is rejected,
            // unlike in BindColumnReference.
            if (column == null || column.Type != ContextType.DataSetColumn)
            {
                return false;
            }
            // The reference is recorded first. Declare then adds the alias to binder.Scope, so
            // later lookups in that scope can find it.
            BaseBinder.DefineReference(target.Name, ContextType.FilterJoinBuildColumn, target, column);
            ContextInfo alias = binder.Scope.Declare(node.First, ContextType.FilterJoinBuildAlias, node);
            ContextInfo aliasType = new ContextInfo(node.Second, ResolvedKind.Type, ContextType.DataType);
            alias.AddItem(aliasType);
            return true;
        }
        internal static bool BindColumnReference(SynapseBinder binder, QueryOptionsNode node)
        {
            // The four accepted last parts. The array is rebuilt on every call.
            string[] names = new string[]{StringResolver.GetString(-322667121), StringResolver.GetString(-322667133), StringResolver.GetString(-322667081), StringResolver.GetString(-322667093)};
            if (!(node.Name.FullName2.NameIsAnyOf(names)))
            {
                return false;
            }
            FullyQualifiedName parentName = node.Name.FullName2.ShiftedRight();
            ContextInfo column;
            if (parentName.HasParent())
            {
                FullyQualifiedName ownerName = parentName.ShiftedRight();

                var q = binder.Scope.Find(ownerName);
                if (q == null)
                {
                    return false;
                }
                column = q.FindItem(parentName.Name);
            }
            else
            {
                column = binder.Scope.FindItem(parentName.Name);
            }
            // Table and data-set columns are both accepted. Any other kind, or no match, leaves
            // the node unbound.
            if (!(column != null && ((column.Type == ContextType.TableColumn || column.Type == ContextType.DataSetColumn))))
            {
                return false;
            }
            BaseBinder.DefineReference(node.Name, ContextType.FilterPredicate, node, column);
            return true;
        }
        /// <summary>
        /// Binds a name whose last part matches one resolved string as a parameter that carries
        /// this node as its construct.
        /// </summary>
        internal static bool BindConstructStatement(SynapseBinder binder, QueryOptionsNode node)
        {
            if (!(node.Name.FullName2.NameIs(StringResolver.GetString(-322447140))))
            {
                return false;
            }
            ContextInfo info = new ContextInfo(node.Name, ResolvedKind.Parameter, ContextType.Parameter);
            info.AssignConstruct(node);
            // Unlike BindFunctionArguments, this binds every operand, including the first.
            foreach (SqlExpression expression in node.Options.Select(n => n.Operand))
            {
                binder.BindNode(expression);
            }
            return true;
        }
        /// <summary>
        /// Returns the context collection held by contextInfosLazy, typed as read-only for callers.
        /// </summary>
        public static IReadOnlyCollection<ContextInfo> BuildMasterContext() => contextInfosLazy.Value;
    }
}
