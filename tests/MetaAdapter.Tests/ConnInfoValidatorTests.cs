/*
 * Checks ConnInfoValidator on MariaDB source settings with and without a database name. It also
 * checks that a PostgreSQL connection refused for a wrong password reports the server's error code
 * in its message.
 */
using Meta;
using Meta.Interfaces;
using Meta.Validators.DbConnInfo;
using Xunit;

namespace MetaAdapter.Tests;

public class ConnInfoValidatorTests
{
    [Fact]
    public void Reports_a_missing_field()
    {
        // These are the same settings as in the next test, without Database.
        var info = new ConnInfo(EngineType.MariaDB) { Server = "127.0.0.1", Port = 3306, Username = "fc", Password = "fc" };

        var result = new ConnInfoValidator(ConnectionSide.Source).Validate(info);

        Assert.False(result.IsValid);
        // The error must be tied to the Database property by name.
        Assert.Contains(result.Errors, e => e.PropertyName == nameof(ConnInfo.Database));
    }

    [Fact]
    public void Accepts_complete_settings()
    {
        var info = new ConnInfo(EngineType.MariaDB) { Server = "127.0.0.1", Port = 3306, Username = "fc", Password = "fc", Database = "fc_test" };

        Assert.True(new ConnInfoValidator(ConnectionSide.Source).Validate(info).IsValid);
    }

    [Fact]
    public async Task A_refused_connection_reports_the_servers_refusal()
    {
        // the logger's report of the exception threw on NpgsqlException ("same key: BatchCommand")
        var info = new ConnInfo(EngineType.Postgres) { Server = "127.0.0.1", Port = 5432, Username = "postgres", Password = "wrong", Database = "fc_test" };
        info.FillDbConnInfos();

        // The cast requires the PostgreSQL adapter to implement IConnValidation.
        var result = await ((IConnValidation)Creator.NewDatabase(info)).ValidateConnection(ConnectionSide.Source);

        // 28P01 is PostgreSQL's SQLSTATE for failed password authentication, so its presence shows
        // that the server's refusal reached the message.
        Assert.Contains("28P01", result.Message);
    }
}
