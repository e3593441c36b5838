/*
 * Fills in the summary of a finished replication run. After the base rebuild, it reads the run's
 * report from the project and publishes the total write time and the added, changed and deleted
 * record counts, then starts the data difference rebuild.
 */
using System;
using Util;
using Util.Extensions;

namespace FullConvert.ViewModels.Replication
{
    public class ReplicationReviewViewModel : BaseReplicationReviewViewModel
    {
        public ReplicationReviewViewModel(ApplicationViewModel main) : base(main)
        {
        }

        /// <summary>
        /// Shown until the first Rebuild replaces it.
        /// </summary>
        private string totalReplicationTime = "TIME";
        public string TotalReplicationTime
        {
            get => totalReplicationTime;
            set
            {
                if (string.Equals(totalReplicationTime, value, StringComparison.Ordinal))
                {
                    return;
                }

                totalReplicationTime = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.TotalReplicationTime);
            }
        }

        public override void Rebuild(ReplicationProject projectIn, double elapsedSeconds, int maxWorkerCount, bool canceled, bool hasFatalError, ObjectItemsViewModel[] errors, ObjectItemsViewModel[] warnings)
        {
            base.Rebuild(projectIn, elapsedSeconds, maxWorkerCount, canceled, hasFatalError, errors, warnings);

            ReplicationReport chage = _project.GetAuxiliaryState();

            TotalReplicationTime = chage.GetWriteTime().Humanize(true);

            // Trial runs get text prefixes instead of numeric amounts; both branches read the same
            // three counts from the report.
            if (IsTrial)
            {
                base.TrialAddedPrefix = FormatRecordCount(chage.GetWriteAddedRecords());
                base.TrialChangedPrefix = FormatRecordCount(chage.GetWriteChangedRecords());
                base.TrialDeletedPrefix = FormatRecordCount(chage.GetWriteDeletedRecords());
            }
            else
            {
                base.AddedRecordsAmount = chage.GetWriteAddedRecords();
                base.ChangedRecordsAmount = chage.GetWriteChangedRecords();
                base.DeletedRecordsAmount = chage.GetWriteDeletedRecords();
            }

            RebuildDataDiff();
        }

        /// <summary>
        /// Returns null for zero or negative counts; a count of 42 gives "42 rows".
        /// </summary>
        internal static string FormatRecordCount(long recordProcessed)
        {
            if (recordProcessed <= 0)
            {
                return null;
            }

            return $"{recordProcessed}" + " rows";
        }
    }
}
