/*
 * Runs conversions into the local MariaDB database fc_test and checks the results with plain
 * queries, several of them on information_schema. The first test builds a SQLite file with a
 * parent table and a child table linked by a foreign key. The other tests each create one
 * PostgreSQL table and convert it through ConvertFromPostgreSqlAsync. Table names carry part of a
 * new Guid, so concurrent runs don't collide, and each test drops its server tables in a finally
 * block. MariaScalar opens its own connection for each query.
 */
extern alias engine004;

using engine004::ReplicationEngine;
using Meta;
using MetaAdapter;
using Microsoft.Data.Sqlite;
using MySqlConnector;
using Xunit;
using Xunit.Abstractions;

/// <summary>
/// A conversion into MariaDB as the program runs it (metadata fetch, then ReplicationOperation.Conversion):
/// the SQLite tables land in the MariaDB target's database with their rows, and the foreign key
/// is created there; a PostgreSQL serial key table arrives with its key and its auto-increment.
/// </summary>
public class MariaDbConversionTests(ITestOutputHelper output)
{
    /// <summary>
    /// Names the same server, user and database as the ConnInfo that MariaDb() builds, so the
    /// queries read what the conversion wrote.
    /// </summary>
    private const string MariaServer = "Server=127.0.0.1;Port=3306;User ID=fc;Password=fc;Database=fc_test";

    [Fact]
    public async Task ConversionIntoMariaDbCreatesTheTablesWithTheirRowsAndForeignKey()
    {
        // Both table names share these 8 hex digits, which marks them as one pair.
        string id = Guid.NewGuid().ToString("N")[..8];
        string parents = $"fc3m_par_{id}", children = $"fc3m_chi_{id}";
        string dir = Directory.CreateTempSubdirectory("fc-convm-").FullName;
        string sourceFile = Path.Combine(dir, "source.db");
        // The using block closes the connection before the conversion opens the file.
        using (var conn = new SqliteConnection($"Data Source={sourceFile}"))
        {
            conn.Open();
            using var cmd = conn.CreateCommand();
            cmd.CommandText = $"CREATE TABLE {parents} (id INTEGER PRIMARY KEY, name VARCHAR(20) NOT NULL);" +
                              $"CREATE TABLE {children} (id INTEGER PRIMARY KEY, parent_id INTEGER REFERENCES {parents}(id), note VARCHAR(20));" +
                              $"INSERT INTO {parents} VALUES (1, 'a'), (2, 'b'); INSERT INTO {children} VALUES (10, 1, 'x'), (11, 2, 'y'), (12, 2, NULL);";
            cmd.ExecuteNonQuery();
        }
        // Microsoft.Data.Sqlite pools connections; clearing the pools releases this test's handle
        // on the file.
        SqliteConnection.ClearAllPools();

        var project = new ReplicationProject3();
        project.SetProjectUuid(Guid.NewGuid());
        // the wizard's worker count with parallel workers on
        project.GetProjectSettings().SetRowLimit(2);
        await project.AddDatabaseAsync(string.Empty, Creator.NewDatabase(new ConnInfo { Type = EngineType.SQLite, Database = sourceFile }));
        try
        {
            project.AssignPrimaryDatabase(MariaDb());
            // The predicate accepts every table, because the foreign key needs both the parent and
            // the child on the target.
            await ConversionTests.FetchAndConvertAsync(project, table => true, output);
            Assert.Equal(2L, Convert.ToInt64(MariaScalar($"select count(*) from {parents}")));
            Assert.Equal(3L, Convert.ToInt64(MariaScalar($"select count(*) from {children}")));
            // Exactly one constraint in fc_test must lead from the child table to the parent
            // table.
            Assert.Equal(1L, Convert.ToInt64(MariaScalar(
                $"select count(*) from information_schema.referential_constraints where constraint_schema = 'fc_test' and table_name = '{children}' and referenced_table_name = '{parents}'")));
        }
        finally
        {
            // The child table, which holds the foreign key, is named first.
            MariaScalar($"drop table if exists {children}, {parents}");
        }
    }

