/*
 * Extends the replication review for comparison runs: a rebuild also recomputes data differences,
 * and replicating unloads the shown data before the overview applies the compared changes.
 */
using Caliburn.Micro;
using System;

namespace FullConvert.ViewModels.Comparison
{
    public class ComparisonReviewViewModel : BaseReplicationReviewViewModel
    {
        public ComparisonReviewViewModel(ApplicationViewModel main) 
            : base(main)
        {
        }

        public override void Rebuild(ReplicationProject projectIn, double elapsedSeconds, int maxWorkerCount, bool canceled, bool hasFatalError, ObjectItemsViewModel[] errors, ObjectItemsViewModel[] warnings)
        {
            base.Rebuild(projectIn, elapsedSeconds, maxWorkerCount, canceled, hasFatalError, errors, warnings);

            // Called after the base rebuild, so it sees the state that call sets.
            RebuildDataDiff();
        }

        public void RunReplicate()
        {
            UnloadData();

            _main.Overview.ApplyComparedDataChanges();
        }
    }
}
