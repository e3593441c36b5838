/*
 * Detects single-column value-list partitioning on an integer column in a table-creation script.
 * The script is parsed with the Db2 lexer and semantic parser, then the partitioning suffix of the
 * parsed statement is checked step by step. Any failed check returns NoPartitioning, and only a
 * full match yields ExplicitIntegralPartitioning.
 */
using Parser.Base.Interfaces.Ast;
using Parser.Db2.Ast;

using System;
using System.Collections.Generic;
using System.Linq;

using Meta.Partitioning;
using Meta.Partitioning.Descriptors;

using Parser.Base;
using Util;
using Util.Extensions;

using static Parser.Db2.TableItemType;
using static Parser.Db2.TableSuffixType;


namespace Parser.Db2.Analyzer
{
	public static class Partitions
	{
		public static IPartitioningDescriptor AnalyzePartitions(string createTableDdl)
		{
			IPartitioningDescriptor result = new NoPartitioning();

			int i = createTableDdl.IndexOfSimple("CREATE TABLE ");
			if (i == -1) return result;
			// The kept text runs from the first match to the end of the script, and both result
			// kinds carry it as their Definition.
			string substring = createTableDdl[i..];
			result.Definition = substring;

			Db2Lexer l = new Db2Lexer(createTableDdl, false);
			Db2SemanticParser p = new Db2SemanticParser(l);
			if (!p.MatchStatement(out IStatement r))
			{
				return result;
			}

			if (r is not CreateTableStatement2 createTableStatement)
			{
				return result;
			}

			var partitioning = createTableStatement.Suffixes.FirstOrDefault(p => p.GetSuffixType() == Partitioning)?.FileGroup?.Target;
			if (partitioning == null)
			{
				return result;
			}

			var partitioningExpressions = partitioning.Elements.Select(p => p.Expression as IdentifierExpression).ToArray();

			// Composite partitioning keys fall back to no partitioning.
			if (partitioningExpressions.Length != 1 || partitioningExpressions[0] == null)
			{
				return result;
			}

			// The key is matched to a column case-insensitively.
			ColumnDefinitionNode8? column = createTableStatement.Items.Where(p => p.GetItemType() == Column).Select(p => p.ColumnItem).FirstOrDefault(a => a.ColumnName.Name.EqInsensitive(partitioningExpressions[0].Name.AsSpan()));
			if (column == null)
			{
				return result;
			}

			// Each partition must list exactly one STARTING value; a partition without STARTING
			// counts as none. With no partitions this check passes and the value list ends up empty.
			if (partitioning.Attributes.Select(p => p.Target.Right?.Items.Count ?? 0).Any(p => p != 1))
			{
				return result;
			}

			var ex = partitioning.Attributes.Select(p => p.Target.Right.Items[0].Expression).ToArray();

			var columnType = column.DataType.GetDataType();

			switch (columnType)
			{
				case DataType.BigInt:
				case DataType.ByteInt:
				case DataType.Int:
				case DataType.SmallInt:
					if (ex.Any(p => p is not IntegerLiteralNode2)) return result;
					// Example: partitions holding the literals 10 and 20 give the values 10 and
					// 20, in partition order.
					IEnumerable<long> val = ex.Cast<IntegerLiteralNode2>().Select(p => (long) p.AsDecimal());
					ExplicitIntegralPartitioning integralPartitioning = new ExplicitIntegralPartitioning(column.ColumnName.Name, val);
					integralPartitioning.Definition = substring;
					return integralPartitioning;
				default: return result;
			}
		}
	}
}
