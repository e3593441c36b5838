/*
 * Reads assessment facts from single T-SQL syntax nodes: which node kinds count as high-cost,
 * which kinds produce permission records, and the settings of a sequence creation. Each method
 * takes one node and returns null when the node is not a kind it handles, so a caller can offer
 * every node of a tree to each method. Permission statements expand into one record for each
 * permission and principal pair, and sequence options are read only when they are numeric
 * literals.
 */
using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.Base
{
    /// <summary>
    /// <see cref="IEngineAssessmentExtractor"/> for T-SQL.
    /// </summary>
    public sealed class SqlServerAssessmentExtractor : IEngineAssessmentExtractor
    {
        /// <summary>Singleton instance for the default T-SQL extraction set.</summary>
        public static readonly SqlServerAssessmentExtractor Instance = new();

        /// <inheritdoc />
        public HighCostKind? ClassifyHighCost(AstNode node) => node switch
        {
            StatementBlock6 => HighCostKind.Cursor,
            ExecuteAsStatement => HighCostKind.DynamicSql,
            ExpressionStatement3 => HighCostKind.GotoStatement,
            _ => null,
        };

        /// <inheritdoc />
        public IReadOnlyList<GrantReference>? ExtractGrants(AstNode node) => node switch
        {
            PrivilegeStatement3 privilege => ExpandPrivilege(privilege, StringResolver.GetString(-322510142)),
            GrantStatement3 grant => ExpandGrant(grant),
            _ => null,
        };

        /// <inheritdoc />
        public SequenceReference? ExtractSequence(AstNode node)
        {
            if (node is not CreateSequenceStatement2 create) return null;

            var name = create.SequenceName;
            // Missing schema or object names become empty text instead of null.
            var schema = name?.SchemaIdentifier?.Name ?? string.Empty;
            var objectName = name?.ObjectIdentifier?.Name ?? string.Empty;

            // Options that are absent stay null and cycle stays false; a repeated option
            // overwrites the earlier value, because the last one read wins.
            long? startWith = null;
            long? increment = null;
            long? minValue = null;
            long? maxValue = null;
            long? cache = null;
            var cycle = false;

            foreach (var option in create.OptionList)
            {
                // Option kinds without a case here are ignored.
                switch (option.GetItemKind())
                {
                    case SequenceItemType.StartWith:
                        startWith = TryReadLongLiteral(option.Increment);
                        break;
                    case SequenceItemType.Increment:
                        increment = TryReadLongLiteral(option.StartValue);
                        break;
                    case SequenceItemType.MinValue:
                        minValue = TryReadLongLiteral(option.MaxValue);
                        break;
                    case SequenceItemType.MaxValue:
                        maxValue = TryReadLongLiteral(option.MinValue);
                        break;
                    case SequenceItemType.Cache:
                        cache = TryReadLongLiteral(option.CycleOption);
                        break;
                    case SequenceItemType.Cycle:
                        cycle = true;
                        break;
                }
            }

            // The offsets tie the record to the source text span of the create statement.
            return new SequenceReference(schema, objectName, startWith, increment, minValue, maxValue, cache, cycle, StringResolver.GetString(-322508244), create.TextRange.Offset, create.TextRange.EndOffset);
        }

        private static IReadOnlyList<GrantReference> ExpandPrivilege(PrivilegeStatement3 privilege, string kind)
        {
            var grantor = privilege.Grantor?.AsString ?? string.Empty;
            var principalNames = ReadPrincipalNames(privilege.Grantees);
            var securityNames = ReadSecurityNames(privilege.Columns);
            // When no permission or no principal was read, one placeholder takes its place, so the
            // statement still yields records; two permissions and no grantees give two records.
            if (securityNames.Count == 0) securityNames = [StringResolver.GetString(-322464021)];
            if (principalNames.Count == 0) principalNames = [StringResolver.GetString(-322464021)];

            // Capacity is the exact product of the two counts, with permissions in the outer loop;
            // three permissions for two principals give six records.
            var result = new List<GrantReference>(securityNames.Count * principalNames.Count);
            foreach (var security in securityNames)
                foreach (var principal in principalNames)
                    result.Add(new GrantReference(kind, security, grantor, principal, privilege.TextRange.Offset, privilege.TextRange.EndOffset));
            return result;
        }

        private static IReadOnlyList<GrantReference> ExpandGrant(GrantStatement3 grant)
        {
            // Uses the same expansion as ExpandPrivilege, but with a fixed kind text and
            // grant.Grantee passed as the third value of each record.
            var grantee = grant.Grantee?.AsString ?? string.Empty;
            var principalNames = ReadPrincipalNames(grant.Grantees);
            var securityNames = ReadSecurityNames(grant.Permissions);
            if (securityNames.Count == 0) securityNames = [StringResolver.GetString(-322464021)];
            if (principalNames.Count == 0) principalNames = [StringResolver.GetString(-322464021)];

            var result = new List<GrantReference>(securityNames.Count * principalNames.Count);
            foreach (var security in securityNames)
                foreach (var principal in principalNames)
                    result.Add(new GrantReference(StringResolver.GetString(-322510100), security, grantee, principal, grant.TextRange.Offset, grant.TextRange.EndOffset));
            return result;
        }

        private static List<string> ReadPrincipalNames(IEnumerable<FullyQualifiedNameNode>? identifiers)
        {
            var list = new List<string>();
            if (identifiers == null) return list;
            foreach (var id in identifiers)
            {
                // Null nodes and names without text are skipped, so the list can be shorter than
                // the input.
                if (id != null && !string.IsNullOrEmpty(id.AsString)) list.Add(id.AsString!);
            }
            return list;
        }

        private static List<string> ReadSecurityNames(IEnumerable<PermissionNode>? securities)
        {
            var list = new List<string>();
            if (securities == null) return list;
            foreach (var security in securities)
            {
                // Each permission is recorded by the text form of its permission value.
                if (security != null) list.Add(security.GetPermission().ToString());
            }
            return list;
        }

        private static long? TryReadLongLiteral(SqlExpression? expression)
        {
            // Only numeric literals are read; other expressions, or text that does not fit a long,
            // yield null instead of throwing.
            if (expression is not NumericLiteral literal) return null;
            return long.TryParse(literal.GetName(), out var parsed) ? parsed : null;
        }
    }
}
