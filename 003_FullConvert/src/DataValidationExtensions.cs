/*
 * Maps each DataValidation value to its display name from the resource strings, and returns null
 * for any value outside the three handled cases.
 */
using ReplicationEngine.Options;

public static class DataValidationExtensions
{
    public static string ValidationName(this DataValidation value)
    {
        return value switch
        {
            DataValidation.RecordComparison => StringResources.GetString(-1029297084),
            DataValidation.RecordCount => StringResources.GetString(-1029297044),
            DataValidation.TableHash => StringResources.GetString(-1029297003),
            _ => null,
        };
    }
}
