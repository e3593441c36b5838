/*
 * Scans parsed statements for warehouse restrictions and works out the column contexts a query's
 * select list exposes. DetectRestrictions walks each top-level statement with a
 * RestrictionCollector struct that appends to one shared list. A statement whose node class name
 * is in the unsupported or leftover set is reported once and not descended into. Any other node is
 * checked by its type, and then its children are visited. The query-context helpers descend from a
 * query to its query specification and build one ContextInfo per select item, resolving unnamed
 * items against table sources, scope and known objects; the remaining binder methods forward
 * nested nodes to base binding calls or ignore them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.FabricWarehouse.Ast;
using Util.Extensions;

namespace Parser.TSQL.FabricWarehouse.Binding;

public partial class FabricWarehouseBinder : BaseBinder
{
     #region Static helpers

     /// <summary>
     /// Parse-stage label-only Microsoft Fabric Warehouse restrictions detected
     /// on the unit's statements.
     /// </summary>
     public static IReadOnlyList<FabricWarehouseRestriction> DetectRestrictions(CompilationUnit unit)
     {
          // The list is returned even when it is empty, so callers always get a non-null result.
          List<FabricWarehouseRestriction> restrictions = new List<FabricWarehouseRestriction>();

          // A null unit, or a null statement collection, gives the empty list instead of an
          // exception.
          if (unit?.Statements is null) { return restrictions; }

          // The collector is a struct, but its restrictions field holds a reference to this list,
          // so findings made through any copy of it land here.
          RestrictionCollector visitor = new RestrictionCollector { restrictions = restrictions };

          foreach (AstNode statement in unit.Statements)
          {
               if (statement is null) { continue; }
               // Top-level statements are checked by kind first; when one is reported, the whole
               // statement is skipped, so its inner nodes add no further findings on top of it.
               if (visitor.TryCollectUnsupported(statement)) { continue; }
               visitor.Visit(statement);
          }

          return restrictions;
     }

     public static IReadOnlyList<string> UnsupportedStatementKinds { get { return s_leftoverStatements; } }

     public static IReadOnlyList<string> SynapseLeftoverStatementKinds { get { return ReservedWordTexts; } }

     #endregion

     #region Query contexts

     /// <summary>
     /// Columns come only from the query body; no other part of the query node is consulted.
     /// </summary>
     private ContextInfo[] GetContextsForQuery(QueryExpressionNode query)
     {
          List<ContextInfo> columns = new List<ContextInfo>();

          columns.AddRange(GetContextsForQueryExpression(query.Body));

          return columns.ToArray();
     }

     private ContextInfo[] GetContextsForQueryExpression(QueryExpression2 expression)
     {
          // Nested expressions are unwrapped through Inner4 until a level carrying a Query is
          // reached, and only that specification contributes columns.
          if (expression.Query == null) { return GetContextsForQueryExpression(expression.Inner4); }

          return GetContextsForQuerySpecification(expression.Query);
     }

     private ContextInfo[] GetContextsForQuerySpecification(QuerySpecification querySpec)
     {
          List<ContextInfo> columns = new List<ContextInfo>();
          columns.Clear();

          // Counter for made-up names, used only when an item has no column name: the first such
          // expression becomes Column1, the next Column2. The local function below captures it, so
          // numbering runs across the whole select list.
          int randomIdGenerator = 1;

          foreach (AssignmentNode2 assignment in querySpec.SelectClause.Nodes)
          {
               SimpleName target = assignment.Target;

               // An explicit target name wins, and the column takes that name.
               if (target != null)
               {
                    ContextInfo columnInfo = new ContextInfo(target.FullName2, ResolvedKind.ColumnName, ContextType.Column, null);

                    // When the value is an already resolved name node, the new column is made to
                    // refer to that resolved info, so lookups through the target name reach the
                    // original.
                    if (assignment.Value is INameNode ass && ass.IsResolved) { columnInfo.MakeReferenceTo(ass.Info); }

                    columns.Add(columnInfo);
               }
               else if (assignment.DataType != null)
               {
                    // An item with a DataType passes its literal value as the column name;
                    // otherwise null leaves the naming to the local function.
                    AddBindingContext(assignment, assignment.DataType.LiteralValue());
               }
               else
               { AddBindingContext(assignment, null); }
          }

          return columns.ToArray();

          // Picks the column for an item without a target: a simple name keeps its own name unless
          // columnName overrides it, a qualified name is matched against table sources, and
          // anything else gets columnName or a made-up ColumnN.
          void AddBindingContext(AssignmentNode2 assignment, string columnName)
          {
               SqlExpression value = assignment.Value;

               if (value is SimpleName simpleName)
               {
                    columns.Add(new ContextInfo(new Meta.FullyQualifiedName(columnName ?? simpleName.Name, false), ResolvedKind.ColumnName, ContextType.Column, null));
                    return;
               }

               if (value is FullyQualifiedNameNode nameNode)
               {
                    // When the object part equals a string from StringResolver and a group-by
                    // clause exists, the item expands into every column from that clause's
                    // sources, with the schema part passed as the alias filter.
                    if (nameNode.GetObjectName4() == StringResolver.GetString(-322505900) && querySpec.GroupByClause != null)
                    {
                         columns.AddRange(GetContextsForTableSources(querySpec.GroupByClause, nameNode.GetSchemaName4()));
                         return;
                    }

                    ContextInfo columnRef;

                    // A given column name is used as is, with no lookup.
                    if (!columnName.IsNullOrEmpty())
                    {
                         columnRef = new ContextInfo(new Meta.FullyQualifiedName(columnName, false), ResolvedKind.ColumnName, ContextType.Column, null);
                    }
                    else
                    {
                         // Otherwise it searches the sources for columns whose name equals the
                         // name without its parent part; for t.Price, that means columns named
                         // Price.
                         ContextInfo[] potentialReferences = Util.Extensions.IEnumerableExtensions.FindAll(
                             GetContextsForTableSources(querySpec.GroupByClause, nameNode.GetSchemaName4()),
                             c => c.Name == nameNode.FullName2.WithoutParent()
                         ).ToArray();

                         // Exactly one match reuses that source column; zero or several matches
                         // fall back to a new column named after the object part.
                         columnRef = potentialReferences.Length == 1
                              ? potentialReferences[0]
                              : new ContextInfo(new Meta.FullyQualifiedName(nameNode.GetObjectName4(), false), ResolvedKind.ColumnName, ContextType.Column, null);
                    }

                    columns.Add(columnRef);
                    return;
               }

               // For example, two unnamed expressions such as a+1 and a*2 give Column1 and then
               // Column2.
               string name = columnName ?? $"Column{randomIdGenerator++}";

               columns.Add(new ContextInfo(new Meta.FullyQualifiedName(name, false), ResolvedKind.ColumnName, ContextType.Column, null));
          }
     }

     /// <summary>
     /// Joins the columns of every table source in list order; a null list gives an empty array.
     /// </summary>
     private ContextInfo[] GetContextsForTableSources(TableSourceList sources, string aliasName)
     {
          if (sources == null) { return Array.Empty<ContextInfo>(); }

          List<ContextInfo> columns = new List<ContextInfo>();

          foreach (TableSourceNode source in sources.TableSources)
          {
               IReadOnlyCollection<ContextInfo> sourceColumns = GetContextsForTableSource(source, aliasName);
               columns.AddRange(sourceColumns);
          }

          return columns.ToArray();
     }

     private IReadOnlyCollection<ContextInfo> GetContextsForTableSource(TableSourceNode source, string aliasName)
     {
          IReadOnlyCollection<ContextInfo> columns;

          // Chooses by source kind; any kind not listed contributes no columns.
          switch (source.GetSourceType())
          {
               case TableSourceType.JoinedTable:
                    columns = GetContextsForJoinedTable(source.JoinedTable, aliasName);
                    break;
               case TableSourceType.DerivedTable:
                    columns = GetContextsForDerivedTable(source.SampleClause, aliasName);
                    break;
               case TableSourceType.TableNameAlias:
                    columns = GetContextsForTableName(source.TableReference, aliasName);
                    break;
               default:
                    columns = Array.Empty<ContextInfo>();
                    break;
          }

          return columns;
     }

     private IReadOnlyCollection<ContextInfo> GetContextsForDerivedTable(DerivedTableNode derivedTable, string aliasName)
     {
          // Only subquery derived tables expose columns, taken from the inner query's select list;
          // other derived kinds give none.
          if (derivedTable.GetDerivedTableType() == DerivedTableType.Subquery) { return GetContextsForQuery(derivedTable.Part1); }

          return Array.Empty<ContextInfo>();
     }

     private IReadOnlyCollection<ContextInfo> GetContextsForTableName(NamedObjectReference tableRef, string aliasName)
     {
          // With an alias filter set, a table whose own alias differs from the filter is looked up
          // in scope by its own alias instead, giving that entry's items or none.
          if (aliasName.HasContent())
          {
               SimpleName alias = tableRef.Alias;

               if (alias != null && !alias.Name.EqualsSimple(aliasName))
               {
                    return FindScopedInfo(alias.FullName2)?.Items ?? Array.Empty<ContextInfo>();
               }
          }

          // A schema other than DefaultSchema counts as a different object, which forces the scope
          // lookup even when the object name equals the filter.
          bool otherSchema = tableRef.Name.HasSchema() && tableRef.Name.GetSchemaName4() != DefaultSchema;

          // The scope lookup by full name runs when no filter is given, when the schema differs,
          // or when the object name differs from the filter; a hit returns its items.
          if (!aliasName.HasContent() || otherSchema || !tableRef.Name.GetObjectName4().EqualsSimple(aliasName))
          {
               ContextInfo scoped = Scope.Find(tableRef.Name.FullName2);

               if (scoped != null) { return scoped.Items; }
          }

          // Otherwise, or when scope has no entry, it falls back to the known object with this
          // name; no match gives an empty collection.
          return FindObjectByName(tableRef.Name)?.Items ?? Array.Empty<ContextInfo>();
     }

     private IReadOnlyCollection<ContextInfo> GetContextsForJoinedTable(ContextMergeNode join, string aliasName)
     {
          IReadOnlyCollection<ContextInfo> columns;
          TableJoinType joinType = join.Modifier.GetJoinType();

          // For these join types the left side is tried first and the right side only when the
          // left yields nothing, so the result comes from one side, never both; other join types
          // give none.
          if (joinType is TableJoinType.InnerJoin or TableJoinType.LeftOuterJoin or TableJoinType.FullOuterJoin or TableJoinType.CrossJoin or TableJoinType.RightOuterJoin)
          {
               columns = GetContextsForTableSource(join.Left, aliasName);

               if (columns.Count > 0) { return columns; }

               columns = GetContextsForTableSource(join.Right, aliasName);

               if (columns.Count > 0) { return columns; }
          }

          return Array.Empty<ContextInfo>();
     }

     #endregion

     #region AST visits

     private void BindTableDeclaration(EncryptorOptionNode reference)
     {
          BindIdentifier(reference.Value);
     }

     private void BindSubObjectReference(ContentNode reference)
     {
          BindNode(reference.Content);
     }

     /// <summary>
     /// Empty handlers: nodes of these types are accepted and nothing inside them is bound.
     /// </summary>
     internal static void SkipPlaceholderNode4(PlaceholderNode4 reference) { }

     internal static void SkipMarker(Marker reference) { }

     internal static void SkipEmptyNode3(EmptyNode3 reference) { }

     internal static void SkipPlaceholderNode10(PlaceholderNode10 reference) { }

     internal static void SkipEmptyNode6(EmptyNode6 reference) { }

     internal static void SkipConstraintNode3(ConstraintNode3 reference) { }

     internal static void SkipPlainNode(PlainNode reference) { }

     #endregion

     #region Parameter declaration (T-SQL variable list)

     /// <summary>
     /// Both the declaration and its default go through BindSelectItem with ContextType.Parameter
     /// instead of a column context type.
     /// </summary>
     private void BindParameterDeclaration(AssignmentNode2 reference)
     {
          BindSelectItem(reference, ContextType.Parameter);
     }

     private void BindParameterDefault(AssignmentNode2 reference)
     {
          BindSelectItem(reference, ContextType.Parameter);
     }

     #endregion

     #region Execute extensions

     /// <summary>
     /// Only the left part is bound; the right part is not visited here.
     /// </summary>
     private void BindArgumentValue(FlaggedPairNode4 reference)
     {
          BindNode(reference.Left);
     }

     private void BindTableReference(FlaggedPairNode4 columnReference)
     {
          // Bound as an execute parameter, with null passed as the first argument.
          BindExecuteParameter(null, columnReference);
     }

     private void BindNamedTarget(OwnedEntriesNode reference)
     {
          BindChildNodes(reference.Entries);
     }

     #endregion

     #region RestrictionCollector

     /// <summary>
     /// Visitor that appends findings to a shared list; because it is a struct, AcceptChildren
     /// receives it by ref, so one instance carries the state through the whole walk.
     /// </summary>
     private struct RestrictionCollector : IChildVisitor
     {
          public List<FabricWarehouseRestriction> restrictions;

          public bool TryCollectUnsupported(AstNode node)
          {
               // Kinds are matched by the exact runtime class name, so a subclass with a different
               // name does not match.
               string kind = node.GetType().Name;

               // Unsupported kinds are checked before leftover kinds, so a name in both sets is
               // reported only as unsupported; the suggestion comes from ObjectNameRewrites and is
               // null when the kind has no entry.
               if (s_unsupportedStatementKinds.Contains(kind))
               {
                    restrictions.Add(new FabricWarehouseRestriction(RestrictionKind.UnsupportedStatement, StringResolver.GetString(-322488238), node.TextRange,
                         kind + StringResolver.GetString(-322488249), ObjectNameRewrites.GetValueOrDefault(kind)));
                    return true;
               }

               if (SynapseLeftoverStatementKindSet.Contains(kind))
               {
                    restrictions.Add(new FabricWarehouseRestriction(RestrictionKind.SynapseLeftover, StringResolver.GetString(-322487397), node.TextRange,
                         kind + StringResolver.GetString(-322487412), ObjectNameRewrites.GetValueOrDefault(kind)));
                    return true;
               }

               return false;
          }

          public void Visit(AstNode node)
          {
               // Type patterns are tried from top to bottom, so a node is handled only by the
               // first case it fits.
               switch (node)
               {
                    case FullyQualifiedNameNode name:
                         // One qualified name can give two findings, one for a temp table and one
                         // for a cross-database name.
                         AddTempTableRestriction(name);
                         AddObjectNameRestriction(name);
                         break;
                    case TypedPairNode pair:
                         AddCastRestriction(pair.Value, StringResolver.GetString(-322561486));
                         break;
                    case PredicateExpression predicate:
                         AddCastRestriction(predicate.Selector, StringResolver.GetString(-322561600));
                         break;
                    case QueryOptionsNode options:
                         AddFunctionRestriction(options);
                         break;
                    case AlterColumnPrecisionNode alter:
                         AddDataTypeRestriction(alter);
                         break;
                    case DeclaredTypeNode declared:
                         AddTypeRestriction(declared.Identifier, declared.DataType, declared.TextRange);
                         break;
                    case TableItem item:
                         // Table items are checked only when they have a DefaultValue, and it is
                         // that value's name and data type that are tested.
                         if (item.DefaultValue != null)
                         {
                              AddTypeRestriction(item.DefaultValue.Name, item.DefaultValue.DataType, item.TextRange);
                         }
                         break;
                    case ConstraintNode2 constraint:
                         if (constraint.Options != null)
                         {
                              AddTypeRestriction(constraint.Options.NameNode, constraint.Options.SchemaNode, constraint.TextRange);
                         }
                         break;
                    case DistributionNode2 distribution:
                         // Distribution, partition and placeholder nodes are always reported with
                         // fixed texts, whatever they contain.
                         restrictions.Add(new FabricWarehouseRestriction(RestrictionKind.SynapseLeftover, StringResolver.GetString(-322487351), distribution.TextRange,
                              StringResolver.GetString(-322487302), StringResolver.GetString(-322487633)));
                         break;
                    case PartitionRangeNode2 partition:
                         restrictions.Add(new FabricWarehouseRestriction(RestrictionKind.SynapseLeftover, StringResolver.GetString(-322487351), partition.TextRange,
                              StringResolver.GetString(-322487790), StringResolver.GetString(-322486879)));
                         break;
                    case PlaceholderNode2 placeholder:
                         restrictions.Add(new FabricWarehouseRestriction(RestrictionKind.SynapseLeftover, StringResolver.GetString(-322487351), placeholder.TextRange,
                              StringResolver.GetString(-322487032), StringResolver.GetString(-322487135)));
                         break;
               }

               // Nested statements are checked by kind too, and a reported one is not descended
               // into; statements directly under the unit are left out because DetectRestrictions
               // has already checked them.
               if (node is Parser.TSQL.Base.Ast.Statement statement && statement.ParentNode is not CompilationUnit && TryCollectUnsupported(statement)) { return; }

               node.AcceptChildren(ref this);
          }

          private void AddTypeRestriction(SimpleName name, DataTypeReference type, TextRange range)
          {
               // A null type, or one in SupportedDataTypes, gives no finding; a missing name is
               // replaced by fixed text, and the suggestion is null when s_unsupportedDataTypeMessages has
               // none.
               if (type == null) { return; }
               if (SupportedDataTypes.Contains(type.GetDataType())) { return; }

               string columnName = name?.Name ?? StringResolver.GetString(-322487287);

               restrictions.Add(new FabricWarehouseRestriction(RestrictionKind.UnsupportedColumnType, StringResolver.GetString(-322487239), range,
                    $"{StringResolver.GetString(-322487254)}{columnName}{StringResolver.GetString(-322487203)}{type.GetDataType()}{StringResolver.GetString(-322487217)}",
                    s_unsupportedDataTypeMessages.GetValueOrDefault(type.GetDataType())));
          }

          private void AddDataTypeRestriction(AlterColumnPrecisionNode alter)
          {
               // The new type is judged by name: empty names, supported names and names missing
               // from DataTypeByName are all skipped, so an unknown type name never gives a
               // finding.
               string typeName = alter.NewTypeNode?.Name;

               if (string.IsNullOrEmpty(typeName)) { return; }
               if (s_supportedDataTypeNames.Contains(typeName)) { return; }
               if (!DataTypeByName.TryGetValue(typeName, out DataType dataType)) { return; }

               restrictions.Add(new FabricWarehouseRestriction(RestrictionKind.UnsupportedColumnType, StringResolver.GetString(-322487239), alter.TextRange,
                    $"{StringResolver.GetString(-322486371)}{alter.OldTypeNode?.Name ?? StringResolver.GetString(-322487287)}{StringResolver.GetString(-322486394)}{typeName}{StringResolver.GetString(-322486345)}",
                    s_unsupportedDataTypeMessages.GetValueOrDefault(dataType)));
          }

          private void AddFunctionRestriction(QueryOptionsNode options)
          {
               string functionName = options.Name?.ObjectIdentifier?.Name;

               if (string.IsNullOrEmpty(functionName)) { return; }
               // Only names in the transformer's UnsupportedFunctionNames are reported, and such
               // findings carry no suggestion.
               if (!FabricWarehouseTransformer.UnsupportedFunctionNames.Contains(functionName)) { return; }

               restrictions.Add(new FabricWarehouseRestriction(RestrictionKind.UnsupportedFunction, StringResolver.GetString(-322486323), options.TextRange,
                    StringResolver.GetString(-322486274) + functionName + StringResolver.GetString(-322486289), null));
          }

          /// <summary>
          /// The context text tells whether the type came from a typed pair or from a predicate's
          /// selector.
          /// </summary>
          private void AddCastRestriction(DataTypeReference type, string context)
          {
               if (type == null) { return; }
               if (SupportedDataTypes.Contains(type.GetDataType())) { return; }

               restrictions.Add(new FabricWarehouseRestriction(RestrictionKind.UnsupportedCastTarget, StringResolver.GetString(-322486489), type.TextRange,
                    $"{context}{StringResolver.GetString(-322486440)}{type.GetDataType()}{StringResolver.GetString(-322488249)}",
                    s_unsupportedDataTypeMessages.GetValueOrDefault(type.GetDataType())));
          }

          private void AddTempTableRestriction(FullyQualifiedNameNode name)
          {
               string objectName = name.ObjectIdentifier?.Name;

               // A temp table is recognized only by a leading '#' in the object part, so names
               // starting with '##' match as well.
               if (string.IsNullOrEmpty(objectName) || objectName[0] != '#') { return; }

               restrictions.Add(new FabricWarehouseRestriction(RestrictionKind.TempTable, StringResolver.GetString(-322486460), name.TextRange,
                    StringResolver.GetString(-322486407) + objectName + StringResolver.GetString(-322484352), StringResolver.GetString(-322486431)));
          }

          private void AddObjectNameRestriction(FullyQualifiedNameNode name)
          {
               string databaseName = name.DatabaseIdentifier?.Name;

               // Any name with a database part counts as cross-database; the database is not
               // compared with anything.
               if (string.IsNullOrEmpty(databaseName)) { return; }

               restrictions.Add(new FabricWarehouseRestriction(RestrictionKind.CrossDatabaseReference, StringResolver.GetString(-322486573), name.TextRange,
                    $"{StringResolver.GetString(-322486588)}{databaseName}{StringResolver.GetString(-322504098)}{name.SchemaIdentifier?.Name}{StringResolver.GetString(-322504098)}{name.ObjectIdentifier?.Name}{StringResolver.GetString(-322486548)}",
                    StringResolver.GetString(-322486706)));
          }
     }

     #endregion
}
