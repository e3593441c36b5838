/*
 * Resx-style text classes that the view models read (Strings, MessagesString, Resources, Texts) and whose .resx files the
 * repository does not hold. Each property gives its own key, a placeholder like the hidden-string accessors, so no
 * text is made up.
 */
internal static class Strings
{
    /// <summary>
    /// Every property returns nameof of itself, so its value is exactly its own identifier:
    /// Strings.ConnectingToYourSourceDatabase yields "ConnectingToYourSourceDatabase". Renaming a
    /// property with a refactoring tool therefore changes the text that callers get, not just the
    /// call sites.
    /// </summary>
    public static string ConnectingToYourSourceDatabase => nameof(ConnectingToYourSourceDatabase);
    public static string ConnectingToYourTargetDatabase => nameof(ConnectingToYourTargetDatabase);
    /// <summary>
    /// The value is the identifier exactly as written, including its short ending, so callers get
    /// "ContinuousReplicationWillScheduleAnAutoupda".
    /// </summary>
    public static string ContinuousReplicationWillScheduleAnAutoupda => nameof(ContinuousReplicationWillScheduleAnAutoupda);
    public static string ControlTextQuickAndDirectConversionFinish => nameof(ControlTextQuickAndDirectConversionFinish);
    public static string CreatingNewDatabaseForTypeSel => nameof(CreatingNewDatabaseForTypeSel);
    /// <summary>
    /// Short keys such as Database, Source, Success and Target come back as single words. No
    /// culture lookup or formatting happens anywhere in these classes.
    /// </summary>
    public static string Database => nameof(Database);
    public static string InstanceSel => nameof(InstanceSel);
    public static string NowWellValidateYourTargetDatabaseSA => nameof(NowWellValidateYourTargetDatabaseSA);
    public static string Source => nameof(Source);
    public static string Success => nameof(Success);
    public static string Target => nameof(Target);
    public static string TheWizardDetectedThatYourConfiguredTargetDatabaseDoesn => nameof(TheWizardDetectedThatYourConfiguredTargetDatabaseDoesn);
    public static string UnableToGenerateProject => nameof(UnableToGenerateProject);
    /// <summary>
    /// None of these values contains braces, so string.Format over one of them returns it
    /// unchanged. Callers that expect to insert arguments get only the identifier.
    /// </summary>
    public static string ValidatingThe => nameof(ValidatingThe);
    public static string ValidationNullSelection => nameof(ValidationNullSelection);
    public static string WizBdFinish => nameof(WizBdFinish);
    public static string WizBdOf => nameof(WizBdOf);
    public static string WizBdStep => nameof(WizBdStep);
    public static string WizDismissConnHelp => nameof(WizDismissConnHelp);
    public static string WizFinishAndStartTheJob => nameof(WizFinishAndStartTheJob);
    public static string WizPleaseSelect2 => nameof(WizPleaseSelect2);
    public static string WizSelEngine => nameof(WizSelEngine);
    public static string WizSetup => nameof(WizSetup);
}

/// <summary>
/// MessagesString follows the same rule. Each read evaluates nameof, which is a compile-time
/// constant, so every call returns the same interned string with no lookup or allocation.
/// </summary>
internal static class MessagesString
{
    /// <summary>
    /// The order of the properties carries no meaning; each value depends only on its own name.
    /// </summary>
    public static string ServerReportedLicenseProblem => nameof(ServerReportedLicenseProblem);
    public static string ActivationRequestWasCopiedClipboard => nameof(ActivationRequestWasCopiedClipboard);
    public static string ActivationRequestWasSaved => nameof(ActivationRequestWasSaved);
    public static string ActivationSignatureVerificationFailed => nameof(ActivationSignatureVerificationFailed);
    public static string ActivationSignatureWasNotValidatedNeedOfflineActivation => nameof(ActivationSignatureWasNotValidatedNeedOfflineActivation);
    public static string AllResponseFilesFilterString => nameof(AllResponseFilesFilterString);
    public static string CreatingInstallationRequest => nameof(CreatingInstallationRequest);
    public static string DecodingLicenseFile => nameof(DecodingLicenseFile);
    public static string InstructionsForManualActivation => nameof(InstructionsForManualActivation);
    public static string InstructionsForManualActivationKeepRequestFile => nameof(InstructionsForManualActivationKeepRequestFile);
    public static string InstructionsForManualActivationStart => nameof(InstructionsForManualActivationStart);
    public static string InvalidActivationCode => nameof(InvalidActivationCode);
    public static string LicenseResponseBadOrCorruptSeeKnowledgeBase => nameof(LicenseResponseBadOrCorruptSeeKnowledgeBase);
    public static string LicenseResponseInvalid => nameof(LicenseResponseInvalid);
    public static string ManualActivationHasInternetAccess => nameof(ManualActivationHasInternetAccess);
    public static string ServerReportedLicenseErrorContactSupport => nameof(ServerReportedLicenseErrorContactSupport);
    public static string UrlToInstallationSitesWasCopiedToClipboard => nameof(UrlToInstallationSitesWasCopiedToClipboard);
    public static string VerifyingActivationCode => nameof(VerifyingActivationCode);
}

