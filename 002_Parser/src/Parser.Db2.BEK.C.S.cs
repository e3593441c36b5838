/*
 * Represents a standard function call in the Db2 tree and converts it to and from the shared Omni
 * form. The internal constructor builds the name and argument children from an Omni call, and
 * ToOmniFunction rebuilds an Omni call from them. AcceptChildren visits the name before the
 * arguments.
 */
using System.Linq;
using Parser.Base;
using Parser.Db2.Ast;
using Parser.Omni.Ast;
using Parser.Omni;

#pragma warning disable CS8618,CS9264

#nullable enable
#pragma warning restore CS8618,CS9264

internal sealed class Db2StandardFunctionExpression :  ExpressionBase2{
	private bool flagged;
	private bool deferred;
	private OwnedList<Parser.Db2.Ast.Expression> parameters;
	private QualifiedName2 funcName;
	/// <summary>
	/// Chains to the location constructor first, so the node has its range before any children are
	/// attached; each Omni argument's Expression is converted in source order, so Parameters keeps
	/// the call's argument order.
	/// </summary>
	internal Db2StandardFunctionExpression(StandardFunctionExpression function) : this(function.TextRange){
		FunctionName = QualifiedName2.FromOmniFullName(function.Name);
		Parameters.AddRange(function.Parameters.Select(parameter => Parser.Db2.Ast.Expression.FromOmniExpression(parameter.Expression)));
	}

	public Db2StandardFunctionExpression(TextRange location) : base(location){
	}

	internal BaseFunctionExpression ToOmniFunction() {
		// Every rebuilt FunctionCallParameter gets this whole call's TextRange rather than a range
		// of its own, and the array keeps the order of Parameters.
		return new StandardFunctionExpression(TextRange){
			Name = FunctionName.ToOmniFullName(),
			Parameters = Parameters.Select(parameter => new FunctionCallParameter(TextRange){Expression = parameter.AsOmniExpression()}).ToArray()
		};
	}

	public override Parser.Omni.Ast.Expression AsOmniExpression() {
		return ToOmniFunction();
	}

	internal bool GetFlagged() {
		return flagged;
	}

	internal void SetFlagged(bool flagged) {
		this.flagged = flagged;
	}

	internal bool GetDeferred() {
		return deferred;
	}

	internal void SetDeferred(bool deferred) {
		this.deferred = deferred;
	}

	[Child]
	internal QualifiedName2 FunctionName {
		get {
			return funcName;
		}
		set {
			funcName = value;
			// Assigning a name makes this node its parent; assigning null just clears the field.
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OwnedList<Parser.Db2.Ast.Expression> Parameters {
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
		get {
			// Created on first read with this node as owner, so the getter never returns null and
			// an untouched call reads as having zero arguments.
			return parameters ?? (parameters = new OwnedList<Parser.Db2.Ast.Expression>(this));
		}
	}

	public override string NodeName {
		get {
			return StringResolver.GetString(-322513807);
		}
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
		if (FunctionName != null) {
			visitor.Visit(FunctionName);
		}

		// Reading Parameters creates an empty list if none existed yet; null entries are skipped
		// and arguments are visited in list order.
		if (Parameters != null) {
			foreach (var item in Parameters) {
				if (item != null) {
					visitor.Visit(item);
				}
			}
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
