/*
 * Reuses all SqlServerEngine behavior and only reports EngineType.LocalDb as its engine type.
 */
using Meta.Interfaces;
using System;
using System.Data.Common;
using Util;

namespace Meta.Engines
{
    public class LocalDbEngine : SqlServerEngine
    {
        public LocalDbEngine()
        {
        }

        public override EngineType Type => EngineType.LocalDb;
    }
}
