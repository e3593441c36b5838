/*
 * Maps each data validation option to its progress text and returns null for any option not
 * listed.
 */
using ReplicationEngine.Options;

public static class DataValidationLabels
{
	public static string? GetValidationLabel(this DataValidation dataValidation)
	{
		return dataValidation switch
		{
			DataValidation.RecordComparison => "Comparing Data",
			DataValidation.RecordCount => "Counting Records",
			DataValidation.TableHash => "Calculating Table Fingerprint",
			_ => null
		};
	}
}
