/*
 * Tests that run Program's console steps against SQLite files in a temporary folder. The steps
 * covered are command-line parsing, project loading, table and log overrides and mail sending.
 * Program keeps its state in the statics _arguments and _project, and the tests set and read those
 * directly. The constructor makes a source database with tables a, b and c and a target with table
 * a, then resets both statics. The Program collection keeps these tests from running in parallel
 * with one another. Dispose releases SQLite's pooled connections before removing the folder.
 */
using System.Net;
using System.Net.Sockets;
using System.Text;
using Meta;
using Meta.Interfaces;
using MetaAdapter;
using Microsoft.Data.Sqlite;
using Util;
using Util.Email;
using Xunit;

namespace ReplicationEngine.Tests;

/// <summary>
/// The steps Program.Main takes behind the licence check, each run through the Program step Main
/// calls for it, on SQLite files the test makes. Main's switches are hidden strings; the tests pass
/// their placeholders ("#" + id), as the parser compares them.
/// </summary>
[Collection("Program")]
public sealed class ConsoleStepsTests : IDisposable
{
    /// <summary>
    /// Switch placeholders, passed to ParseCommandLine as they stand.
    /// </summary>
    private const string SourceSwitch = "#-1948809745";
    private const string TargetSwitch = "#-1948809835";
    private const string LogSavingSwitch = "#-1948810128";

    /// <summary>
    /// xUnit builds a new instance per test, so each test gets its own temporary folder and
    /// database files.
    /// </summary>
    private readonly string _dir = Directory.CreateTempSubdirectory("h4c_").FullName;
    private readonly string _source;
    private readonly string _target;

    public ConsoleStepsTests()
    {
        // Table a gets two rows; b and c stay empty and are there to be listed or selected.
        _source = MakeDatabase("src.db", "create table a (id integer primary key, name text); create table b (id integer primary key); create table c (id integer primary key); insert into a (name) values ('x'), ('y');");
        _target = MakeDatabase("tgt.db", "create table a (id integer primary key, name text);");
        // Fresh arguments and no project, so state left by another test cannot leak into this one.
        Program._arguments = new ProjectOverrideSettings();
        Program._project = null;
    }

    public void Dispose()
    {
        SqliteConnection.ClearAllPools();
        // Deletion failing with an IOException leaves the folder behind rather than failing the
        // test.
        try { Directory.Delete(_dir, true); } catch (IOException) { /* a file still being written; the temp folder is left */ }
    }

    private string MakeDatabase(string name, string sql)
    {
        var file = Path.Combine(_dir, name);
        using var conn = new SqliteConnection($"Data Source={file}");
        conn.Open();
        using var cmd = new SqliteCommand(sql, conn);
        cmd.ExecuteNonQuery();
        return file;
    }

    private static IDatabase Sqlite(string file) => Creator.NewDatabase(new ConnInfo(EngineType.SQLite) { Database = file });

    private ReplicationProject3 NewProject(params string[] tables)
    {
        var project = new ReplicationProject3();
        project.SetOptions(new ReplicationSettings(ReplicationProjectType.Conversion));
        project.AddSourceAndTarget(Sqlite(_source), Sqlite(_target));
        // Table names are matched case-insensitively when added to the project.
        project.AddQualifiedNames(tables.Select(t => new QualifiedName(t, false)).ToArray(), true, IdentifierComparisonMode.AlwaysInsensitive);
        return project;
    }

    [Theory]
    [InlineData("p", SourceSwitch, "sqlite")]
    [InlineData("p", SourceSwitch, "a=1;a=2")]
    [InlineData("p", SourceSwitch, "a=1;")]
    [InlineData("p", "q")]
    [InlineData("p", LogSavingSwitch)]
    public void MalformedCommandLines_AreRefused(params string[] args)
    {
        // Refused cases are a source value without key=value pairs, a repeated key, a trailing
        // semicolon, an extra positional argument, and the log-saving switch with no value.
        Assert.True(new ProjectOverrideSettings().ParseCommandLine(args).Failed);
    }

    [Fact]
    public void ColdStart_WithoutATargetKey_IsRefused()
    {
        // Parsing succeeds with only a source, but loading a project file that does not exist with
        // no target must fail and leave _project null.
        Assert.True(Program._arguments.ParseCommandLine([Path.Combine(_dir, "new.project"), SourceSwitch, $"{Names.db}=sqlite;database={_source}"]).Ok);

        Assert.False(Program.LoadProject());
        Assert.Null(Program._project);
    }

    [Fact]
    public void NewProject_HasTheSourceTablesReadWhenItsDatabasesAreAdded()
    {
        // No table names are given, yet all three source tables are present, so they were read
        // when the databases were added.
        Assert.Equal(["a", "b", "c"], NewProject().GetFirstDatabase().Tables.Select(t => t.Name.Name).Order());
    }

    [Fact]
    public void AddedSourceConnection_HasItsTablesReadWhenTheCallReturns()
    {
        var project = new ReplicationProject3();
        project.SetOptions(new ReplicationSettings(ReplicationProjectType.Conversion));

        // Only a source connection is added; its tables must be readable once AddConnection
        // returns.
        project.AddConnection(new ConnInfo(EngineType.SQLite) { Database = _source });

        Assert.Equal(["a", "b", "c"], project.GetFirstDatabase().Tables.Select(t => t.Name.Name).Order());
    }

