/*
 * Holds four data-comparison settings with value semantics. Two instances are equal when they have
 * the same runtime type and all four fields match, and the hash code mixes the same fields. Clone
 * copies every field through the protected copy constructor, and ToString prints the settings
 * inside braces.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;
using Util;

public sealed class ExecutionOptions : IEquatable<ExecutionOptions>
{
	private bool isEnabled;

	private bool isStrict;

	private AppName appName;

	private bool isExtended;

	protected ExecutionOptions(ExecutionOptions other)
	{
		isEnabled = other.isEnabled;
		isStrict = other.isStrict;
		appName = other.appName;
		isExtended = other.isExtended;
	}

	public ExecutionOptions()
	{
	}

	protected Type EqualityContract()
	{
		return typeof(ExecutionOptions);
	}

	public bool GetIsEnabled()
	{
		return isEnabled;
	}

	public void SetIsEnabled(bool value)
	{
		isEnabled = value;
	}

	public bool GetIsStrict()
	{
		return isStrict;
	}

	public void SetIsStrict(bool value)
	{
		isStrict = value;
	}

	public AppName GetAppName()
	{
		return appName;
	}

	public void SetAppName(AppName value)
	{
		appName = value;
	}

	public bool GetIsExtended()
	{
		return isExtended;
	}

	public void SetIsExtended(bool value)
	{
		isExtended = value;
	}

	public override string ToString()
	{
		// The printed type name and member labels differ from the field names: isEnabled prints as
		// EnableCustomDataCompare, isStrict as SkipPrimaryKeyCheck and isExtended as
		// ForceCaseSensitiveComparisons.
		StringBuilder stringBuilder = new StringBuilder("ConsoleDataComparerSettings");
		stringBuilder.Append(" { ");
		if (PrintMembers(stringBuilder))
		{
			stringBuilder.Append(' ');
		}
		stringBuilder.Append('}');
		return stringBuilder.ToString();
	}

	protected bool PrintMembers(StringBuilder builder)
	{
		// Throws InsufficientExecutionStackException when the stack is nearly exhausted, rather
		// than overflowing.
		RuntimeHelpers.EnsureSufficientExecutionStack();
		builder.Append("EnableCustomDataCompare = ");
		builder.Append(GetIsEnabled().ToString());
		builder.Append(", SkipPrimaryKeyCheck = ");
		builder.Append(GetIsStrict().ToString());
		builder.Append(", AppName = ");
		builder.Append(GetAppName().ToString());
		builder.Append(", ForceCaseSensitiveComparisons = ");
		builder.Append(GetIsExtended().ToString());
		return true;
	}

	public static bool operator !=(ExecutionOptions left, ExecutionOptions right)
	{
		return !(left == right);
	}

	public static bool operator ==(ExecutionOptions left, ExecutionOptions right)
	{
		// A reference match, including both sides null, is equal; a null left with a non-null
		// right is not, and otherwise Equals decides.
		return (object)left == right || ((object)left != null && left.Equals(right));
	}

	public override int GetHashCode()
	{
		// Uses exactly the fields that Equals compares, so equal instances always hash alike; keep
		// the two lists in step.
		return (((((EqualityComparer<Type>.Default.GetHashCode(EqualityContract()) * -1521134295) + EqualityComparer<bool>.Default.GetHashCode(isEnabled)) * -1521134295) + EqualityComparer<bool>.Default.GetHashCode(isStrict)) * -1521134295 + EqualityComparer<AppName>.Default.GetHashCode(appName)) * -1521134295 + EqualityComparer<bool>.Default.GetHashCode(isExtended);
	}

	public override bool Equals(object other)
	{
		return Equals(other as ExecutionOptions);
	}

	public bool Equals(ExecutionOptions other)
	{
		// Comparing EqualityContract keeps an instance from matching an object of another runtime
		// type.
		return (object)this == other || ((object)other != null && EqualityContract() == other.EqualityContract() && EqualityComparer<bool>.Default.Equals(isEnabled, other.isEnabled) && EqualityComparer<bool>.Default.Equals(isStrict, other.isStrict) && EqualityComparer<AppName>.Default.Equals(appName, other.appName) && EqualityComparer<bool>.Default.Equals(isExtended, other.isExtended));
	}

	public ExecutionOptions Clone()
	{
		return new ExecutionOptions(this);
	}
}
