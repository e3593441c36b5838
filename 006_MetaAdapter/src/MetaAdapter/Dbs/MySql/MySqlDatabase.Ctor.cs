/*
 * The constructor that MySqlDatabase.Creator, GetDatabase and MariaDbDatabase call:
 * the database named in the settings, on the given server or else a new MySqlServer.
 */
using Meta;

namespace MetaAdapter.Dbs.MySql;

public partial class MySqlDatabase
{
    public MySqlDatabase(ConnInfo info, MySqlServer? server) : base(server ?? new MySqlServer(info), info.Database)
    {
        Info = info;
    }
}
