/*
 * Reports its own engine type, AzureSqlHyperscale, and otherwise inherits every naming, type and
 * default-value rule from SqlAzureEngine unchanged.
 */
#region Using Directives

using System;

using Meta;
using Meta.Extensions;

using Microsoft.Data.SqlClient;
using Microsoft.SqlServer.Types;

using Util;
using Meta.Interfaces;
using static Meta.Engines.SqlServerEngine;

#endregion

namespace Meta.Engines
{
	#region AzureSqlHyperscaleEngine
	public class AzureSqlHyperscaleEngine : SqlAzureEngine
	{
		public override EngineType Type => EngineType.AzureSqlHyperscale;
    }
    #endregion AzureSqlHyperscaleEngine
}
