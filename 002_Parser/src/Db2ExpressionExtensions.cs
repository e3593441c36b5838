/*
 * Extension methods that pull names, strings, numbers and table references out of parsed DB2
 * expressions. Most of them cast to one expected node type, so an unexpected node ends in an
 * exception instead of a null or empty result. The array methods run their casts inside ToArray,
 * so the first element that does not match throws InvalidCastException.
 */
using System;
using System.Linq;
using DB = Parser.Db2;

internal static class Db2ExpressionExtensions
    {

        /// <summary>
        /// A QualifiedName2 is returned unchanged, and an IdentifierExpression is wrapped in a new
        /// QualifiedName2 with the same text range. Anything else throws a plain Exception whose
        /// message comes from StringResolver.
        /// </summary>
        internal static QualifiedName2 ToValueExpression(this DB.Ast.Expression expr)
        {
            return expr switch
            {
                QualifiedName2 binary  => binary,
                IdentifierExpression constant => new QualifiedName2(constant.TextRange) {Object = constant},
                _ => throw new Exception(StringResolver.GetString(-322513425)),
            };

        }

        /// <summary>
        /// Because it goes through ToValueExpression, it accepts both qualified names and bare
        /// identifiers, unlike ToValueStrings, which accepts only qualified names.
        /// </summary>
        internal static string ToStringValue(this DB.Ast.Expression expr) => expr.ToValueExpression().AsString;
        
        internal static string[] ToStringArray(this Db2StandardFunctionExpression arr) => arr.Parameters.Cast<QualifiedName2>().Select(static a => a.AsString).ToArray();
        internal static string[] ToNameArray(this System.Collections.Generic.IEnumerable<DB.Ast.Expression> arr) => arr.Cast<IdentifierExpression>().Select(static a => a.AsString).ToArray();
        internal static string[] ToValueStrings(this System.Collections.Generic.IEnumerable<DB.Ast.Expression> arr) => arr.Cast<QualifiedName2>().Select(static a => a.AsString).ToArray();
        internal static decimal ToDecimal(this DB.Ast.Expression expr) => ((IntegerLiteralNode2)expr).AsDecimal();

        internal static string ToLiteralString(this DB.Ast.Expression expr) => ((StringLiteralNode)expr).LiteralValue();
        /// <summary>
        /// The list pattern matches exactly one table reference; zero references, or two or more,
        /// throw.
        /// </summary>
        internal static TableReferenceNode3 SingleItem(this FromClause2 t) =>  t.TableReferences is [var f] ? f : throw new Exception("COMPLEX JOIN OPERATIONS NOT SUPPORTED.");
        internal static string[] ToColumnNames(this SelectListNode column) => column.Items.Select(static a => a.Expression3).ToValueStrings();
        /// <summary>
        /// Reads Name rather than AsString from each identifier.
        /// </summary>
        internal static string[] ToColumnNames(this System.Collections.Generic.IEnumerable<IdentifierExpression> column) => column.Select(static a => a.Name).ToArray();
        internal static string[] ToSelectNames(this SelectBlockNode column) => column.GroupBy.GroupByItemList.Select(static a => a.Expression).ToValueStrings();
        internal static string[] ToFromNames(this FullSelectNode column) => column.OrderByClause.Items.Select(static a => a.Expression).ToValueStrings();

        /// <summary>
        /// Only a single-name reference passes. The table is null when the reference has no Table
        /// part, while the schema is always read through AsString.
        /// </summary>
        internal static (string schema, string table) ToTableNamePair(this TableReferenceNode3 table) => table.GetReferenceType() == DB.TableReferenceType.SingleName ? (table.SingleName.ConstraintSpec.Schema.AsString, table.SingleName.ConstraintSpec.Object?.Name) : throw new Exception("COMPLEX JOIN OPERATIONS NOT SUPPORTED. Not a table.");
        /// <summary>
        /// The alias is null when the column has no AliasName.
        /// </summary>
        internal static (string table, string alias) ToAliasPair(this SelectColumnExpression join) => (join.Expression3.ToStringValue(), join.AliasName?.Name);
        /// <summary>
        /// Both sides go through ToStringValue, so each must be a qualified name or an identifier.
        /// </summary>
        internal static (string table, string alias) ToPairOfStrings(this Db2BinaryExpression join) => (join.LeftExpression.ToStringValue(), join.RightExpression.ToStringValue());
    }
