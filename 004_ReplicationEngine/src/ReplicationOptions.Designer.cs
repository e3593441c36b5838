#pragma warning disable 108
#pragma warning disable 114

using Util;
using Util.Extensions;
using LogSavingStrategy = Util.LogSavingStrategy;

#nullable enable

public sealed class ReplicationOptions : Util.Options.Model.Options
{
	public readonly Util.Options.Model.OptionsSection ProjectSection = new Util.Options.Model.OptionsSection(ResourceStrings.GetString(-1948791397), true) { Visible = false };
	public readonly Util.Options.Model.OptionsSection TransferSection = new Util.Options.Model.OptionsSection(ResourceStrings.GetString(-1948791416), true);
	public readonly Util.Options.Model.OptionsSection ValidationSection = new Util.Options.Model.OptionsSection(ResourceStrings.GetString(-1948791367), true);
	public readonly Util.Options.Model.OptionsSection IndexSection = new Util.Options.Model.OptionsSection(ResourceStrings.GetString(-1948791459), true);
	public readonly Util.Options.Model.OptionsSection FilterSection = new Util.Options.Model.OptionsSection(ResourceStrings.GetString(-1948791474), true);
	public readonly Util.Options.Model.OptionsSection ColumnSection = new Util.Options.Model.OptionsSection(ResourceStrings.GetString(-1948791437), true);
	public readonly Util.Options.Model.OptionsSection ScriptSection = new Util.Options.Model.OptionsSection(ResourceStrings.GetString(-1948791523), true);
	public readonly Util.Options.Model.OptionsSection NotesSection = new Util.Options.Model.OptionsSection(ResourceStrings.GetString(-1948791540), true);
	public readonly Util.Options.Model.OptionsSection FilesSection = new Util.Options.Model.OptionsSection(ResourceStrings.GetString(-1948791550), true);
	public readonly Util.Options.Model.OptionsSection PathSection = new Util.Options.Model.OptionsSection(ResourceStrings.GetString(-1948791504), true);
	public readonly Util.Options.Model.OptionsSection MailSection = new Util.Options.Model.OptionsSection(ResourceStrings.GetString(-1948794147), true);
	public readonly Util.Options.Model.OptionsSection LoggingSection = new Util.Options.Model.OptionsSection(ResourceStrings.GetString(-1948794168), true);

