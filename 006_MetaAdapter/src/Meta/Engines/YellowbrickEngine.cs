/*
 * Reuses all PostgresEngine behaviour unchanged and only reports the Yellowbrick engine type.
 */
using System;
using Meta.Databases.Postgres;
using Meta.Extensions;

namespace Meta.Engines;

public class YellowbrickEngine : PostgresEngine
{
	public YellowbrickEngine()
		: base()
	{
	}

	public override EngineType Type
	{
		get { return EngineType.Yellowbrick; }
	}
}
