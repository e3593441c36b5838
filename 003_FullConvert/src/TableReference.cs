/*
 * Immutable value record identifying a table by two qualified names and a hash.
 */
using Meta;

public sealed record TableReference(
	QualifiedName Name,
	QualifiedName InstanceName,
	string Hash
);