    [Fact]
    public void SavedWithAnAction_TheProjectFileOpensAgain()
    {
        var file = Path.Combine(_dir, "saved.project");
        NewProject("a", "b").SaveProjectFile(file);

        // Only the file path is passed, so type, databases and tables must all come from the saved
        // file.
        Assert.True(Program._arguments.ParseCommandLine([file]).Ok);
        Assert.True(Program.LoadProject());

        var project = Program._project;
        Assert.Equal(ReplicationProjectType.Conversion, project.GetProjectType());
        Assert.Equal(_source, project.GetFirstDatabase().Info.Database);
        Assert.Equal(_target, project.GetTargetDatabase().Info.Database);
        Assert.Equal(["a", "b"], project.GetTables().Select(t => t.GetSourceName().Name).OrderBy(n => n));
    }

    [Fact]
    public void TableSelection_EnablesTheNamedTablesAndAddsNewOnes()
    {
        Program._project = NewProject("a");
        var source = Sqlite(_source);
        source.Connect();
        source.FetchTables(false);
        // The table name is taken from the source, lowercased, to pass it as the --tables value.
        var b = source.FindTable("b").Name.Lowercased().ToString();
        source.Disconnect();
        Assert.True(Program._arguments.ParseCommandLine([Path.Combine(_dir, "saved.project"), "--tables", b]).Ok);

        // Only b is named, so a is deselected and b is added and selected, while c, never named,
        // stays out of the project.
        Program.OverrideTablesCallback();

        var selected = Program._project.GetTables().Where(t => t.IsSelected()).Select(t => t.GetSourceName().Name);
        Assert.Equal(["b"], selected);
        Assert.Null(Program._project.FindTable(new QualifiedName("c", false)));
    }

    [Fact]
    public void LogFileOverrides_SetTheProjectsLogPaths()
    {
        var project = NewProject("a");
        var errors = Path.Combine(_dir, "errors.log");
        var warnings = Path.Combine(_dir, "warnings.log");
        Assert.True(Program._arguments.ParseCommandLine([Path.Combine(_dir, "saved.project"), "--errorlog", errors, "--warnlog", warnings, LogSavingSwitch, "Overwrite"]).Ok);

        // The error log path must end up in GetStagingTable and the warning log path in
        // GetArchiveSuffix, with GetArchiveName left null.
        Program.OverrideProject(project);

        Assert.Equal(errors, project.GetOptions().GetStagingTable());
        Assert.Equal(warnings, project.GetOptions().GetArchiveSuffix());
        Assert.Null(project.GetOptions().GetArchiveName());
    }

    [Fact]
    public async Task Summary_IsMailedToTheSmtpServer()
    {
        // Port 0 lets the system pick a free loopback port, which the settings below read back.
        using var server = new TcpListener(IPAddress.Loopback, 0);
        server.Start();
        // Accepting starts before SendEmail so the client's connection is taken as it arrives.
        var received = AcceptOneMailAsync(server);

        var settings = new ReplicationSettings(ReplicationProjectType.Conversion);
        settings.SetMailerBehavior(MailerBehavior.Always);
        // ReplicationSettings hands its mail values to MailerSettings by position:
        // host → To, from address → From, user → Server, port → Port.
        settings.SetMailerHost("ops@example.test");
        settings.SetMailerFromAddress("replication@example.test");
        settings.SetMailerUser("127.0.0.1");
        settings.SetMailerPort(((IPEndPoint)server.LocalEndpoint).Port);
        Program._project = NewProject("a");
        Program._project.SetOptions(settings);

        Program.SendEmail("3 tables replicated");

        // WaitAsync throws a TimeoutException if no full dialogue arrives within 30 seconds.
        var mail = await received.WaitAsync(TimeSpan.FromSeconds(30));
        // The recipient set through SetMailerHost must appear in the RCPT command, and the summary
        // text in the message body.
        Assert.Contains("RCPT TO:<ops@example.test>", mail);
        Assert.Contains("3 tables replicated", mail);
    }

    /// <summary>A loopback SMTP server that takes one message and returns the whole dialogue.</summary>
    private static async Task<string> AcceptOneMailAsync(TcpListener server)
    {
        using var client = await server.AcceptTcpClientAsync();
        using var stream = client.GetStream();
        using var reader = new StreamReader(stream, Encoding.ASCII);
        using var writer = new StreamWriter(stream, Encoding.ASCII) { NewLine = "\r\n", AutoFlush = true };
        var log = new StringBuilder();
        // The server speaks first with a 220 greeting, which an SMTP client waits for before EHLO.
        await writer.WriteLineAsync("220 localhost ESMTP");
        var inData = false;
        // Every line the client sends, body included, goes into the log until the client closes
        // the stream or sends QUIT.
        while (await reader.ReadLineAsync() is { } line)
        {
            log.AppendLine(line);
            if (inData)
            {
                // Inside DATA, body lines get no reply until the lone "." ends the message, which
                // is acknowledged with 250.
                if (line != ".") continue;
                inData = false;
                await writer.WriteLineAsync("250 OK");
            }
            else if (line.StartsWith("EHLO", StringComparison.OrdinalIgnoreCase))
                await writer.WriteLineAsync("250 localhost");
            else if (line.StartsWith("DATA", StringComparison.OrdinalIgnoreCase))
            {
                inData = true;
                await writer.WriteLineAsync("354 go ahead");
            }
            else if (line.StartsWith("QUIT", StringComparison.OrdinalIgnoreCase))
            {
                await writer.WriteLineAsync("221 bye");
                break;
            }
            else
                await writer.WriteLineAsync("250 OK");
        }
        return log.ToString();
    }
}
