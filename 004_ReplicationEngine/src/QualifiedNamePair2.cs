/*
 * Holds a changeable pair of qualified names, a source and a target, compared by value. Two pairs
 * are equal when both report this type and their source and target are equal, and the hash code
 * mixes the same three parts so that equal pairs hash alike. Clone copies both fields through the
 * protected copy constructor. ToString wraps the labelled members that PrintMembers writes.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;

public sealed class QualifiedNamePair2 : System.IEquatable<QualifiedNamePair2> {
	private Meta.QualifiedName source;

	private Meta.QualifiedName target;

	protected QualifiedNamePair2(QualifiedNamePair2 original) {
		source = original.source;
		target = original.target;
	}

	public QualifiedNamePair2() { }

	protected System.Type GetEqualityContract() {
		return typeof(QualifiedNamePair2);
	}

	public Meta.QualifiedName GetSource() {
		return source;
	}

	/// <summary>
	/// The setters change fields that GetHashCode uses, so changing a pair while it is a key in a
	/// hash-based collection leaves it filed under its old hash.
	/// </summary>
	public void SetSource(Meta.QualifiedName value) {
		source = value;
	}

	public Meta.QualifiedName GetTarget() {
		return target;
	}

	public void SetTarget(Meta.QualifiedName value) {
		target = value;
	}

	public override string ToString() {
		StringBuilder stringBuilder = new StringBuilder(ResourceStrings.GetString(-1948839206));
		stringBuilder.Append(ResourceStrings.GetString(-1948799053));
		// PrintMembers always returns true, so a space always comes before the closing brace.
		if (PrintMembers(stringBuilder)) {
			stringBuilder.Append(' ');
		}
		stringBuilder.Append('}');
		return stringBuilder.ToString();
	}

	protected bool PrintMembers(System.Text.StringBuilder builder) {
		// This throws InsufficientExecutionStackException instead of overflowing the stack if
		// formatting the members nests too deeply.
		RuntimeHelpers.EnsureSufficientExecutionStack();
		builder.Append(ResourceStrings.GetString(-1948842286));
		builder.Append((object)GetSource());
		builder.Append(ResourceStrings.GetString(-1948842641));
		builder.Append((object)GetTarget());
		return true;
	}

	public static bool operator !=(QualifiedNamePair2 first, QualifiedNamePair2 second) {
		return !(first == second);
	}

	/// <summary>
	/// Operands that are the same reference, including two nulls, are equal; a null left operand
	/// with a non-null right one is unequal; otherwise Equals decides.
	/// </summary>
	public static bool operator ==(QualifiedNamePair2 first, QualifiedNamePair2 second) {
		object reference = first;
		if (reference == second) {
			return true;
		}
		if (!((object)first != null)) {
			return false;
		}
		return first.Equals(second);
	}

	public override int GetHashCode() {
		return (EqualityComparer<Type>.Default.GetHashCode(GetEqualityContract()) * -1521134295 + EqualityComparer<Meta.QualifiedName>.Default.GetHashCode(source)) * -1521134295 + EqualityComparer<Meta.QualifiedName>.Default.GetHashCode(target);
	}

	public override bool Equals(object obj) {
		return Equals(obj as QualifiedNamePair2);
	}

	public bool Equals(QualifiedNamePair2 other) {
		if ((object)this == other) {
			return true;
		}
		if (!((object)other != null) || GetEqualityContract() != other.GetEqualityContract() || !EqualityComparer<Meta.QualifiedName>.Default.Equals(source, other.source)) {
			return false;
		}
		if (!EqualityComparer<Meta.QualifiedName>.Default.Equals(target, other.target)) {
			return false;
		}
		return true;
	}

	public QualifiedNamePair2 Clone() {
		return new QualifiedNamePair2(this);
	}
}
