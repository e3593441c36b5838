/*
 * Engine for serverless Synapse SQL that inherits all SynapseEngine behavior and changes only the
 * reported EngineType.
 */
using Meta.Engines;

namespace Meta.Databases.SynapseServerless;

public class SynapseServerlessEngine : SynapseEngine
{
    public SynapseServerlessEngine()
    {
    }

    public override EngineType Type => EngineType.SynapseServerless;
}
