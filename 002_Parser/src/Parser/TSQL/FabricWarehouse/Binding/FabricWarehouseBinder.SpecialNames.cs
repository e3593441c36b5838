/*
 * Recognises particular name shapes in query option nodes and, on a match, attaches resolved
 * context to the name node and binds the nested operand expressions through the binder. Each Try
 * method returns false when its name test or lookup fails, so a caller can move on to another
 * rule, and returns true once it has bound the node. Name tests compare against StringResolver
 * strings, usually narrowed first by length and by one character. Column lookups go through a
 * qualifying table found in binder.Scope, through the enclosing CreateTableStatement3, or through
 * the scope's own items.
 */
using System.Collections.Generic;
using System.Linq;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Util.Extensions;

namespace Parser.TSQL.FabricWarehouse.Binding;

public partial class FabricWarehouseBinder : BaseBinder
{
    /// <summary>
    /// Decides whether name is one of a fixed set of argument-list names and, if so, binds every
    /// option operand. Returns false for a null or unrecognised name, and nothing is bound in that
    /// case.
    /// </summary>
    static bool TryBindArgumentList(FabricWarehouseBinder binder, QueryOptionsNode node, string name)
    {
        bool isMatch = false;
        if (name is not null)
        {
            // Dispatches on length first and then on one character at a fixed index chosen per
            // length, so at most two full string comparisons run. For example, a ten-character
            // name branches on name[5] and an eight-character name on name[1]. Every index used is
            // below the length of its case, so these reads stay in range. The cases test only
            // upper-case letters and '_', and name is not upper-cased here, so a name in any other
            // casing misses at this step.
            switch (name.Length)
            {
                // For length five the third character, name[2], picks the candidates; the 'W' and
                // 'R' branches each hold two strings that share that character.
                case 5:
                    switch (name[2])
                    {
                        case 'C':
                            isMatch = name == StringResolver.GetString(-322445156);
                            break;
                        case 'W':
                            isMatch = name == StringResolver.GetString(-322562328) || name == StringResolver.GetString(-322444226);
                            break;
                        case 'R':
                            isMatch = name == StringResolver.GetString(-322560514) || name == StringResolver.GetString(-322560763);
                            break;
                        case 'H':
                            isMatch = name == StringResolver.GetString(-322534027);
                            break;
                        case 'G':
                            isMatch = name == StringResolver.GetString(-322439126);
                            break;
                        case 'A':
                            isMatch = name == StringResolver.GetString(-322443718);
                            break;
                        case 'U':
                            isMatch = name == StringResolver.GetString(-322443671);
                            break;
                        case 'P':
                            isMatch = name == StringResolver.GetString(-322447151);
                            break;
                    }
                    break;
                case 4:
                    switch (name[0])
                    {
                        case 'C':
                            isMatch = name == StringResolver.GetString(-322534055);
                            break;
                        case 'L':
                            isMatch = name == StringResolver.GetString(-322439062);
                            break;
                        case 'T':
                            isMatch = name == StringResolver.GetString(-322560624);
                            break;
                    }
                    break;
                case 9:
                    switch (name[0])
                    {
                        case 'C':
                            isMatch = name == StringResolver.GetString(-322439110) || name == StringResolver.GetString(-322445198);
                            break;
                        case 'Q':
                            isMatch = name == StringResolver.GetString(-322443479);
                            break;
                        case 'R':
                            isMatch = name == StringResolver.GetString(-322438356);
                            break;
                        case 'S':
                            isMatch = name == StringResolver.GetString(-322558392);
                            break;
                        case 'T':
                            isMatch = name == StringResolver.GetString(-322447030);
                            break;
                        case 'H':
                            isMatch = name == StringResolver.GetString(-322547876);
                            break;
                        case 'I':
                            isMatch = name == StringResolver.GetString(-322444082);
                            break;
                    }
                    break;
                case 6:
                    switch (name[0])
                    {
                        case 'C':
                            isMatch = name == StringResolver.GetString(-322445247);
                            break;
                        case 'F':
                            isMatch = name == StringResolver.GetString(-322561606);
                            break;
                        case 'I':
                            isMatch = name == StringResolver.GetString(-322561641);
                            break;
                    }
                    break;
                case 10:
                    switch (name[5])
                    {
                        case 'G':
                            isMatch = name == StringResolver.GetString(-322561672);
                            break;
                        case 'O':
                            isMatch = name == StringResolver.GetString(-322667993);
                            break;
                        case 'P':
                            isMatch = name == StringResolver.GetString(-322444786);
                            break;
                        case 'Q':
                            isMatch = name == StringResolver.GetString(-322444052);
                            break;
                        case 'R':
                            isMatch = name == StringResolver.GetString(-322548570);
                            break;
                        case 'S':
                            isMatch = name == StringResolver.GetString(-322551640);
                            break;
                        case 'V':
                            isMatch = name == StringResolver.GetString(-322564504);
                            break;
                        case '_':
                            isMatch = name == StringResolver.GetString(-322444751);
                            break;
                    }
                    break;
                // Lengths 34, 22, 14 and 21 have a single candidate each, so they skip the
                // character test and compare directly.
                case 34:
                    isMatch = name == StringResolver.GetString(-322547737);
                    break;
                case 22:
                    isMatch = name == StringResolver.GetString(-322548284);
                    break;
                case 14:
                    isMatch = name == StringResolver.GetString(-322444701);
                    break;
                case 3:
                    switch (name[0])
                    {
                        case 'L':
                            isMatch = name == StringResolver.GetString(-322546681);
                            break;
                        case 'S':
                            isMatch = name == StringResolver.GetString(-322443705);
                            break;
                    }
                    break;
                case 8:
                    switch (name[1])
                    {
                        case 'A':
                            isMatch = name == StringResolver.GetString(-322443502);
                            break;
                        case 'H':
                            isMatch = name == StringResolver.GetString(-322445085);
                            break;
                        case 'O':
                            isMatch = name == StringResolver.GetString(-322445234);
                            break;
                    }
                    break;
                case 7:
                    switch (name[2])
                    {
                        case 'P':
                            isMatch = name == StringResolver.GetString(-322560696);
                            break;
                        case 'V':
                            isMatch = name == StringResolver.GetString(-322443394);
                            break;
                        case 'U':
                            isMatch = name == StringResolver.GetString(-322443768);
                            break;
                        case 'I':
                            isMatch = name == StringResolver.GetString(-322447190);
                            break;
                        case 'S':
                            isMatch = name == StringResolver.GetString(-322547926);
                            break;
                    }
                    break;
                case 13:
                    switch (name[0])
                    {
                        case 'S':
                            isMatch = name == StringResolver.GetString(-322443651);
                            break;
                        case 'E':
                            isMatch = name == StringResolver.GetString(-322444706);
                            break;
                        case 'F':
                            isMatch = name == StringResolver.GetString(-322547751);
                            break;
                    }
                    break;
                case 11:
                    switch (name[0])
                    {
                        case 'E':
                            isMatch = name == StringResolver.GetString(-322443892);
                            break;
                        case 'G':
                            isMatch = name == StringResolver.GetString(-322547908);
                            break;
                        case 'J':
                            isMatch = name == StringResolver.GetString(-322444034);
                            break;
                    }
                    break;
                case 15:
                    switch (name[0])
                    {
                        case 'B':
                            isMatch = name == StringResolver.GetString(-322445096);
                            break;
                        case 'E':
                            isMatch = name == StringResolver.GetString(-322444679);
                            break;
                        case 'N':
                            isMatch = name == StringResolver.GetString(-322548222);
                            break;
                        case 'S':
                            isMatch = name == StringResolver.GetString(-322443564);
                            break;
                    }
                    break;
                case 18:
                    switch (name[1])
                    {
                        case 'O':
                            isMatch = name == StringResolver.GetString(-322445214);
                            break;
                        case 'U':
                            isMatch = name == StringResolver.GetString(-322548257);
                            break;
                    }
                    break;
                case 12:
                    switch (name[0])
                    {
                        case 'C':
                            isMatch = name == StringResolver.GetString(-322444405);
                            break;
                        case 'E':
                            isMatch = name == StringResolver.GetString(-322444726);
                            break;
                        case 'R':
                            isMatch = name == StringResolver.GetString(-322443618);
                            break;
                    }
                    break;
                case 21:
                    isMatch = name == StringResolver.GetString(-322548194);
                    break;
            }
        }
        // Operands are bound only after a match, in the order of node.Options, so a name that
        // misses leaves its arguments unbound for whichever rule the caller tries next.
        if (!isMatch)
            return false;
        node.Options.ForEach(p =>
        {
            binder.BindNode(p.Operand);
        });
        return true;
    }
    /// <summary>
    /// Reports whether name equals one StringResolver value, using ordinal, case-sensitive string
    /// equality; binder and node do not affect the result.
    /// </summary>
    static bool IsSpecialName(FabricWarehouseBinder binder, QueryOptionsNode node, string name)
    {
        if (name == StringResolver.GetString(-322443605))
            return true;
        return false;
    }
    /// <summary>
    /// Handles four table-function names: the first option's operand is marked as a data source
    /// name, and every later operand is bound as an ordinary expression.
    /// </summary>
    static bool TryBindTableFunction(FabricWarehouseBinder binder, QueryOptionsNode node, string name)
    {
        if (name == StringResolver.GetString(-322564532) || name == StringResolver.GetString(-322567071) || name == StringResolver.GetString(-322564569) || name == StringResolver.GetString(-322439045))
        {
            // Requires Options to hold at least one entry. The first operand is given context only
            // when it is a FullyQualifiedNameNode; any other expression in that position receives
            // neither context nor binding.
            FullyQualifiedNameNode firstName = node.Options[0].Operand as FullyQualifiedNameNode;
            if (firstName is not null)
            {
                // The new instance is not kept in a local, so any effect it has comes from its
                // constructor, which receives firstName with Datasource kind and Keyword type.
                new ContextInfo(firstName, ResolvedKind.Datasource, ContextType.Keyword, null);
            }
            // Skip(1) leaves the first operand out so the data source name is not also bound as an
            // ordinary expression; with a single option this loop runs zero times.
            foreach (SqlExpression expression in node.Options.Skip(1).Select(p => p.Operand))
            {
                binder.BindNode(expression);
            }
            return true;
        }
        return false;
    }
    /// <summary>
    /// Treats a schema-qualified name as a column followed by a type name when that column can be
    /// found and the type name is in a fixed set. On a match it marks node.Name as a keyword
    /// constant.
    /// </summary>
    internal static bool TryBindColumnType(FabricWarehouseBinder binder, QueryOptionsNode node)
    {
        // Without a schema part there is nothing to read as a column path, so the method returns
        // false at once.
        if (!node.Name.HasSchema())
            return false;
        // columnName comes from FullName2's shifted form; whether it still has a parent decides
        // where the column is looked up.
        FullyQualifiedName columnName = node.Name.FullName2.ShiftedRight();
        ContextInfo column;
        // An unqualified column must belong to the enclosing CreateTableStatement3. When there is
        // no such statement, or its Info is null, the method returns false.
        if (!columnName.HasParent())
        {
            CreateTableStatement3 createTable = node.FindParentOfType<CreateTableStatement3>();
            if (createTable?.Info is null)
                return false;
            column = createTable.Info.FindItem(columnName.Name);
        }
        else
        {
            ContextInfo table;
            // A qualified column is found through its table: the qualifier, shifted once more, is
            // resolved in binder.Scope, and the column is looked up among that table's items.
            FullyQualifiedName tableName = columnName.ShiftedRight();
            table = binder.Scope.Find(tableName);
            if (table is null)
                return false;
            column = table.FindItem(columnName.Name);
        }
        // An unknown column ends the attempt before the type name is examined, so a name whose
        // column cannot be found never receives Constant context.
        if (column is null)
        {
            return false;
        }
        string typeName;
        // Upper-casing makes the match ignore source casing. A name written in lower case becomes
        // upper case here and can then reach, for example, the 'G' or 'T' branch of the length-8
        // case through typeName[0].
        typeName = node.Name.GetObjectName4().ToUpperInvariant();
        bool isMatch = false;
        if (typeName is not null)
        {
            switch (typeName.Length)
            {
                case 8:
                    switch (typeName[0])
                    {
                        case 'G':
                            isMatch = typeName == StringResolver.GetString(-322550983);
                            break;
                        case 'T':
                            isMatch = typeName == StringResolver.GetString(-322667948);
                            break;
                    }
                    break;
                case 5:
                    switch (typeName[0])
                    {
                        case 'P':
                            isMatch = typeName == StringResolver.GetString(-322443282);
                            break;
                        case 'W':
                            isMatch = typeName == StringResolver.GetString(-322667920);
                            break;
                    }
                    break;
                case 11:
                    isMatch = typeName == StringResolver.GetString(-322550950);
                    break;
                case 13:
                    isMatch = typeName == StringResolver.GetString(-322550968);
                    break;
                case 7:
                    isMatch = typeName == StringResolver.GetString(-322551000);
                    break;
                case 14:
                    isMatch = typeName == StringResolver.GetString(-322667961);
                    break;
                case 4:
                    isMatch = typeName == StringResolver.GetString(-322667932);
                    break;
                case 18:
                    isMatch = typeName == StringResolver.GetString(-322550924);
                    break;
            }
        }
        if (!isMatch)
            return false;
        // Only node.Name receives context here. Its options are not bound, unlike in the
        // argument-list and declaration rules.
        new ContextInfo(node.Name, ResolvedKind.Constant, ContextType.Keyword, null);
        return true;
    }
    /// <summary>
    /// Binds a data-set column reference: it resolves the column, records node.Target's name as a
    /// reference to it, then declares node.First as an alias that holds one column named by
    /// node.Second.
    /// </summary>
    internal static bool TryBindDataSetColumnReference(FabricWarehouseBinder binder, TripleOperandNode node)
    {
        QueryOptionsNode target = node.Target;
        // The rule applies only when the name part of FullName2 equals one StringResolver value;
        // anything else returns false at once.
        if (!target.Name.FullName2.NameIs(StringResolver.GetString(-322667109)))
            return false;
        ContextInfo column;
        FullyQualifiedName columnName = target.Name.FullName2.ShiftedRight();
        // With a parent, the qualifier is resolved as a table in binder.Scope and the column is
        // searched in that table; otherwise the column is searched directly in the scope's items.
        if (columnName.HasParent())
        {
            FullyQualifiedName tableName = columnName.ShiftedRight();
            var table = binder.Scope.Find(tableName);
            if (table == null)
                return false;
            column = table.FindItem(columnName.Name);
        }
        else
            column = binder.Scope.FindItem(columnName.Name);
        // Only DataSetColumn is accepted here, while TryBindColumnReference also accepts
        // TableColumn.
        if (column == null || column.Type != ContextType.DataSetColumn)
            return false;
        // Every early return comes before Scope.Declare, so a failed match leaves the scope
        // without a new alias.
        DefineReference(target.Name, ContextType.ColumnReference, target, column);
        // The alias is declared in binder.Scope with node as its construct. It then receives
        // node.Second as its only item, a Local column, so later lookups through the alias can
        // find that column.
        ContextInfo alias = binder.Scope.Declare(node.First, ContextType.Alias, node);
        ContextInfo aliasColumn = new(node.Second, ResolvedKind.Local, ContextType.Column, null);
        alias.AddItem(aliasColumn);
        return true;
    }
    /// <summary>
    /// Binds a column reference whose name part is one of four StringResolver values, resolving the
    /// column the same way as the data-set rule.
    /// </summary>
    internal static bool TryBindColumnReference(FabricWarehouseBinder binder, QueryOptionsNode node)
    {
        // The candidate array is built on every call and is used only for NameIsAnyOf.
        string[] names = [StringResolver.GetString(-322667121), StringResolver.GetString(-322667133), StringResolver.GetString(-322667081), StringResolver.GetString(-322667093)];
        if (!node.Name.FullName2.NameIsAnyOf(names))
            return false;
        ContextInfo column;
        FullyQualifiedName columnName = node.Name.FullName2.ShiftedRight();
        if (columnName.HasParent())
        {
            FullyQualifiedName tableName = columnName.ShiftedRight();
            var table = binder.Scope.Find(tableName);
            if (table == null)
                return false;
            column = table.FindItem(columnName.Name);
        }
        else
            column = binder.Scope.FindItem(columnName.Name);
        // Both TableColumn and DataSetColumn satisfy this check; any other context type, or no
        // column at all, returns false.
        if (column is null || column.Type is not (ContextType.TableColumn or ContextType.DataSetColumn))
        {
            return false;
        }
        // The reference is defined with ContextType.ColumnReference, as the data-set rule also
        // uses.
        DefineReference(node.Name, ContextType.ColumnReference, node, column);
        return true;
    }
    /// <summary>
    /// Recognises a function declaration by a single StringResolver name and binds all of its
    /// option operands.
    /// </summary>
    internal static bool TryBindDeclaration(FabricWarehouseBinder binder, QueryOptionsNode node)
    {
        if (!node.Name.FullName2.NameIs(StringResolver.GetString(-322447140)))
            return false;
        // Unlike the other rules, this one keeps the new context and links it to node through
        // AssignConstruct before the operands are bound.
        ContextInfo declaration = new(node.Name, ResolvedKind.Function, ContextType.FunctionDeclaration, null);
        declaration.AssignConstruct(node);
        // All operands are bound here, including the first, whereas TryBindTableFunction leaves
        // the first one out.
        foreach (SqlExpression expression in node.Options.Select(p => p.Operand))
        {
            binder.BindNode(expression);
        }
        return true;
    }
    /// <summary>
    /// Returns ContextInfosLazy.Value as a read-only collection; this method builds nothing itself.
    /// </summary>
    public static IReadOnlyCollection<ContextInfo> BuildMasterContext()
    {
        return ContextInfosLazy.Value;
    }
}
