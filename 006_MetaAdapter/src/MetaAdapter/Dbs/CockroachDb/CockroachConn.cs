/*
 * CockroachDB connection that reuses the Postgres connection unchanged.
 */
using Meta;
using Meta.Interfaces;
using MetaAdapter.Dbs.Postgres;

namespace MetaAdapter.Dbs.CockroachDb
{
    public class CockroachConn : PostgresConn
    {
        public CockroachConn(ConnInfo info) : base(info) { }
    }
}
