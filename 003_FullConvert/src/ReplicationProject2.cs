/*
 * Holds a saved project's settings as a plain data object with backing fields. Identity and
 * description values are init-only and fixed once the object is created. Type, options,
 * connections, tables and selection can be replaced later. Only Id and Uid carry explicit JSON
 * names, and with nullable checks disabled any reference may be null.
 */
#nullable disable
using System;
using Meta;
using ReplicationEngine;
using Util;
using Util.Options.Model;

public sealed class ReplicationProject2 {
	private readonly Guid id;
	private readonly int uid;
	private readonly string app;
	private readonly string version;
	private readonly string name;
	private readonly string description;
	private ReplicationProjectType type;
	private OptionData[] options;
	private AliasedConnInfo[] sources;
	private ConnInfo target;
	private TableReplicationDefinition[] tables;
	private TableSelection tableSelection;

	/// <summary>
	/// Lets the object be created empty and filled through initializers.
	/// </summary>
	public ReplicationProject2() {}

	[System.Text.Json.Serialization.JsonPropertyName("Id")] public System.Guid Id { get => id; init => id = value; }
	[System.Text.Json.Serialization.JsonPropertyName("Uid")] public int Uid { get => uid; init => uid = value; }
	public string App { get => app; init => app = value; }
	public string Version { get => version; init => version = value; }
	public string Name { get => name; init => name = value; }
	public string Description { get => description; init => description = value; }
	public ReplicationProjectType Type { get => type; set => type = value; }
	public OptionData[] Options { get => options; set => options = value; }
	public AliasedConnInfo[] Sources { get => sources; set => sources = value; }
	public ConnInfo Target { get => target; set => target = value; }
	public TableReplicationDefinition[] Tables { get => tables; set => tables = value; }
	public TableSelection TableSelection { get => tableSelection; set => tableSelection = value; }
}
