/*
 * Checks the options model in several ways: values read from a saved XML element, written back
 * through BuildData, replaced by a project override, and read past XML comments. RunOptions
 * declares one section holding one option of each kind, and Override replaces only the Threads
 * value.
 */
using System.Xml;
using Util.Options.Model;
using Util.Options.Options;
using Xunit;

namespace Util.Tests;

public class OptionsTests
{
    private sealed class RunOptions : Util.Options.Model.Options
    {
        public RunOptions()
        {
            var section = new OptionsSection("General");
            // Defaults are Preview true, Threads 4 and LogSaving Overwrite; Target is given no
            // default.
            section.Add(new BoolOption("Preview", "Preview", true), new IntOption("Threads", "Threads", 4),
                new StringOption("Target", "Target"), new EnumOption<LogSavingStrategy>("LogSaving", "Log saving", LogSavingStrategy.Overwrite));
            Add(section);
        }
    }

    private sealed class Override : IProjectOverride
    {
        public bool SchemaMappingOverridden => false;
        public string SchemaMapping => null;
        public bool SourceOverridden(string key, ref string value) => false;
        public bool TargetOverridden(string key, ref string value) => false;
        /// <summary>
        /// Returns true with a new value only for Threads, so every other option keeps what the XML
        /// holds.
        /// </summary>
        public bool OptionOverridden(string key, ref string value)
        {
            if (key != "Threads") return false;
            value = "16";
            return true;
        }
    }

    private static XmlNode Xml(string inner)
    {
        var doc = new XmlDocument();
        doc.LoadXml($"<Options>{inner}</Options>");
        return doc.DocumentElement!;
    }

    [Fact]
    public void ReadXml_ThenBuildData_WritesBackWhatWasRead()
    {
        var options = new RunOptions();
        options.ReadXml(Xml("<Preview>False</Preview><Threads>8</Threads><Target>db1</Target><LogSaving>TimestampedFiles</LogSaving>"), null);

        Assert.False(options.GetBool("Preview"));
        Assert.Equal("db1", options.GetString("Target"));
        Assert.Equal(LogSavingStrategy.TimestampedFiles, ((EnumOption<LogSavingStrategy>)options.FindOption("LogSaving")!).Value);

        // Each data item becomes an element named after its option, which gives XML that ReadXml
        // accepts again.
        var written = string.Concat(options.BuildData().Select(d => $"<{d.Name}>{d.StringValue}</{d.Name}>"));
        var again = new RunOptions();
        again.ReadXml(Xml(written), null);
        // Reading the written text gives equal data, so one save and load keeps every value.
        Assert.Equal(options.BuildData(), again.BuildData());
        Assert.Equal(8, ((IntOption)again.FindOption("Threads")!).Value);
    }

    [Fact]
    public void ReadXml_OverrideWinsAndOldEnumNamesAreAccepted()
    {
        var options = new RunOptions();
        options.ReadXml(Xml("<Threads>8</Threads><LogSaving>NewFolder</LogSaving>"), new Override());

        Assert.Equal(16, ((IntOption)options.FindOption("Threads")!).Value);
        // The saved name NewFolder is read as TimestampedFolder.
        Assert.Equal(LogSavingStrategy.TimestampedFolder, ((EnumOption<LogSavingStrategy>)options.FindOption("LogSaving")!).Value);
        // Preview is absent from the XML, so it keeps its default of true.
        Assert.True(options.GetBool("Preview"));
    }

    [Fact]
    public void ReadXml_OptionsBesideTwoComments_AreLoaded()
    {
        var options = new RunOptions();
        // Comment nodes sit before and between the option elements, and reading must step over
        // both.
        options.ReadXml(Xml("<!-- saved by 1.0 --><Threads>8</Threads><!-- user note --><Target>db1</Target>"), null);

        Assert.Equal(8, ((IntOption)options.FindOption("Threads")!).Value);
        Assert.Equal("db1", options.GetString("Target"));
    }
}
