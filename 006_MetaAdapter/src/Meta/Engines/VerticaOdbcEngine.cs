/*
 * Behaves exactly like VerticaEngine and differs only in reporting the VerticaOdbc engine type.
 */
using Meta.Extensions;

namespace Meta.Engines;

public class VerticaOdbcEngine : VerticaEngine
{
    public VerticaOdbcEngine()
		: base()
    {
    }

    public override EngineType Type
    {
        get { return EngineType.VerticaOdbc; }
    }
}
