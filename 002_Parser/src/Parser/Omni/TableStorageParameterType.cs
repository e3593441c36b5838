/*
 * Lists the table storage parameters: fill factor, parallel workers, a user catalog flag, and
 * members 3 to 16, which all concern autovacuum. Zero is Invalid, so an unset parameter never
 * matches a real one.
 */
namespace Parser.Omni;

public enum TableStorageParameterType
{
    Invalid = 0,
    FillFactor = 1,
    ParallelWorkers = 2,
    AutovacuumEnabled = 3,
    AutovacuumVacuumThreshold = 4,
    AutovacuumVacuumScaleFactor = 5,
    AutovacuumAnalyzeThreshold = 6,
    AutovacuumAnalyzeScaleFactor = 7,
    AutovacuumVacuumCostDelay = 8,
    AutovacuumVacuumCostLimit = 9,
    AutovacuumFreezeMinAge = 10,
    AutovacuumFreezeMaxAge = 11,
    AutovacuumFreezeTableAge = 12,
    AutovacuumMultixactFreezeMinAge = 13,
    AutovacuumMultixactFreezeMaxAge = 14,
    AutovacuumMultixactFreezeTableAge = 15,
    LogAutovacuumMinDuration = 16,
    UserCatalogTable = 17
}
