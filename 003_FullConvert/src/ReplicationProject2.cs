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
	private readonly Guid dxj;
	private readonly int dxk;
	private readonly string dxl;
	private readonly string dxm;
	private readonly string dxn;
	private readonly string dxo;
	private ReplicationProjectType dxp;
	private OptionData[] dxq;
	private AliasedConnInfo[] dxr;
	private ConnInfo dxs;
	private ada[] dxt;
	private TableSelection dxu;

	/// <summary>
	/// Lets the object be created empty and filled through initializers.
	/// </summary>
	public ReplicationProject2() {}

	[System.Text.Json.Serialization.JsonPropertyName("Id")] public System.Guid Id { get => dxj; init => dxj = value; }
	[System.Text.Json.Serialization.JsonPropertyName("Uid")] public int Uid { get => dxk; init => dxk = value; }
	public string App { get => dxl; init => dxl = value; }
	public string Version { get => dxm; init => dxm = value; }
	public string Name { get => dxn; init => dxn = value; }
	public string Description { get => dxo; init => dxo = value; }
	public ReplicationProjectType Type { get => dxp; set => dxp = value; }
	public OptionData[] Options { get => dxq; set => dxq = value; }
	public AliasedConnInfo[] Sources { get => dxr; set => dxr = value; }
	public ConnInfo Target { get => dxs; set => dxs = value; }
	public ada[] Tables { get => dxt; set => dxt = value; }
	public TableSelection TableSelection { get => dxu; set => dxu = value; }
}