/// <summary>
/// Underscores in these names are kept in the values, so ProgressViewModel_Title_Conversion yields
/// "ProgressViewModel_Title_Conversion".
/// </summary>
internal static class Resources
{
    public static string Email_FinishProcessingNotification => nameof(Email_FinishProcessingNotification);
    /// <summary>
    /// ErrorCountUnit and ErrorCountUnitTables are separate keys, so they return two different
    /// strings even though one name starts with the other.
    /// </summary>
    public static string ProgressViewModel_ErrorCountUnit => nameof(ProgressViewModel_ErrorCountUnit);
    public static string ProgressViewModel_ErrorCountUnitTables => nameof(ProgressViewModel_ErrorCountUnitTables);
    public static string ProgressViewModel_Log_StageError => nameof(ProgressViewModel_Log_StageError);
    public static string ProgressViewModel_Log_TypeFailed => nameof(ProgressViewModel_Log_TypeFailed);
    /// <summary>
    /// Because the suffix key returns its own name, text built as a number plus this suffix ends
    /// with the identifier, not with a unit.
    /// </summary>
    public static string ProgressViewModel_ThroughputPerSecondsSuffix => nameof(ProgressViewModel_ThroughputPerSecondsSuffix);
    public static string ProgressViewModel_Title_ComparedDiffReplication => nameof(ProgressViewModel_Title_ComparedDiffReplication);
    public static string ProgressViewModel_Title_Conversion => nameof(ProgressViewModel_Title_Conversion);
    public static string ProgressViewModel_Title_DataComparison => nameof(ProgressViewModel_Title_DataComparison);
    public static string ProgressViewModel_Title_DataReplication => nameof(ProgressViewModel_Title_DataReplication);
    public static string ProgressViewModel_Title_Unknown => nameof(ProgressViewModel_Title_Unknown);
}

/// <summary>
/// Texts works the same way. Keys ending in Message return names that end in "Message", so
/// AtLeastOneColumnMustBeSelectedMessage is exactly what a validation shows.
/// </summary>
internal static class Texts
{
    public static string ApplyToolTipFixOrDeselectFirst => nameof(ApplyToolTipFixOrDeselectFirst);
    public static string AtLeastOneColumnMustBeSelectedMessage => nameof(AtLeastOneColumnMustBeSelectedMessage);
    public static string ComparisonKeyRequiredForCompareAndSyncProjectsMessage => nameof(ComparisonKeyRequiredForCompareAndSyncProjectsMessage);
    public static string DestinationColumnCanOnlyBeUsedOnceMessage => nameof(DestinationColumnCanOnlyBeUsedOnceMessage);
    public static string EachSelectedColumnMustHaveValidColumnMappingMessage => nameof(EachSelectedColumnMustHaveValidColumnMappingMessage);
    /// <summary>
    /// A key used for busy or progress text returns its identifier just like the validation keys;
    /// nothing here separates the two kinds.
    /// </summary>
    public static string RunningSourceUniquenessCheckMessage => nameof(RunningSourceUniquenessCheckMessage);
    public static string TableMappingNotSpecifiedMessage => nameof(TableMappingNotSpecifiedMessage);
}
