/*
 * DDL object kinds with implicit values, from Tables at 0 to Functions at 3.
 */
namespace ReplicationEngine.WorkItems.Metadata
{
	public enum DdlType
	{
		Tables,
		Views,
		Procedures,
		Functions
	}
}
