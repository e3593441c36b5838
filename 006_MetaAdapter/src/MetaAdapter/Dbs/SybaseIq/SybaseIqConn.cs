/*
 * Connection for SybaseIq databases that reuses SybaseAsaConn unchanged.
 */
using Meta;
using MetaAdapter.Dbs.SybaseAsa;

namespace MetaAdapter.Dbs.SybaseIq
{
    public class SybaseIqConn : SybaseAsaConn
    {
        public SybaseIqConn(ConnInfo info) : base(info)
        {
        }
    }
}
