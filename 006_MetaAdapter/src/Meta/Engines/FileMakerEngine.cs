/*
 * Identifies the FileMaker target while taking all behavior from the ODBC engine.
 */
namespace Meta.Engines;

/// <summary>
/// This class encapsulates the protocol for a FileMaker database accessed via ODBC connection.
/// </summary>
public class FileMakerEngine : OdbcEngine
{
	public FileMakerEngine() { }

	public override EngineType Type => EngineType.FileMaker;
}
