/*
 * Holds a replication project's settings as a property bag. Identity and descriptive values are
 * fixed once set through init accessors, while the type, options, sources, target, table plans and
 * selection stay writable.
 */
using System;
using Meta;
using ReplicationEngine;
using Util;
using Util.Options.Model;

public sealed class ReplicationProject2
{
	private readonly Guid id;
	private readonly Int32 uid;
	private readonly String app;
	private readonly String version;
	private readonly String name;
	private readonly String description;
	private ReplicationProjectType type;
	private OptionData[] options;
	private AliasedConnInfo[] sources;
	private ConnInfo target;
	private TableReplicationPlan[] tables;
	private TableSelection tableSelection;
	public ReplicationProject2 ()
	{
	}

	/// <summary>
	/// Id and Uid carry explicit JSON names; the other properties use System.Text.Json's default
	/// naming.
	/// </summary>
	[global::System.Text.Json.Serialization.JsonPropertyName ("Id")]
	public Guid Id
	{
		get
		{
			return this.id;
		}

		init
		{
			this.id = value;
		}
	}

	[global::System.Text.Json.Serialization.JsonPropertyName ("Uid")]
	public Int32 Uid
	{
		get
		{
			return this.uid;
		}

		init
		{
			this.uid = value;
		}
	}

	public String App
	{
		get
		{
			return this.app;
		}

		init
		{
			this.app = value;
		}
	}

	public String Version
	{
		get
		{
			return this.version;
		}

		init
		{
			this.version = value;
		}
	}

	public String Name
	{
		get
		{
			return this.name;
		}

		init
		{
			this.name = value;
		}
	}

	public String Description
	{
		get
		{
			return this.description;
		}

		init
		{
			this.description = value;
		}
	}

	public ReplicationProjectType Type
	{
		get
		{
			return this.type;
		}

		set
		{
			this.type = value;
		}
	}

	/// <summary>
	/// The array getters and setters hand over the stored array itself, so a change to an element
	/// made through one reference shows through every other.
	/// </summary>
	public OptionData [] Options
	{
		get
		{
			return this.options;
		}

		set
		{
			this.options = value;
		}
	}

	public AliasedConnInfo [] Sources
	{
		get
		{
			return this.sources;
		}

		set
		{
			this.sources = value;
		}
	}

	public ConnInfo Target
	{
		get
		{
			return this.target;
		}

		set
		{
			this.target = value;
		}
	}

	public TableReplicationPlan [] Tables
	{
		get
		{
			return this.tables;
		}

		set
		{
			this.tables = value;
		}
	}

	public TableSelection TableSelection
	{
		get
		{
			return this.tableSelection;
		}

		set
		{
			this.tableSelection = value;
		}
	}

}
