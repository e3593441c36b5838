/*
 * Holds two optional, init-only settings: an intermediate engine type and the column type wanted
 * at the end. Both stay null unless they are set in an object initializer, and neither can change
 * after construction.
 */
namespace Meta.Engines;

public class IntermediateDatabaseAttributes
{
    private readonly EngineType? intermediateEngineType;
    private readonly ColumnType? eventualFinalType;

    public IntermediateDatabaseAttributes()
    {
    }

    public EngineType? EngineTypeIntermediate
    {
        get => intermediateEngineType;
        init => intermediateEngineType = value; // Allow initialization only
    }

    public ColumnType? EventualFinalType
    {
        get => eventualFinalType;
        init => eventualFinalType = value; // Allow initialization only
    }
}
