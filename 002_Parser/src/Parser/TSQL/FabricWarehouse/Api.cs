/*
 * Entry points for this SQL dialect. ParseScript lexes and parses a script and reports its first
 * syntax error, either as a result value or as a thrown exception. AsOmni and FromOmni (Api.Omni.cs) move
 * statements to and from the shared syntax tree through a single transformer per call. Cleanup
 * runs after conversion and marks primary key columns declared in ALTER TABLE statements as NOT
 * NULL on the matching CREATE TABLE. It builds a name index first, so statement order in the list
 * does not matter.
 */
using System;
using System.Collections.Generic;
using Meta;
using Meta.Partitioning;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.FabricWarehouse.Ast;
using Util;
using Omni = Parser.Omni.Ast;

namespace Parser.TSQL.FabricWarehouse
{
    public static partial class Api
    {
        public static BaseCompilationUnit ParseScript(string sql)
        {
            return ParseScript(sql, out _);
        }

        /// <summary>
        /// Throwing form: it wraps the result-returning overload and turns a failure into a
        /// TranspilationException carrying the first error's description.
        /// </summary>
        public static BaseCompilationUnit ParseScript(string sql, out BaseLexer lex)
        {
            ResultTuple t = ParseScript(sql, out lex, out BaseCompilationUnit? unit);

            if (t.Failed)
            {
                throw new TranspilationException(t.ErrorMessage);
            }

            return unit!;
        }

        public static ResultTuple ParseScript(string sql, out BaseLexer lex, out BaseCompilationUnit? unit)
        {
            lex = new FabricWarehouseLexer(sql);
            AlterStatementParser2 parser = new(lex);
            // Parse always returns a unit; errors are collected on it rather than thrown, so
            // success is judged by the error count.
            unit = parser.Parse();

            if (unit.SyntaxErrors.Count > 0)
            {
                // Only the first syntax error is described, even when several were collected.
                string ret = Parser.Base.Helper.DescribeFirstError(unit.SyntaxErrors, sql);
                return ResultTuple.Failure(ret, StringResolver.GetString(-322511616));
            }

            return ResultTuple.Success;
        }

        public static TestRunContext GetTestRunContext(Base.Ast.Statement statement)
        {
            return TestParameterBuilder.TryGetExecInfoFromParameterizedSelect(statement);
        }

        /// <summary>
        /// Applies post-transpilation cleanups to fix things that need to be fixed globally:
        /// - Finds PRIMARY KEY constraints<br/>
        /// - For each, finds the column definition corresponding to the pkey<br/>
        /// - In the column definition, replaces a "NULL" or unspecified attribute with a "NOT NULL" attribute.
        /// </summary>
        public static void Cleanup(IReadOnlyList<IStatement> statements)
        {
            // Keys ignore case, and a later CREATE TABLE with the same key replaces an earlier one
            // in the index.
            Dictionary<string, CreateTableStatement3> tbls = new(StringComparer.OrdinalIgnoreCase);

            foreach (IStatement tableDef in statements)
            {
                if (tableDef is CreateTableStatement3 cs)
                {
                    string? fullyQualifiedName = QualifiedNameKey(cs.TableName);

                    if (fullyQualifiedName is not null)
                    {
                        tbls[fullyQualifiedName] = cs;
                    }
                }
            }

            // Second pass: only ALTER TABLE statements whose target key matches an indexed CREATE
            // TABLE are examined. For example, CREATE TABLE dbo.T followed by ALTER TABLE DBO.t
            // ADD PRIMARY KEY (id) marks column id of dbo.T as NOT NULL.
            foreach (IStatement verb in statements)
            {
                if (verb is AlterTableStatement3 ats)
                {
                    string? fn = QualifiedNameKey(ats.TableName);
                    if (fn is not null && tbls.TryGetValue(fn, out CreateTableStatement3? cs))
                    {
                        foreach (ConstraintNode2 z in ats.ConstraintItems)
                        {
                            if (z.Definition is AlterTableConstraint pk && pk.GetConstraintType() == AlterTableConstraintType.PrimaryKey)
                            {
                                if (pk.IndexOptions is not null)
                                {
                                    foreach (ConstraintEntry col in pk.IndexOptions)
                                    {
                                        // Entries with no constraint or object identifier name are
                                        // skipped silently.
                                        string? nme = col.Constraint?.ObjectIdentifier?.Name;
                                        if (nme is not null)
                                        {
                                            MakeColumnNotNull(cs, nme);
                                        }
                                    }

                                }
                            }
                        }
                    }
                }
            }
        }

        internal static string? QualifiedNameKey(FullyQualifiedNameNode? cid)
        {
            string? nme = cid?.ObjectIdentifier?.Name;

            if (nme is null)
            {
                return null;
            }

            // A missing schema leaves an empty prefix, so T becomes ".T" and does not match
            // "dbo.T".
            return $"{cid!.SchemaIdentifier?.Name}.{nme}";
        }

        internal static void MakeColumnNotNull(CreateTableStatement3 cs, string dfnName)
        {
            // Find the column definition that must be enforced as NOT NULL for PKs, and do it.
            foreach (TableItem? itm in cs.Columns)
            {
                if (itm is not null && itm.GetItemType() == TableItemType.ColumnDefinition)
                {
                    ColumnDefinitionNode2? col = itm.DefaultValue;
                    if (col != null && string.Equals(col.Name?.Name, dfnName, StringComparison.OrdinalIgnoreCase))
                    {
                        NullabilityType ntype = col.GetNullability();
                        // Any other nullability value is left unchanged, and every column whose
                        // name matches, ignoring case, is updated.
                        if (ntype == NullabilityType.Invalid || ntype == NullabilityType.NotSpecified || ntype == NullabilityType.Null)
                        {
                            col.SetNullability(NullabilityType.NotNull);
                        }
                    }
                }   
            }
        }
    }
}