	private readonly Util.Options.Options.EnumOption<Util.ReplicationProjectType> projectType = new Util.Options.Options.EnumOption<Util.ReplicationProjectType>(ResourceStrings.GetString(-1948790834), ResourceStrings.GetString(-1948794122), Util.ReplicationProjectType.Conversion);
	private readonly Util.Options.Options.EnumOption<ReplicationEngine.Options.TableCreation> tableCreation = new Util.Options.Options.EnumOption<ReplicationEngine.Options.TableCreation>(ResourceStrings.GetString(-1948792462), ResourceStrings.GetString(-1948794143), ReplicationEngine.Options.TableCreation.Recreate, null, new[] { ResourceStrings.GetString(-1948794226) });
	private readonly Util.Options.Options.EnumOption<ReplicationEngine.Options.DataCopying> dataCopying = new Util.Options.Options.EnumOption<ReplicationEngine.Options.DataCopying>(ResourceStrings.GetString(-1948792546), ResourceStrings.GetString(-1948794186), ReplicationEngine.Options.DataCopying.Everything, null, new[] { ResourceStrings.GetString(-1948794207) });
	private readonly Util.Options.Options.BoolOption autoCommit = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948794289), ResourceStrings.GetString(-1948794249), false);
	private readonly Util.Options.Options.EnumOption<ReplicationEngine.Options.DataValidation> dataValidation = new Util.Options.Options.EnumOption<ReplicationEngine.Options.DataValidation>(ResourceStrings.GetString(-1948794343), ResourceStrings.GetString(-1948794362), ReplicationEngine.Options.DataValidation.None, ResourceStrings.GetString(-1948794322), new[] { ResourceStrings.GetString(-1948793863) });
	private readonly Util.Options.Options.BoolOption foreignKeys = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948792568), ResourceStrings.GetString(-1948793888), true);
	private readonly Util.Options.Options.BoolOption identity = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948792524), ResourceStrings.GetString(-1948793971), true);
	private readonly Util.Options.Options.BoolOption triggers = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948793929), ResourceStrings.GetString(-1948794021), true, ResourceStrings.GetString(-1948793991));
	private readonly Util.Options.Options.BoolOption indexes = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948791250), ResourceStrings.GetString(-1948794064), true);
	private readonly Util.Options.Options.EnumOption<ReplicationEngine.Options.DistributionPolicy> distributionPolicy = new Util.Options.Options.EnumOption<ReplicationEngine.Options.DistributionPolicy>(ResourceStrings.GetString(-1948794628), ResourceStrings.GetString(-1948794628), ReplicationEngine.Options.DistributionPolicy.Default);
	private readonly Util.Options.Options.EnumOption<ReplicationEngine.Options.TableIndexing> tableIndexing = new Util.Options.Options.EnumOption<ReplicationEngine.Options.TableIndexing>(ResourceStrings.GetString(-1948794641), ResourceStrings.GetString(-1948794725), ReplicationEngine.Options.TableIndexing.PrimaryKey);
	private readonly Util.Options.Options.BoolOption views = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948791100), ResourceStrings.GetString(-1948794752), false);
	private readonly Util.Options.Options.BoolOption procedures = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948791062), ResourceStrings.GetString(-1948794791), false);
	private readonly Util.Options.Options.BoolOption functions = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948791160), ResourceStrings.GetString(-1948794771), true);
	private readonly Util.Options.Options.FolderOption targetFolder = new Util.Options.Options.FolderOption(ResourceStrings.GetString(-1948790804), ResourceStrings.GetString(-1948794871), null, ResourceStrings.GetString(-1948794832)) { Transform = static (string? value) => {
		if (!value.HasContent()) return null;
		return value;
	} };
	private readonly Util.Options.Options.StringOption targetPrefix = new Util.Options.Options.StringOption(ResourceStrings.GetString(-1948794428), ResourceStrings.GetString(-1948794381), null, ResourceStrings.GetString(-1948794469));
	private readonly Util.Options.Options.BoolOption copyRows = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948791118), ResourceStrings.GetString(-1948794449), true);
	private readonly Util.Options.Options.BoolOption copyComments = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948791202), ResourceStrings.GetString(-1948794537), true);
	private readonly Util.Options.Options.BoolOption copyDefaults = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948791222), ResourceStrings.GetString(-1948794503), true);
	private readonly Util.Options.Options.BoolOption copyTimestamps = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948791178), ResourceStrings.GetString(-1948794525), true);
	private readonly Util.Options.Options.BoolOption skipEmpty = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948791267), ResourceStrings.GetString(-1948794564), false, ResourceStrings.GetString(-1948794589));
	private readonly Util.Options.Options.BoolOption useSchemaPrefix = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948791291), ResourceStrings.GetString(-1948793158), true, ResourceStrings.GetString(-1948793254));
	private readonly Util.Options.Options.BoolOption lowerCase = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948793288), ResourceStrings.GetString(-1948792875), false, ResourceStrings.GetString(-1948792853));
	private readonly Util.Options.Options.BoolOption trimNames = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948793024), ResourceStrings.GetString(-1948792984), false, ResourceStrings.GetString(-1948793080));
	private readonly Util.Options.Options.IntOption maxNameLength = new Util.Options.Options.IntOption(ResourceStrings.GetString(-1948793649), ResourceStrings.GetString(-1948793607), 1, 1, 64, null, default(Util.BadgeType));
	private readonly Util.Options.Options.StringOption namePrefix = new Util.Options.Options.StringOption(ResourceStrings.GetString(-1948793621), ResourceStrings.GetString(-1948793607), null, ResourceStrings.GetString(-1948793713));
	private readonly Util.Options.Options.BoolOption quoteNames = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948793688), ResourceStrings.GetString(-1948793770), true, ResourceStrings.GetString(-1948793742));
	private readonly Util.Options.Options.IntOption batchSize = new Util.Options.Options.IntOption(ResourceStrings.GetString(-1948793392), ResourceStrings.GetString(-1948793349), 0, 0, 32, ResourceStrings.GetString(-1948793456));
	private readonly Util.Options.Options.IntOption timeoutSeconds = new Util.Options.Options.IntOption(ResourceStrings.GetString(-1948793429), ResourceStrings.GetString(-1948793518), 1, 0, 3600, ResourceStrings.GetString(-1948793475));
	private readonly Util.Options.Options.BoolOption retryOnFailure = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948793588), ResourceStrings.GetString(-1948793547), true);
	private readonly Util.Options.Options.IntOption maxRows = new Util.Options.Options.IntOption(ResourceStrings.GetString(-1948788009), ResourceStrings.GetString(-1948787971), 128, 0, int.MaxValue, ResourceStrings.GetString(-1948788067));
	private readonly Util.Options.Options.IntOption minRows = new Util.Options.Options.IntOption(ResourceStrings.GetString(-1948791076), ResourceStrings.GetString(-1948788139), 0, 0, int.MaxValue, ResourceStrings.GetString(-1948788107));
	private Util.Options.Options.StringOption defaultSuffix = new Util.Options.Options.StringOption(ResourceStrings.GetString(-1948787760), ResourceStrings.GetString(-1948787774), null, ResourceStrings.GetString(-1948787731));
	private readonly Util.Options.Options.IntOption retryCount = new Util.Options.Options.IntOption(ResourceStrings.GetString(-1948787806), ResourceStrings.GetString(-1948787895), 0, 0, int.MaxValue, ResourceStrings.GetString(-1948787868));
	private readonly Util.Options.Options.IntOption parallelism = new Util.Options.Options.IntOption(ResourceStrings.GetString(-1948787961), ResourceStrings.GetString(-1948787915), 0, 0, int.MaxValue, ResourceStrings.GetString(-1948788514));
	private readonly Util.Options.Options.EnumOption<Meta.CasingMode> casingMode = new Util.Options.Options.EnumOption<Meta.CasingMode>(ResourceStrings.GetString(-1948788578), ResourceStrings.GetString(-1948788589), Meta.CasingMode.Unchanged);
	private readonly Util.Options.Options.MemoOption headerNotes = new Util.Options.Options.MemoOption(ResourceStrings.GetString(-1948788547), ResourceStrings.GetString(-1948788561));
	private readonly Util.Options.Options.MemoOption footerNotes = new Util.Options.Options.MemoOption(ResourceStrings.GetString(-1948788655), ResourceStrings.GetString(-1948788669));
	private readonly Util.Options.Options.BoolOption includeNullable = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948788635), ResourceStrings.GetString(-1948788728), false, ResourceStrings.GetString(-1948788687));
	private readonly Util.Options.Options.FolderOption outputFolder = new Util.Options.Options.FolderOption(ResourceStrings.GetString(-1948788244), ResourceStrings.GetString(-1948788324), null, ResourceStrings.GetString(-1948788330));
	private readonly Util.Options.Options.EnumOption<ReplicationEngine.Options.Nullability> nullability = new Util.Options.Options.EnumOption<ReplicationEngine.Options.Nullability>(ResourceStrings.GetString(-1948788385), ResourceStrings.GetString(-1948788407), ReplicationEngine.Options.Nullability.Default, ResourceStrings.GetString(-1948788366));
	private readonly Util.Options.Options.BoolOption emitIndexes = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948788433), ResourceStrings.GetString(-1948786981), true, ResourceStrings.GetString(-1948787008));
	private readonly Util.Options.Options.BoolOption emitKeys = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948787034), ResourceStrings.GetString(-1948787119), true, ResourceStrings.GetString(-1948787084));
	private readonly Util.Options.Options.BoolOption verbose = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948787199), ResourceStrings.GetString(-1948787160), false, ResourceStrings.GetString(-1948786734));
	private readonly Util.Options.Options.BoolOption debugMode = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948786717), ResourceStrings.GetString(-1948786809), false, ResourceStrings.GetString(-1948786779));
	private readonly Util.Options.Options.IntOption commandTimeout = new Util.Options.Options.IntOption(ResourceStrings.GetString(-1948786830), ResourceStrings.GetString(-1948786925), 60000000, 0, int.MaxValue);
	private readonly Util.Options.Options.StringOption connectionLabel = new Util.Options.Options.StringOption(ResourceStrings.GetString(-1948786908), ResourceStrings.GetString(-1948787498));
	private readonly Util.Options.Options.MemoOption preScript = new Util.Options.Options.MemoOption(ResourceStrings.GetString(-1948787519), ResourceStrings.GetString(-1948787471));
	private readonly Util.Options.Options.MemoOption postScript = new Util.Options.Options.MemoOption(ResourceStrings.GetString(-1948787556), ResourceStrings.GetString(-1948787565));
	private readonly Util.Options.Options.MemoOption setupNotes = new Util.Options.Options.MemoOption(ResourceStrings.GetString(-1948787523), ResourceStrings.GetString(-1948787539));
	private readonly Util.Options.Options.MemoOption cleanupNotes = new Util.Options.Options.MemoOption(ResourceStrings.GetString(-1948787624), ResourceStrings.GetString(-1948787634));
	private readonly Util.Options.Options.MemoOption runNotes = new Util.Options.Options.MemoOption(ResourceStrings.GetString(-1948787585), ResourceStrings.GetString(-1948786981));
	private static readonly LogSavingStrategy DefaultLogSavingStrategy = Helper.AppName == AppName.Batch ? LogSavingStrategy.TimestampedFiles : LogSavingStrategy.Overwrite;
	private readonly Util.Options.Options.EnumOption<LogSavingStrategy> logSaving = new Util.Options.Options.EnumOption<LogSavingStrategy>(ResourceStrings.GetString(-1948787607), ResourceStrings.GetString(-1948787685), DefaultLogSavingStrategy);
	private readonly Util.Options.Options.ButtonOption runButton = new Util.Options.Options.ButtonOption(ResourceStrings.GetString(-1948787706), ResourceStrings.GetString(-1948787665));
	private readonly Util.Options.Options.ButtonOption cancelButton = new Util.Options.Options.ButtonOption(ResourceStrings.GetString(-1948787244), ResourceStrings.GetString(-1948787262));
	private readonly Util.Options.Options.FileOption sourceFile = new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948787213), ResourceStrings.GetString(-1948805173), null, ResourceStrings.GetString(-1948787272)) { Filter = ResourceStrings.GetString(-1948787300) };
	private readonly Util.Options.Options.FileOption targetFile = new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948805147), ResourceStrings.GetString(-1948805228), null, ResourceStrings.GetString(-1948787347)) { Filter = ResourceStrings.GetString(-1948787300) };
	private readonly Util.Options.Options.FileOption schemaFile = new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948787447), ResourceStrings.GetString(-1948787398), null, ResourceStrings.GetString(-1948787415)) { Filter = ResourceStrings.GetString(-1948787300) };
	private readonly Util.Options.Options.FileOption mappingFile = new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948805239), ResourceStrings.GetString(-1948790073), null, ResourceStrings.GetString(-1948790086)) { Filter = ResourceStrings.GetString(-1948790023) };
	private readonly Util.Options.Options.FileOption templateFile = new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948790153), ResourceStrings.GetString(-1948790175), null, ResourceStrings.GetString(-1948790254)) { Filter = ResourceStrings.GetString(-1948790023) };
	private readonly Util.Options.Options.FileOption licenseFile = new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948805306), ResourceStrings.GetString(-1948805260), null, ResourceStrings.GetString(-1948789859)) { Filter = ResourceStrings.GetString(-1948789801) };
	private readonly Util.Options.Options.BoolOption overwriteFiles = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948789932), ResourceStrings.GetString(-1948789895), false);
	private readonly Util.Options.Options.FileOption certificateFile = new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948790014), ResourceStrings.GetString(-1948789973), null, ResourceStrings.GetString(-1948790577));
	private readonly Util.Options.Options.FileOption keyFile = new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948790559), ResourceStrings.GetString(-1948790646), null, ResourceStrings.GetString(-1948790577));
	private readonly Util.Options.Options.FileOption configFile = new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948790610), ResourceStrings.GetString(-1948790704), null, ResourceStrings.GetString(-1948805127));
	private readonly Util.Options.Options.FileOption logFile = new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948790667), ResourceStrings.GetString(-1948790755), null, ResourceStrings.GetString(-1948790577));
	private readonly Util.Options.Options.FileOption reportFile = new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948790777), ResourceStrings.GetString(-1948790737), null, ResourceStrings.GetString(-1948790577));
	private readonly Util.Options.Options.FileOption archiveFile = new Util.Options.Options.FileOption(ResourceStrings.GetString(-1948790319), ResourceStrings.GetString(-1948790278), null, ResourceStrings.GetString(-1948805127));
	private readonly Util.Options.Options.EnumOption<Util.Email.MailerBehavior> mailerBehavior = new Util.Options.Options.EnumOption<Util.Email.MailerBehavior>(ResourceStrings.GetString(-1948790371), ResourceStrings.GetString(-1948790391), Util.Email.MailerBehavior.Always);
	private readonly Util.Options.Options.StringOption smtpHost = new Util.Options.Options.StringOption(ResourceStrings.GetString(-1948790344), ResourceStrings.GetString(-1948790354));
	private readonly Util.Options.Options.StringOption smtpUser = new Util.Options.Options.StringOption(ResourceStrings.GetString(-1948790438), ResourceStrings.GetString(-1948790464));
	private readonly Util.Options.Options.IntOption smtpPort = new Util.Options.Options.IntOption(ResourceStrings.GetString(-1948790414), ResourceStrings.GetString(-1948790498), 25, 0, 65535);
	private readonly Util.Options.Options.StringOption senderAddress = new Util.Options.Options.StringOption(ResourceStrings.GetString(-1948790514), ResourceStrings.GetString(-1948790470));
	private readonly Util.Options.Options.PasswordOption smtpPassword = new Util.Options.Options.PasswordOption(ResourceStrings.GetString(-1948790486), ResourceStrings.GetString(-1948789034));
	private readonly Util.Options.Options.BoolOption useSsl = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948789051), ResourceStrings.GetString(-1948789004), false);
	private readonly Util.Options.Options.StringOption recipient = new Util.Options.Options.StringOption(ResourceStrings.GetString(-1948789014), ResourceStrings.GetString(-1948789094));
	private readonly Util.Options.Options.StringOption ccRecipient = new Util.Options.Options.StringOption(ResourceStrings.GetString(-1948789014), ResourceStrings.GetString(-1948789109));
	private readonly Util.Options.Options.ButtonOption sendTestButton = new Util.Options.Options.ButtonOption(ResourceStrings.GetString(-1948789061), ResourceStrings.GetString(-1948789156));
	private readonly Util.Options.Options.BoolOption verboseLogging = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948789174), ResourceStrings.GetString(-1948789121), false, ResourceStrings.GetString(-1948789139));
	private readonly Util.Options.Options.BoolOption logToConsole = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948788777), ResourceStrings.GetString(-1948788798), false);
	private readonly Util.Options.Options.BoolOption logToFile = new Util.Options.Options.BoolOption(ResourceStrings.GetString(-1948788753), ResourceStrings.GetString(-1948788837), false, ResourceStrings.GetString(-1948788805));
	private readonly Util.Options.Options.ButtonOption resetButton = new Util.Options.Options.ButtonOption(ResourceStrings.GetString(-1948788982), ResourceStrings.GetString(-1948788937));

	public Util.Options.Options.EnumOption<Util.ReplicationProjectType> GetProjectType()
	{
		return projectType;
	}

	public Util.Options.Options.EnumOption<ReplicationEngine.Options.TableCreation> GetTableCreation()
	{
		return tableCreation;
	}

	public Util.Options.Options.EnumOption<ReplicationEngine.Options.DataCopying> GetDataCopying()
	{
		return dataCopying;
	}

	public Util.Options.Options.BoolOption GetAutoCommit()
	{
		return autoCommit;
	}

	public Util.Options.Options.EnumOption<ReplicationEngine.Options.DataValidation> GetDataValidation()
	{
		return dataValidation;
	}

	public Util.Options.Options.BoolOption GetForeignKeys()
	{
		return foreignKeys;
	}

	public Util.Options.Options.BoolOption GetIdentity()
	{
		return identity;
	}

	public Util.Options.Options.BoolOption GetTriggers()
	{
		return triggers;
	}

	public Util.Options.Options.BoolOption GetIndexes()
	{
		return indexes;
	}

	public Util.Options.Options.EnumOption<ReplicationEngine.Options.DistributionPolicy> GetDistributionPolicy()
	{
		return distributionPolicy;
	}

	public Util.Options.Options.EnumOption<ReplicationEngine.Options.TableIndexing> GetTableIndexing()
	{
		return tableIndexing;
	}

	public Util.Options.Options.BoolOption GetViews()
	{
		return views;
	}

	public Util.Options.Options.BoolOption GetProcedures()
	{
		return procedures;
	}

	public Util.Options.Options.BoolOption GetFunctions()
	{
		return functions;
	}

	public Util.Options.Options.FolderOption GetTargetFolder()
	{
		return targetFolder;
	}

	public Util.Options.Options.StringOption GetTargetPrefix()
	{
		return targetPrefix;
	}

	public Util.Options.Options.BoolOption GetCopyRows()
	{
		return copyRows;
	}

	public Util.Options.Options.BoolOption GetCopyComments()
	{
		return copyComments;
	}

	public Util.Options.Options.BoolOption GetCopyDefaults()
	{
		return copyDefaults;
	}

	public Util.Options.Options.BoolOption GetCopyTimestamps()
	{
		return copyTimestamps;
	}

	public Util.Options.Options.BoolOption GetSkipEmpty()
	{
		return skipEmpty;
	}

	public Util.Options.Options.BoolOption GetUseSchemaPrefix()
	{
		return useSchemaPrefix;
	}

	public Util.Options.Options.BoolOption GetLowerCase()
	{
		return lowerCase;
	}

	public Util.Options.Options.BoolOption GetTrimNames()
	{
		return trimNames;
	}

	public Util.Options.Options.IntOption GetMaxNameLength()
	{
		return maxNameLength;
	}

	public Util.Options.Options.StringOption GetNamePrefix()
	{
		return namePrefix;
	}

	public Util.Options.Options.BoolOption GetQuoteNames()
	{
		return quoteNames;
	}

	public Util.Options.Options.IntOption GetBatchSize()
	{
		return batchSize;
	}

	public Util.Options.Options.IntOption GetTimeoutSeconds()
	{
		return timeoutSeconds;
	}

	public Util.Options.Options.BoolOption GetRetryOnFailure()
	{
		return retryOnFailure;
	}

	public Util.Options.Options.IntOption GetMaxRows()
	{
		return maxRows;
	}

	public Util.Options.Options.IntOption GetMinRows()
	{
		return minRows;
	}

	public Util.Options.Options.StringOption GetDefaultSuffix()
	{
		return defaultSuffix;
	}

	public void SetDefaultSuffix(Util.Options.Options.StringOption value)
	{
		defaultSuffix = value;
	}

	public Util.Options.Options.IntOption GetRetryCount()
	{
		return retryCount;
	}

	public Util.Options.Options.IntOption GetParallelism()
	{
		return parallelism;
	}

	public Util.Options.Options.EnumOption<Meta.CasingMode> GetCasingMode()
	{
		return casingMode;
	}

	public Util.Options.Options.MemoOption GetHeaderNotes()
	{
		return headerNotes;
	}

	public Util.Options.Options.MemoOption GetFooterNotes()
	{
		return footerNotes;
	}

	public Util.Options.Options.BoolOption GetIncludeNullable()
	{
		return includeNullable;
	}

	public Util.Options.Options.FolderOption GetOutputFolder()
	{
		return outputFolder;
	}

	public Util.Options.Options.EnumOption<ReplicationEngine.Options.Nullability> GetNullability()
	{
		return nullability;
	}

	public Util.Options.Options.BoolOption GetEmitIndexes()
	{
		return emitIndexes;
	}

	public Util.Options.Options.BoolOption GetEmitKeys()
	{
		return emitKeys;
	}

	public Util.Options.Options.BoolOption GetVerbose()
	{
		return verbose;
	}

	public Util.Options.Options.BoolOption GetDebugMode()
	{
		return debugMode;
	}

	public Util.Options.Options.IntOption GetCommandTimeout()
	{
		return commandTimeout;
	}

	public Util.Options.Options.StringOption GetConnectionLabel()
	{
		return connectionLabel;
	}

	public Util.Options.Options.MemoOption GetPreScript()
	{
		return preScript;
	}

	public Util.Options.Options.MemoOption GetPostScript()
	{
		return postScript;
	}

	public Util.Options.Options.MemoOption GetSetupNotes()
	{
		return setupNotes;
	}

	public Util.Options.Options.MemoOption GetCleanupNotes()
	{
		return cleanupNotes;
	}

	public Util.Options.Options.MemoOption GetRunNotes()
	{
		return runNotes;
	}

	public Util.Options.Options.EnumOption<LogSavingStrategy> GetLogSaving()
	{
		return logSaving;
	}

	public Util.Options.Options.ButtonOption GetRunButton()
	{
		return runButton;
	}

	public Util.Options.Options.ButtonOption GetCancelButton()
	{
		return cancelButton;
	}

	public Util.Options.Options.FileOption GetSourceFile()
	{
		return sourceFile;
	}

	public Util.Options.Options.FileOption GetTargetFile()
	{
		return targetFile;
	}

	public Util.Options.Options.FileOption GetSchemaFile()
	{
		return schemaFile;
	}

	public Util.Options.Options.FileOption GetMappingFile()
	{
		return mappingFile;
	}

	public Util.Options.Options.FileOption GetTemplateFile()
	{
		return templateFile;
	}

	public Util.Options.Options.FileOption GetLicenseFile()
	{
		return licenseFile;
	}

	public Util.Options.Options.BoolOption GetOverwriteFiles()
	{
		return overwriteFiles;
	}

	public Util.Options.Options.FileOption GetCertificateFile()
	{
		return certificateFile;
	}

	public Util.Options.Options.FileOption GetKeyFile()
	{
		return keyFile;
	}

	public Util.Options.Options.FileOption GetConfigFile()
	{
		return configFile;
	}

	public Util.Options.Options.FileOption GetLogFile()
	{
		return logFile;
	}

	public Util.Options.Options.FileOption GetReportFile()
	{
		return reportFile;
	}

	public Util.Options.Options.FileOption GetArchiveFile()
	{
		return archiveFile;
	}

	public Util.Options.Options.EnumOption<Util.Email.MailerBehavior> GetMailerBehavior()
	{
		return mailerBehavior;
	}

	public Util.Options.Options.StringOption GetSmtpHost()
	{
		return smtpHost;
	}

	public Util.Options.Options.StringOption GetSmtpUser()
	{
		return smtpUser;
	}

	public Util.Options.Options.IntOption GetSmtpPort()
	{
		return smtpPort;
	}

	public Util.Options.Options.StringOption GetSenderAddress()
	{
		return senderAddress;
	}

	public Util.Options.Options.PasswordOption GetSmtpPassword()
	{
		return smtpPassword;
	}

	public Util.Options.Options.BoolOption GetUseSsl()
	{
		return useSsl;
	}

	public Util.Options.Options.StringOption GetRecipient()
	{
		return recipient;
	}

	public Util.Options.Options.StringOption GetCcRecipient()
	{
		return ccRecipient;
	}

	public Util.Options.Options.ButtonOption GetSendTestButton()
	{
		return sendTestButton;
	}

	public Util.Options.Options.BoolOption GetVerboseLogging()
	{
		return verboseLogging;
	}

	public Util.Options.Options.BoolOption GetLogToConsole()
	{
		return logToConsole;
	}

	public Util.Options.Options.BoolOption GetLogToFile()
	{
		return logToFile;
	}

	public Util.Options.Options.ButtonOption GetResetButton()
	{
		return resetButton;
	}

	// Options that only HiddenOptionsPage names (it hides them); this options set has none of their meaning otherwise.
	private readonly Util.Options.Options.BoolOption sync = new Util.Options.Options.BoolOption(nameof(sync), nameof(sync)) { Visible = false };
	public Util.Options.Options.BoolOption GetSync() => sync;
	private readonly Util.Options.Options.BoolOption comparisonOptions = new Util.Options.Options.BoolOption(nameof(comparisonOptions), nameof(comparisonOptions)) { Visible = false };
	public Util.Options.Options.BoolOption GetComparisonOptions() => comparisonOptions;
	private readonly Util.Options.Options.BoolOption fullTableSync = new Util.Options.Options.BoolOption(nameof(fullTableSync), nameof(fullTableSync)) { Visible = false };
	public Util.Options.Options.BoolOption GetFullTableSync() => fullTableSync;
	private readonly Util.Options.Options.BoolOption disableMissingIndexes = new Util.Options.Options.BoolOption(nameof(disableMissingIndexes), nameof(disableMissingIndexes)) { Visible = false };
	public Util.Options.Options.BoolOption GetDisableMissingIndexes() => disableMissingIndexes;
	private readonly Util.Options.Options.BoolOption stopOnError = new Util.Options.Options.BoolOption(nameof(stopOnError), nameof(stopOnError)) { Visible = false };
	public Util.Options.Options.BoolOption GetStopOnError() => stopOnError;
	private readonly Util.Options.Options.BoolOption sourceConnectionRetries = new Util.Options.Options.BoolOption(nameof(sourceConnectionRetries), nameof(sourceConnectionRetries)) { Visible = false };
	public Util.Options.Options.BoolOption GetSourceConnectionRetries() => sourceConnectionRetries;
	private readonly Util.Options.Options.BoolOption orderedDestinationIndexSets = new Util.Options.Options.BoolOption(nameof(orderedDestinationIndexSets), nameof(orderedDestinationIndexSets)) { Visible = false };
	public Util.Options.Options.BoolOption GetOrderedDestinationIndexSets() => orderedDestinationIndexSets;
	private readonly Util.Options.Options.BoolOption indexFileImportIterations = new Util.Options.Options.BoolOption(nameof(indexFileImportIterations), nameof(indexFileImportIterations)) { Visible = false };
	public Util.Options.Options.BoolOption GetIndexFileImportIterations() => indexFileImportIterations;
	private readonly Util.Options.Options.BoolOption createDatabase = new Util.Options.Options.BoolOption(nameof(createDatabase), nameof(createDatabase)) { Visible = false };
	public Util.Options.Options.BoolOption GetCreateDatabase() => createDatabase;
	private readonly Util.Options.Options.BoolOption deleteMissingIndexes = new Util.Options.Options.BoolOption(nameof(deleteMissingIndexes), nameof(deleteMissingIndexes)) { Visible = false };
	public Util.Options.Options.BoolOption GetDeleteMissingIndexes() => deleteMissingIndexes;
	private readonly Util.Options.Options.BoolOption deleteMissingForeignKeys = new Util.Options.Options.BoolOption(nameof(deleteMissingForeignKeys), nameof(deleteMissingForeignKeys)) { Visible = false };
	public Util.Options.Options.BoolOption GetDeleteMissingForeignKeys() => deleteMissingForeignKeys;
	private readonly Util.Options.Options.BoolOption deleteDefaultConstraints = new Util.Options.Options.BoolOption(nameof(deleteDefaultConstraints), nameof(deleteDefaultConstraints)) { Visible = false };
	public Util.Options.Options.BoolOption GetDeleteDefaultConstraints() => deleteDefaultConstraints;
	private readonly Util.Options.Options.BoolOption fileFolderFilter = new Util.Options.Options.BoolOption(nameof(fileFolderFilter), nameof(fileFolderFilter)) { Visible = false };
	public Util.Options.Options.BoolOption GetFileFolderFilter() => fileFolderFilter;
	private readonly Util.Options.Options.BoolOption fileDatabaseFilter = new Util.Options.Options.BoolOption(nameof(fileDatabaseFilter), nameof(fileDatabaseFilter)) { Visible = false };
	public Util.Options.Options.BoolOption GetFileDatabaseFilter() => fileDatabaseFilter;

	public ReplicationOptions(Util.ReplicationProjectType initialProjectType)
	{
		((Util.Options.Model.OptionValue<Util.ReplicationProjectType>)GetProjectType()).Value = initialProjectType;
		ProjectSection.Add(GetProjectType());
	
		TransferSection.Add(GetTableCreation());
		TransferSection.Add(GetDataCopying());
		TransferSection.Add(GetForeignKeys());
		TransferSection.Add(GetIdentity());
		TransferSection.Add(GetIndexes());
	
		ValidationSection.Add(GetEmitKeys());
		ValidationSection.Add(GetEmitIndexes());
		ValidationSection.Add(GetNullability());
		ValidationSection.Add(GetTriggers());
		ValidationSection.Add(GetTableIndexing());
		ValidationSection.Add(GetDistributionPolicy());
		ValidationSection.Add(GetDataValidation());
	
		IndexSection.Add(GetViews());
		IndexSection.Add(GetProcedures());
		IndexSection.Add(GetFunctions());
		IndexSection.Add(GetTargetFolder());
		IndexSection.Add(GetTargetPrefix());
		IndexSection.Add(GetAutoCommit());
		((Util.Options.Model.Option)GetAutoCommit()).Visible = false;
	
		FilterSection.Add(GetCopyRows());
		FilterSection.Add(GetCopyComments());
		FilterSection.Add(GetCopyDefaults());
		FilterSection.Add(GetCopyTimestamps());
		FilterSection.Add(GetSkipEmpty());
		FilterSection.Add(GetUseSchemaPrefix());
	
		ColumnSection.Add(GetTrimNames());
		ColumnSection.Add(GetLowerCase());
		ColumnSection.Add(GetMaxNameLength());
		ColumnSection.Add(GetNamePrefix());
		ColumnSection.Add(GetQuoteNames());
		ColumnSection.Add(GetBatchSize());
		ColumnSection.Add(GetRetryCount());
		ColumnSection.Add(GetTimeoutSeconds());
		ColumnSection.Add(GetRetryOnFailure());
		ColumnSection.Add(GetMaxRows());
		ColumnSection.Add(GetMinRows());
		ColumnSection.Add(GetDefaultSuffix());
	
		ScriptSection.Add(GetConnectionLabel());
		ScriptSection.Add(GetCasingMode());
		ScriptSection.Add(GetHeaderNotes());
		ScriptSection.Add(GetFooterNotes());
		ScriptSection.Add(GetIncludeNullable());
		ScriptSection.Add(GetOutputFolder());
		ScriptSection.Add(GetVerbose());
		ScriptSection.Add(GetDebugMode());
	
		NotesSection.Add(GetPreScript());
		NotesSection.Add(GetPostScript());
		NotesSection.Add(GetSetupNotes());
		NotesSection.Add(GetCleanupNotes());
		NotesSection.Add(GetRunNotes());
	
		FilesSection.Add(GetRunButton());
		FilesSection.Add(GetCancelButton());
		FilesSection.Add(GetLogSaving());
		FilesSection.Add(GetSourceFile());
		FilesSection.Add(GetTargetFile());
		FilesSection.Add(GetSchemaFile());
		FilesSection.Add(GetMappingFile());
		FilesSection.Add(GetTemplateFile());
		FilesSection.Add(GetLicenseFile());
	
		PathSection.Add(GetOverwriteFiles());
		PathSection.Add(GetCertificateFile());
		PathSection.Add(GetLogFile());
		PathSection.Add(GetKeyFile());
		PathSection.Add(GetReportFile());
		PathSection.Add(GetConfigFile());
		PathSection.Add(GetArchiveFile());
	
		MailSection.Add(GetMailerBehavior());
		MailSection.Add(GetSmtpHost());
		MailSection.Add(GetSmtpUser());
		MailSection.Add(GetSmtpPort());
		MailSection.Add(GetSenderAddress());
		MailSection.Add(GetSmtpPassword());
		MailSection.Add(GetUseSsl());
		MailSection.Add(GetRecipient());
		MailSection.Add(GetSendTestButton());
	
		LoggingSection.Add(GetParallelism());
		LoggingSection.Add(GetVerboseLogging());
		LoggingSection.Add(GetLogToConsole());
		LoggingSection.Add(GetLogToFile());
		LoggingSection.Add(GetResetButton());
	
		base.Add(ProjectSection);
		base.Add(TransferSection);
		base.Add(ValidationSection);
		base.Add(IndexSection);
		base.Add(FilterSection);
		base.Add(ColumnSection);
		base.Add(ScriptSection);
		base.Add(NotesSection);
		base.Add(FilesSection);
		base.Add(PathSection);
		base.Add(MailSection);
		base.Add(LoggingSection);
	
		if (((Util.Options.Model.OptionValue<Util.ReplicationProjectType>)GetProjectType()).Value.HasReplication())
		{
			((Util.Options.Model.OptionValue<ReplicationEngine.Options.TableCreation>)GetTableCreation()).Value = ReplicationEngine.Options.TableCreation.ExpectExisting;
			((Util.Options.Model.OptionValue<bool>)GetForeignKeys()).Value = false;
			((Util.Options.Model.OptionValue<bool>)GetIdentity()).Value = false;
		}
	}
}
