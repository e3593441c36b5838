/*
 * Access server wrapper: shows the database file name and writes date literals between # signs, as
 * month/day/year.
 */
using System.Globalization;
using System.IO;
using Meta;
using Meta.Engines;

namespace MetaAdapter.Dbs.Access
{
    public class AccessServer : Server
    {
        public AccessServer(ConnInfo info) : base(new AccessEngine()) => Connection = new AccessConn(info);

        /// <summary>
        /// A null ConnectionInfo gives a null Caption, and Path.GetFileName then returns null.
        /// </summary>
        public override string Name => Path.GetFileName(Connection.ConnectionInfo?.Caption);
        protected override string SqlFormatDateTime(object data) => string.Format(CultureInfo.InvariantCulture, "#{0:MM/dd/yyyy HH:mm:ss}#", data);
        protected override string SqlFormatDate(object data) => string.Format(CultureInfo.InvariantCulture, "#{0:MM/dd/yyyy}#", data);
    }
}
