/*
 * Rewrites the source text of parsed statements by gathering text edits as (replacement, range)
 * pairs and applying them in one pass over each statement's original text. The public static entry
 * points parse and bind a script, then build one instance per statement around the shared lexer.
 * Each instance collects edits from the statement's own kind plus every nested select and data
 * type specifier. FragText builds each edit by wrapping the original range text between resolved
 * strings.
 */
namespace Parser.TSQL.SqlServer.Transformation;

using System;
using System.Collections.Generic;
using System.Linq;

using Util;

using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;

using Meta;

using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.SqlServer.Binding;

public class RefactorToSynapse {
	
	/// <summary>
	/// The lexer that owns the offsets of every TextRange used here; GetText on it supplies the
	/// original text that all edits are cut from.
	/// </summary>
	private readonly BaseLexer lex;

	internal RefactorToSynapse(BaseLexer lex) => this.lex = lex;

	private BaseLexer Lex() => this.lex;

	/// <summary>
	/// Returns an empty edit array regardless of its arguments.
	/// </summary>
	internal (string, TextRange)[] NoEdits(Statement destination, SqlServerBinder binder) {
		return [];
	}

	/// <summary>
	/// Procedure and view edits come from the switch, while select and data type edits are gathered
	/// from the whole subtree, so nested queries in either kind are also covered.
	/// </summary>
	private string Transform(Statement stmt, IBinder binder) {
		var transformations = new List<(string, TextRange)>();
		switch (stmt) {
		case CreateProcedureStatement procFunc:
			transformations.AddRange(Transform(procFunc));
			break;
		case CreateViewStatement3 scalarFunc:
			transformations.AddRange(Transform(scalarFunc));
			break;
		}
		foreach(var u in stmt.GetAllChildrenRecursivelyOfType<SelectStatement>()) {
			transformations.AddRange(Transform(u));
		}
		foreach(var u in stmt.GetAllChildrenRecursivelyOfType<DataTypeSpecifier>()) {
			transformations.AddRange(Transform(u, binder));
		}
		return ApplyTransformations(stmt, transformations.ToArray());
	}

	/// <summary>
	/// Yields no edit for built-in types, a null binder, an unresolved name, or a type whose
	/// construct is not an IfElseStatement with a CreateTypeNode in its then branch.
	/// </summary>
	private IEnumerable<(string, TextRange)> Transform(DataTypeSpecifier ds, IBinder binder) {
		if (ds.GetDataType() != DataType.UserDefined || binder == null) {
			return [];
		}
		var sym = binder.Context.FindObject(ds.TypeName.FullName2);
		if (sym == null || sym.Type != ContextType.Type) {
			return [];
		}
		var cd = sym.Construct as IfElseStatement;
		if (cd == null) {
			return [];
		}
		var td = cd.ThenStatement as CreateTypeNode;
		if (td == null) {
			return [];
		}
		var so = new StringOutput();
		so.PrintDataType(td.Parameters);
		// The type's parameter list, as printed by StringOutput, replaces the specifier, and the
		// original specifier text follows it, wrapped.
		return new SingleItemList<(string, TextRange)>(FragText(ds.TextRange, so.ToString()));
	}

	private IEnumerable<(string, TextRange)> Transform(SelectStatement st) {
		var result = new List<(string, TextRange)>();
		if (st.QueryOption != null) {
			result.AddRange(Transform(st.QueryOption));
		}
		return result;
	}

	/// <summary>
	/// Only hint options of the six listed hint types are kept. If none are kept, the whole clause
	/// is wrapped. If some are dropped, a rebuilt clause holding only the kept ones replaces the
	/// original. If all are kept, no edit is made. For example, with three options of which one is
	/// a kept hint, 1 &lt; 3 selects the rebuild.
	/// </summary>
	private IEnumerable<(string, TextRange)> Transform(OptionClause oc) {
		var result = new List<(string, TextRange)>();

		var allowed = oc.Options.Where(x => x.GetOptionType() == QueryOptionType.Hint)
			.Where(s => s.SecondChild.GetHintType() switch {
				QueryHintType.DisableExternalPushdown or
				QueryHintType.ForceExternalPushdown or
				QueryHintType.ForceOrder or
				QueryHintType.HashJoin or
				QueryHintType.LoopJoin or
				QueryHintType.MergeJoin
					=> true,
				_ => false }).ToArray();

		if (allowed.Length == 0) {
			result.Add(FragText(oc.TextRange));

		} else if (allowed.Length < oc.Options.Count) {

			var newOptionClause = new OptionClause(oc.TextRange);

			newOptionClause.Options.AddRange(allowed);

			var so = new StringOutput();

			var hints = so.FormatOptionClause(newOptionClause);

			result.Add(FragText(oc.TextRange, hints));
		}

		return result;
	}

