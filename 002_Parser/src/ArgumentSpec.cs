/*
 * Carries a name, an ordinal, a descending flag and two operand expressions, with value equality
 * over all five fields plus a fixed type key. Setters change an instance in place, Clone copies it
 * through the protected copy constructor, and ToString builds its text through AppendFields.
 */
using Parser.Base;
using System;
using System.Collections.Generic;

internal sealed class ArgumentSpec : IEquatable<ArgumentSpec>
{
	private readonly SimpleName source;

	private int ordinal;

	private bool descending;

	private SqlExpression leftOperand;

	private SqlExpression rightOperand;

	public ArgumentSpec(
		SimpleName source, int ordinal, bool descending, SqlExpression leftOperand, SqlExpression rightOperand)
	=> (this.source, this.ordinal, this.descending, this.leftOperand, this.rightOperand) = (source, ordinal, descending, leftOperand, rightOperand);

	protected ArgumentSpec(ArgumentSpec original)
	=> (source, ordinal, descending, leftOperand, rightOperand) = (original.source, original.ordinal, original.descending, original.leftOperand, original.rightOperand);

	/// <summary>
	/// Fixed to ArgumentSpec and compared first in Equals, so two specs are equal only when this
	/// key matches as well as every field.
	/// </summary>
	protected Type EqualityType => typeof(ArgumentSpec);

	public SimpleName Source
	{
		get => source;
		init => source = value;
	}

	public int GetOrdinal() => ordinal;

	public void SetOrdinal(int value)
	=> ordinal = value;

	public bool IsDescending() => descending;

	public void SetDescending(bool value)
	=> descending = value;

	public SqlExpression GetLeftOperand() => leftOperand;

	public void SetLeftOperand(SqlExpression value)
	=> leftOperand = value;

	public SqlExpression GetRightOperand() => rightOperand;

	public void SetRightOperand(SqlExpression value)
	=> rightOperand = value;

	public override string ToString()
	{
		var stringBuilder = new System.Text.StringBuilder(StringResolver.GetString(-322618199));
		stringBuilder.Append(StringResolver.GetString(-322508424));
		// AppendFields always returns true, so a space is always written before the closing brace.
		if (AppendFields(stringBuilder))
		{
			stringBuilder.Append(' ');
		}
		stringBuilder.Append('}');
		return stringBuilder.ToString();
	}

	protected bool AppendFields(System.Text.StringBuilder stringBuilder)
	{
		// Throws InsufficientExecutionStackException when the stack runs low, since appending the
		// operands calls their ToString and expression trees can nest deeply.
		System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
		stringBuilder.Append(StringResolver.GetString(-322509892));
		// A null name or operand appends nothing, leaving only its label text.
		stringBuilder.Append(Source);
		stringBuilder.Append(StringResolver.GetString(-322464095));
		stringBuilder.Append(GetOrdinal().ToString());
		stringBuilder.Append(StringResolver.GetString(-322618155));
		stringBuilder.Append(IsDescending().ToString());
		stringBuilder.Append(StringResolver.GetString(-322618113));
		stringBuilder.Append(GetLeftOperand());
		stringBuilder.Append(StringResolver.GetString(-322618138));
		stringBuilder.Append(GetRightOperand());
		return true;
	}

	public static bool operator !=(ArgumentSpec left, ArgumentSpec right)
	=> !(left == right);

	/// <summary>
	/// The reference check makes two nulls equal; otherwise a null left side is unequal to anything
	/// non-null.
	/// </summary>
	public static bool operator ==(ArgumentSpec left, ArgumentSpec right)
	=> ReferenceEquals(left, right) || (left is not null && left.Equals(right));

	/// <summary>
	/// Mixes the type key and all five fields by repeated multiply-and-add, covering the same
	/// fields Equals compares. The fields are settable, so changing one while the instance is a key
	/// in a hash-based collection leaves it stored under its old hash.
	/// </summary>
	public override int GetHashCode()
	=> ((((EqualityComparer<Type>.Default.GetHashCode(EqualityType) * -1521134295 + EqualityComparer<SimpleName>.Default.GetHashCode(source)) * -1521134295 + EqualityComparer<int>.Default.GetHashCode(ordinal)) * -1521134295 + EqualityComparer<bool>.Default.GetHashCode(descending)) * -1521134295 + EqualityComparer<SqlExpression>.Default.GetHashCode(leftOperand)) * -1521134295 + EqualityComparer<SqlExpression>.Default.GetHashCode(rightOperand);

	public override bool Equals(object obj)
	=> Equals(obj as ArgumentSpec);

	public bool Equals(ArgumentSpec other)
	=> ReferenceEquals(this, other) || (other is not null && EqualityType == other.EqualityType && EqualityComparer<SimpleName>.Default.Equals(source, other.source) && EqualityComparer<int>.Default.Equals(ordinal, other.ordinal) && EqualityComparer<bool>.Default.Equals(descending, other.descending) && EqualityComparer<SqlExpression>.Default.Equals(leftOperand, other.leftOperand) && EqualityComparer<SqlExpression>.Default.Equals(rightOperand, other.rightOperand));

	/// <summary>
	/// The copy constructor assigns the five fields as they are, so the clone refers to the same
	/// name and operand nodes as the original.
	/// </summary>
	public ArgumentSpec Clone()
	=> new ArgumentSpec(this);

	/// <summary>
	/// Reads through the accessors in the same order as the constructor's parameters.
	/// </summary>
	public void Deconstruct(out SimpleName source, out int ordinal, out bool descending, out SqlExpression leftOperand, out SqlExpression rightOperand)
	=> (source, ordinal, descending, leftOperand, rightOperand) = (Source, GetOrdinal(), IsDescending(), GetLeftOperand(), GetRightOperand());
}
