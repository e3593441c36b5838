/*
 * Characteristics that may follow a routine signature. They cover language, parameter style, SQL
 * access level, determinism, fencing, threading, null-input handling, scratchpad, commit and
 * savepoint behavior, and program type.
 */
namespace Parser.Db2;

internal enum RoutineCharacteristicType
{
    Invalid,
    AllowParallel,
    CalledOnNullInput,
    ContainsSql,
    DbInfo,
    Deterministic,
    DisallowParallel,
    ExternalAction,
    Fenced,
    FencedNotThreadsafe,
    FencedThreadsafe,
    FinalCall,
    InheritSpecialRegisters,
    LanguageC,
    LanguageJava,
    LanguageOle,
    LanguageSql,
    NoDbInfo,
    NoExternalAction,
    NoFinalCall,
    NoScratchpad,
    NoSql,
    NotDeterministic,
    NotFenced,
    NotFencedNotThreadsafe,
    NotFencedThreadsafe,
    ParameterCcsid,
    ParameterStyleDb2General,
    ParameterStyleSql,
    ReadsSqlData,
    ReturnsNullOnNullInput,
    Scratchpad,
    /// <summary>
    /// Members from here on fall outside the alphabetical order above. Values follow declaration
    /// position, so inserting a member shifts every later value.
    /// </summary>
    ModifiesSqlData,
    DynamicResultSets,
    Specific,
    ExternalName,
    Version,
    CommitOnReturnYes,
    CommitOnReturnNo,
    Autonomous,
    Secured,
    NotSecured,
    Qualifier,
    NewSavepointLevel,
    OldSavepointLevel,
    LanguageCobol,
    LanguageClr,
    ParameterStyleGeneral,
    ParameterStyleJava,
    ParameterStyleGeneralWithNulls,
    ProgramTypeSub,
    ProgramTypeMain
}
