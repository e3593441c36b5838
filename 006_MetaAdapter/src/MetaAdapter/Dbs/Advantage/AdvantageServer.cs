/*
 * Advantage server wrapper: shows the file name from the connection caption and writes #-delimited
 * month/day/year date literals.
 */
using Meta;
using Meta.Engines;
using System.IO;

namespace MetaAdapter.Dbs.Advantage
{
    public class AdvantageServer : Server
    {
        public AdvantageServer(ConnInfo info) : base(new AdvantageEngine()) => Connection = new AdvantageConn(info);
        /// <summary>
        /// Only the file part of Caption is shown, without its folders.
        /// </summary>
        public override string Name => Path.GetFileName(Connection.ConnectionInfo.Caption);
        protected override string SqlFormatDateTime(object data) => $"#{data:MM'/'dd'/'yyyy HH':'mm':'ss}#";
        protected override string SqlFormatDate(object data) => $"#{data:MM'/'dd'/'yyyy}#";
    }
}
