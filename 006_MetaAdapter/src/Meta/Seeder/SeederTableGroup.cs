/*
 * Wraps a ConcurrentBag of SeederTable objects, so several threads can add tables to one group
 * without extra locking.
 */
using System.Collections.Concurrent;

namespace Meta.Seeder
{
    public class SeederTableGroup
    {
        private ConcurrentBag<SeederTable> _tables;
        public SeederTableGroup(ConcurrentBag<SeederTable> tables)
        {
            this._tables = tables;
        }
        public ConcurrentBag<SeederTable> Tables
        {
            get => _tables;
            set => _tables = value;
        }
    }
}