	private IEnumerable<(string, TextRange)> Transform(CreateProcedureStatement pod) {
		var result = new List<(string, TextRange)>();
		// Only parameters with a Value are handled, in reverse declaration order.
		var options = pod.ProcedureParameters.Where(static x => x.Value != null).Reverse();
		
		var stmts = pod.Statements;

		foreach (var option in options) {
			// Wraps the text from the end of Source through the end of Value, leaving Source in
			// place.
			var range = new TextRange(option.Source.EndOffset, option.Value.EndOffset);
			result.Add(FragText(range));

			// Builds a call with a resolved name and the arguments (Target, Value), then a set
			// statement that assigns that call to Target.
			var funcCall = new QueryOptionsNode(TextRange.Empty) {
				Name = new FullyQualifiedNameNode(new SimpleName(StringResolver.GetString(-322561641), TextRange.Empty))
			};
			funcCall.Options.Add(new WrappedNode6(TextRange.Empty) { Operand = option.Target });
			funcCall.Options.Add(new WrappedNode6(TextRange.Empty) { Operand = option.Value });

			var setStmt = new SetStatement(TextRange.Empty);
			setStmt.SetSetKind(SetType.LocalVarOperation);
			setStmt.SetAssignmentKind(AssignmentOperatorType.Assignment);
			setStmt.LanguageLiteral = option.Target;
			setStmt.AnsiNullsOption = funcCall;

			var stmtText = StringOutput.FormatStatement(setStmt).TrimEnd();

			// When the body opens with a block, the assignment is inserted at a fixed offset past
			// the block start. Otherwise it is inserted as a zero-length edit ahead of the first
			// statement.
			if (stmts.FirstOrDefault() is StatementBlock3 pb) {
				var bbiPosition = pb.StartOffset + 5;
				result.Add((Environment.NewLine + StringResolver.GetString(-322595747) + stmtText, new TextRange(bbiPosition, bbiPosition)));

			} else if (stmts.Any) {
				var stmtPosition = stmts[0].StartOffset;
				result.Add((stmtText + Environment.NewLine + StringResolver.GetString(-322595747), new TextRange(stmtPosition, stmtPosition)));
			}
		}

		// Procedure options are wrapped only when at least one item is present.
		var uh = pod.Options;
		if (uh != null && uh.Items.Count > 0) {
			result.Add(FragText(uh.TextRange));
		}

		// A trailing expression statement without an expression is wrapped, whether it is the last
		// top-level statement or the last statement in a sole block.
		if (stmts?.LastOrDefault() is SingleExpressionStatement rs && rs.Expression == null) {
			result.Add(FragText(rs.TextRange));
		}

		if (stmts != null && stmts.Count == 1 && stmts[0] is StatementBlock3 pb2) {
			if (pb2.Statements.Last() is SingleExpressionStatement rs2 && rs2.Expression == null) {
				result.Add(FragText(rs2.TextRange));
			}
		}

		return result;
	}

	private IEnumerable<(string, TextRange)> Transform(CreateViewStatement3 sft) {
		var result = new List<(string, TextRange)>();

		var options = sft.ColumnSpec;
		// A view column list is wrapped only when it has entries.
		if (options != null && options.Entries.Count > 0) {
			result.Add(FragText(options.TextRange));
		}
		return result;
	}

	private string ApplyTransformations(Statement stmt, (string, TextRange)[] r) {
		// Edits are sorted by start descending, then by end descending, so applying them back to
		// front leaves earlier offsets valid. At one start, a replacement of 10..20 is applied
		// before an insertion at 10..10, so the inserted text lands ahead of it.
		Array.Sort(r, static (a, b) => {
			var result = Util.Helper.SortSign(b.Item2.Offset, a.Item2.Offset);
			if (result != 0) {
				return result;
			}

			return Util.Helper.SortSign(b.Item2.EndOffset, a.Item2.EndOffset);
		});

		var modified = Lex().GetText(stmt.TextRange);

		foreach(var t in r) {
			var (s, tr) = t;
			// Converts absolute offsets to positions in the statement text. For a statement at
			// 100, an edit at 130 maps to index 30.
			var start = tr.Offset - stmt.TextRange.Offset;

			modified = modified.Remove((int)start, tr.Length);
			modified = modified.Insert((int)start, s);
		}

		return modified;
	}

	private (string, TextRange) FragText(TextRange range) {
		var text = Lex().GetText(range);
		return (StringResolver.GetString(-322465259) + text + StringResolver.GetString(-322465220), range);
	}

	private (string, TextRange) FragText(TextRange range, string replaceWith) {
		return (replaceWith + StringResolver.GetString(-322465230) + Lex().GetText(range) + StringResolver.GetString(-322465220), range);
	}

	/// <summary>
	/// Syntax errors throw with a description of the first error. Binding must happen before the
	/// transform so that user-defined types can resolve.
	/// </summary>
	public static string Transform(string definition, IBinder binder) {
		var script = Api.ParseScript(definition, out var lex);
		if (script.HasSyntaxErrors) {
			throw new TranspilationException(Parser.Base.Helper.DescribeFirstError(script.SyntaxErrors, definition));
		}

		binder.Bind(script);
		var translated = Transform(script.Statements.Cast<Statement>(), lex, binder);
		return string.Join(Environment.NewLine, translated.Select(x => x.Ddl));
	}

	public static IReadOnlyList<TranslatedStatement> Transform(IEnumerable<Statement> statements, BaseLexer lex, IBinder binder) {
		var result = new List<TranslatedStatement>();
		foreach(var stmt in statements) {
			var o = new RefactorToSynapse(lex);
			var transform = o.Transform(stmt, binder);
			// Name and type are null for statements that are not object declarations.
			var fqn = (stmt as IObjectDeclaration)?.DeclaredName.FullName2;
			var typ = (stmt as IObjectDeclaration)?.ObjectType;
			result.AddRange([TranslatedStatement.Build(fqn, typ, transform)]);
		}
		return result;
	}

}
