/*
 * Supplies the settings shared by ANSI-style engines: the Ansi engine type, schema support,
 * double-quote delimiters on both sides of a name and a 255-character identifier limit. The class
 * is abstract, so these values reach callers only through subclasses, which may override any of
 * them.
 */
#region Using Directives

using System;
using System.Data.Common;
using System.Data.Odbc;
using System.Numerics;

using Meta;
using Meta.Extensions;

using Microsoft.Data.SqlClient;
using Microsoft.Data.SqlClient.Server;

using Util;
using Meta.Interfaces;

#endregion

namespace Meta.Engines
{
	#region Ansi
	public abstract class BaseAnsiEngine : BaseEngine
	{
		protected BaseAnsiEngine() : base() { }

		public override EngineType Type                  { get {  return EngineType.Ansi;    } }
		public override bool       SupportsSchemas       { get {  return true;               } }

		public override char       OpeningDelimiter      { get {  return '\u0022';           } }
		public override char       ClosingDelimiter      { get {  return '\u0022';           } }

		public override int        MaxIdentifierLength   { get {  return 255;                } }
	}
    #endregion BaseAnsiEngine
}
