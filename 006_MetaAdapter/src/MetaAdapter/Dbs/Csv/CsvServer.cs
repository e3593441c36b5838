/*
 * CSV server wrapper: shows the file name from the connection caption and writes #-delimited
 * month/day/year date literals.
 */
using Meta.Engines;
using Meta;
using System.Globalization;
using System.IO;
using MetaAdapter.Dbs.Access;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.Csv
{
    public partial class CsvServer : Server
    {
        /// <summary>
        /// Every read returns _connectionLazy.Value, so all callers share one connection object.
        /// </summary>
        public override Conn Connection => _connectionLazy.Value;
        public override string Name => Path.GetFileName(Connection.ConnectionInfo.Caption);
        protected override string SqlFormatDateTime(object data) => string.Format(CultureInfo.InvariantCulture, "#{0:MM/dd/yyyy HH:mm:ss}#", data);
        protected override string SqlFormatDate(object data) => string.Format(CultureInfo.InvariantCulture, "#{0:MM/dd/yyyy}#", data);

    }
}
