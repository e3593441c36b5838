/*
 * A record that wraps a single user data type model.
 */
using MetaAdapter.Base.Model;

public sealed record UserDataTypeRef
{
	public UserDataTypeModel UserDataType { get; init; }
}
