/*
 * Maps a source qualified name to a target, together with an expression string, and compares
 * mappings by value over type, source, target and expression. Source and target can be changed
 * later through setters. The expression is fixed once construction or an object initializer ends.
 * The hash code mixes the same four parts, so equal mappings hash alike. Clone copies all three
 * fields through the protected copy constructor, and Deconstruct returns them in constructor
 * order.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;

public sealed class QualifiedNameMapping : System.IEquatable<QualifiedNameMapping> {
	private Meta.QualifiedName source;

	private Meta.QualifiedName target;

	private readonly string expression;

	public QualifiedNameMapping(Meta.QualifiedName source, Meta.QualifiedName target, string expression) {
		this.source = source;
		this.target = target;
		this.expression = expression;
	}

	protected QualifiedNameMapping(QualifiedNameMapping original) {
		source = original.source;
		target = original.target;
		expression = original.expression;
	}

	protected System.Type GetEqualityContract() {
		return typeof(QualifiedNameMapping);
	}

	public Meta.QualifiedName GetSource() {
		return source;
	}

	public void SetSource(Meta.QualifiedName value) {
		source = value;
	}

	public Meta.QualifiedName GetTarget() {
		return target;
	}

	public void SetTarget(Meta.QualifiedName value) {
		target = value;
	}

	/// <summary>
	/// The init accessor can overwrite the constructor's expression inside an object initializer;
	/// after that the expression cannot change.
	/// </summary>
	public string Expression {
		get {
			return expression;
		}
		init {
			expression = value;
		}
	}

	public override string ToString() {
		StringBuilder stringBuilder = new StringBuilder(ResourceStrings.GetString(-1948839076));
		stringBuilder.Append(ResourceStrings.GetString(-1948799053));
		if (PrintMembers(stringBuilder)) {
			stringBuilder.Append(' ');
		}
		stringBuilder.Append('}');
		return stringBuilder.ToString();
	}

	/// <summary>
	/// Writes source, target and expression, each after its own label, and always returns true, so
	/// ToString adds a space before the closing brace.
	/// </summary>
	protected bool PrintMembers(System.Text.StringBuilder builder) {
		RuntimeHelpers.EnsureSufficientExecutionStack();
		builder.Append(ResourceStrings.GetString(-1948842286));
		builder.Append((object)GetSource());
		builder.Append(ResourceStrings.GetString(-1948837483));
		builder.Append((object)GetTarget());
		builder.Append(ResourceStrings.GetString(-1948839102));
		builder.Append((object)Expression);
		return true;
	}

	public static bool operator !=(QualifiedNameMapping first, QualifiedNameMapping second) {
		return !(first == second);
	}

	public static bool operator ==(QualifiedNameMapping first, QualifiedNameMapping second) {
		object reference = first;
		if (reference == second) {
			return true;
		}
		if (!((object)first != null)) {
			return false;
		}
		return first.Equals(second);
	}

	/// <summary>
	/// Each step multiplies the running total by the same constant before adding the next part's
	/// hash, and the arithmetic wraps on overflow in the default unchecked context.
	/// </summary>
	public override int GetHashCode() {
		return ((EqualityComparer<Type>.Default.GetHashCode(GetEqualityContract()) * -1521134295 + EqualityComparer<Meta.QualifiedName>.Default.GetHashCode(source)) * -1521134295 + EqualityComparer<Meta.QualifiedName>.Default.GetHashCode(target)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(expression);
	}

	public override bool Equals(object obj) {
		return Equals(obj as QualifiedNameMapping);
	}

	public bool Equals(QualifiedNameMapping other) {
		if ((object)this == other) {
			return true;
		}
		// Fields are compared in the order source, target, expression, and the comparison stops at
		// the first mismatch; the default string comparer is ordinal, so expressions that differ
		// only in case make mappings unequal.
		if (!((object)other != null) || GetEqualityContract() != other.GetEqualityContract() || !EqualityComparer<Meta.QualifiedName>.Default.Equals(source, other.source)) {
			return false;
		}
		if (!EqualityComparer<Meta.QualifiedName>.Default.Equals(target, other.target)) {
			return false;
		}
		if (!EqualityComparer<string>.Default.Equals(expression, other.expression)) {
			return false;
		}
		return true;
	}

	public QualifiedNameMapping Clone() {
		return new QualifiedNameMapping(this);
	}

	/// <summary>
	/// This allows positional deconstruction, as in var (source, target, expression) = mapping.
	/// </summary>
	public void Deconstruct(out Meta.QualifiedName source, out Meta.QualifiedName target, out string expression) {
		source = GetSource();
		target = GetTarget();
		expression = Expression;
	}
}
