/*
 * Sets only the engine type and takes all other behaviour from OdbcEngine.
 */
using System;

namespace Meta.Engines
{
    public class QuickBooksEngine : OdbcEngine
    {
        public QuickBooksEngine() { }

        public override EngineType Type { get { return EngineType.QuickBooks; } }
    }
}