    [Fact]
    public async Task ASerialKeyTableFromPostgreSqlArrivesWithItsKeyAndAutoIncrement()
    {
        // The prefix "fc3m_ser_" has 9 characters, so the slice to 18 keeps 9 hex digits.
        string serial = $"fc3m_ser_{Guid.NewGuid():N}"[..18];
        // The serial column takes its values from a sequence, so the two rows get ids 1 and 2.
        ConversionTests.PgScalar($"create table public.{serial} (id serial primary key, n integer); insert into public.{serial} (n) values (5), (7)");
        try
        {
            await ConvertFromPostgreSqlAsync(serial);

            Assert.Equal(2L, Convert.ToInt64(MariaScalar($"select count(*) from {serial}")));
            // information_schema.columns reports "auto_increment" in its extra column for a column
            // that generates its own values.
            Assert.Equal("auto_increment", MariaScalar(
                $"select extra from information_schema.columns where table_schema = 'fc_test' and table_name = '{serial}' and column_name = 'id'"));
            // the primary key alone: the temporary key the column was created with is gone
            Assert.Equal("PRIMARY", MariaScalar(
                $"select group_concat(distinct index_name) from information_schema.statistics where table_schema = 'fc_test' and table_name = '{serial}'"));
        }
        finally
        {
            // The table is dropped on both servers, since the test wrote to each.
            ConversionTests.PgScalar($"drop table if exists public.{serial}");
            MariaScalar($"drop table if exists {serial}");
        }
    }

    [Fact]
    public async Task ATimeFromPostgreSqlKeepsItsFractionOfASecond()
    {
        // MariaDB's version was read from the 5.5.5- prefix of its handshake, so the target's time
        // type was made without fractional seconds
        string times = $"h28d_tm_{Guid.NewGuid():N}"[..20];
        // time(3) stores milliseconds, so the value keeps .5 of a second.
        ConversionTests.PgScalar($"create table public.{times} (id integer primary key, t time(3)); insert into public.{times} values (1, '13:45:10.5')");
        try
        {
            await ConvertFromPostgreSqlAsync(times);

            // The cast prints as many fractional digits as the target column's scale: ".500" shows
            // 3 digits, while a time type without a fraction would give "13:45:10".
            Assert.Equal("13:45:10.500", MariaScalar($"select cast(t as char) from {times}"));
        }
        finally
        {
            ConversionTests.PgScalar($"drop table if exists public.{times}");
            MariaScalar($"drop table if exists {times}");
        }
    }

    /// <summary>The PostgreSQL test database's table converted into MariaDB.</summary>
    private async Task ConvertFromPostgreSqlAsync(string name)
    {
        // The PostgreSQL source goes under the empty alias with MariaDB as primary. The table is
        // matched on its bare name only, so a table of the same name in another schema would match
        // as well.
        var project = new ReplicationProject3();
        project.SetProjectUuid(Guid.NewGuid());
        var source = new ConnInfo(EngineType.Postgres) { Server = "127.0.0.1", Port = 5432, Username = "postgres", Password = "postgres", Database = "fc_test" };
        source.FillDbConnInfos();
        await project.AddDatabaseAsync(string.Empty, Creator.NewDatabase(source));
        project.AssignPrimaryDatabase(MariaDb());
        await ConversionTests.FetchAndConvertAsync(project, table => table.Name.Name == name, output);
    }

    /// <summary>
    /// A new ConnInfo is made on each call.
    /// </summary>
    private static ConnInfo MariaDb()
    {
        var target = new ConnInfo(EngineType.MariaDB) { Server = "127.0.0.1", Port = 3306, Username = "fc", Password = "fc", Database = "fc_test" };
        target.FillDbConnInfos();
        return target;
    }

    /// <summary>
    /// Returns the first column of the first row, or null when there are no rows; the connection is
    /// disposed on return.
    /// </summary>
    private static object? MariaScalar(string sql)
    {
        using var conn = new MySqlConnection(MariaServer);
        conn.Open();
        using var cmd = new MySqlCommand(sql, conn);
        return cmd.ExecuteScalar();
    }
}
