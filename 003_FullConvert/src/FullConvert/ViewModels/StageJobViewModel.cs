/*
 * Holds the on-screen state of one work item in a run and refreshes it from status snapshots. The
 * constructor fixes the item's identity (id, type, title, source table, partition) and sets up
 * reactive subscriptions that derive ShouldDisplayProgress, IsSubItem, HasDescription and
 * HasRecordCount from other properties. Callers push updates through one of the two Rebuild
 * overloads, which copy a snapshot into change-notifying properties and split each count or rate
 * into a scaled value and a unit string. Every setter returns early when the new value equals the
 * old one, so a repeated snapshot with unchanged numbers raises no change events.
 */
using System;
using System.Reactive.Linq;
using Meta;
using ReactiveUI;
using ReplicationEngine.WorkItems;
using Util;
using Util.Extensions;
using Helper = Util.Helper;

namespace FullConvert.ViewModels
{
    /// <summary>
    /// The constructor's WhenAnyValue subscriptions react to the notifications these setters raise,
    /// so a setter that assigns its field without calling NotifyPropertyChanged would leave the
    /// derived flags stale.
    /// </summary>
    public class StageJobViewModel : ViewModelBase
    {
        /// <summary>
        /// Backing field for ShouldDisplayProgress, written by the WorkItemType subscription in the
        /// constructor.
        /// </summary>
        private bool shouldDisplayProgress;

        public StageJobViewModel(
            int workItemId,
            WorkItemType workItemType,
            string title,
            QualifiedName sourceTableName,
            int partition)
        {
            // The identity values are assigned before any subscription exists, so the first
            // WorkItemType emission already sees the real type; Partition goes through its setter
            // and notifies, but nothing is subscribed yet.
            WorkItemId = workItemId;
            WorkItemType = workItemType;
            Title = title;
            SourceTableName = sourceTableName;
            Partition = partition;

            // This subscription has no Skip, because WhenAnyValue emits the current value on
            // subscribe and WorkItemType is get-only, so that single emission fixes the flag for
            // the object's lifetime, e.g. CompareData gives true and ImportData gives false.
            this.WhenAnyValue(x => x.WorkItemType).Subscribe(x => ShouldDisplayProgress =
                x
                    is WorkItemType.LoadTableData
                    or WorkItemType.StreamDataIntoRemoteStorage
                    or WorkItemType.CompareData
                    or WorkItemType.SynchronizeData);

            // Skip(1) drops the initial emission of Chunk, which is still 0 here, so IsSubItem
            // stays false until a Rebuild changes Chunk; after that a slice of 2 gives true and a
            // return to 0 gives false.
            this.WhenAnyValue(x => x.Chunk)
                .Skip(1)
                .Subscribe(x => IsSubItem = x > 0);

            // The initial Description is skipped the same way, so HasDescription stays false until
            // Description is first changed and is then recomputed with HasContent on every change.
            this.WhenAnyValue(x => x.Description)
                .Skip(1)
                .Subscribe(x => HasDescription = x.HasContent());

            // RecordsTotal holds the scaled value written by either Rebuild, so HasRecordCount
            // follows whether that scaled total is above zero.
            this.WhenAnyValue(x => x.RecordsTotal)
                .Skip(1)
                .Subscribe(x => HasRecordCount = x > 0);
        }

        public int WorkItemId { get; }
        public WorkItemType WorkItemType { get; }
        public string Title { get; }
        public QualifiedName SourceTableName { get; }

        /// <summary>
        /// True only for LoadTableData, StreamDataIntoRemoteStorage, CompareData and
        /// SynchronizeData; neither Rebuild overload changes it.
        /// </summary>
        public bool ShouldDisplayProgress
        {
            get => shouldDisplayProgress;
            set
            {
                if (shouldDisplayProgress == value)
                {
                    return;
                }

                shouldDisplayProgress = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.ShouldDisplayProgress);
            }
        }

        /// <summary>
        /// Computed on every read from the fixed WorkItemType: ImportData gives 0 and every other
        /// type gives 1.
        /// </summary>
        public int Priority => WorkItemType == WorkItemType.ImportData ? 0 : 1;

        private bool isSubItem;

        public bool IsSubItem
        {
            get => isSubItem;
            set
            {
                if(isSubItem == value)
                {
                    return;
                }

                isSubItem = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.IsSubItem);
            }
        }

        private string description;

        public string Description
        {
            get => description;
            set
            {
                // Ordinal, case-sensitive comparison; two nulls compare equal, so assigning null
                // again raises nothing.
                if(string.Equals(description, value, StringComparison.Ordinal))
                {
                    return;
                }

                description = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Description);
            }
        }

        private bool hasDescription;

        public bool HasDescription
        {
            get => hasDescription;
            set
            {
                if(hasDescription == value)
                {
                    return;
                }

                hasDescription = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.HasDescription);
            }
        }
        /// <summary>
        /// Only the TransferStatus overload of Rebuild writes this flag; the TableStats overload
        /// leaves its last value.
        /// </summary>
        private bool isSlowMode;

        public bool IsSlowMode
        {
            get => isSlowMode;
            set
            {
                if (isSlowMode == value)
                {
                    return;
                }

                isSlowMode = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.IsSlowMode);
            }
        }

        private string loadMode;

        public string LoadMode
        {
            get => loadMode;
            set
            {
                if (string.Equals(loadMode, value, StringComparison.Ordinal))
                {
                    return;
                }

                loadMode = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.LoadMode);
            }
        }

        /// <summary>
        /// Partition is seeded by the constructor; neither Rebuild overload writes Partition or
        /// Partitions.
        /// </summary>
        private int partitions;

        public int Partitions
        {
            get => partitions;
            set
            {
                if (partitions == value)
                {
                    return;
                }

                partitions = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Partitions);
            }
        }

        private int partition;

        public int Partition
        {
            get => partition;
            set
            {
                if (partition == value)
                {
                    return;
                }

                partition = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Partition);
            }
        }

        /// <summary>
        /// Chunks and Chunk mirror Slices and Slice of a TransferStatus and are written only by
        /// that overload; a change to Chunk also drives IsSubItem.
        /// </summary>
        private int chunks;

        public int Chunks
        {
            get => chunks;
            set
            {
                if (chunks == value)
                {
                    return;
                }

                chunks = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Chunks);
            }
        }

        private int chunk;

        public int Chunk
        {
            get => chunk;
            set
            {
                if(chunk == value)
                {
                    return;
                }

                chunk = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Chunk);
            }
        }

        /// <summary>
        /// Both Rebuild overloads copy the snapshot's Percentage here unchanged, with no clamping.
        /// </summary>
        private int percentage;

        public int Percentage
        {
            get => percentage;
            set
            {
                if(percentage == value)
                {
                    return;
                }

                percentage = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.Percentage);
            }
        }

        private bool hasRecordCount;

        public bool HasRecordCount
        {
            get => hasRecordCount;
            set
            {
                if(hasRecordCount == value)
                {
                    return;
                }

                hasRecordCount = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.HasRecordCount);
            }
        }

        /// <summary>
        /// Each count or rate below is a scaled number paired with a unit string, and both halves
        /// are set together by Rebuild; because they are compared separately, a change that keeps
        /// the scaled number but switches the unit notifies only the unit property.
        /// </summary>
        private double recordsTotal;

        public double RecordsTotal
        {
            get => recordsTotal;
            set
            {
                if(recordsTotal == value)
                {
                    return;
                }

                recordsTotal = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.RecordsTotal);
            }
        }

        private string recordsTotalUnit;

        public string RecordsTotalUnit
        {
            get => recordsTotalUnit;
            set
            {
                if(string.Equals(recordsTotalUnit, value, StringComparison.Ordinal))
                {
                    return;
                }

                recordsTotalUnit = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.RecordsTotalUnit);
            }
        }

        private double recordsProcessed;

        public double RecordsProcessed
        {
            get => recordsProcessed;
            set
            {
                if(recordsProcessed == value)
                {
                    return;
                }

                recordsProcessed = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.RecordsProcessed);
            }
        }

        private string recordsProcessedUnit;

        public string RecordsProcessedUnit
        {
            get => recordsProcessedUnit;
            set
            {
                if(string.Equals(recordsProcessedUnit, value, StringComparison.Ordinal))
                {
                    return;
                }

                recordsProcessedUnit = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.RecordsProcessedUnit);
            }
        }

        private double recordsThroughput;

        public double RecordsThroughput
        {
            get => recordsThroughput;
            set
            {
                if(recordsThroughput == value)
                {
                    return;
                }

                recordsThroughput = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.RecordsThroughput);
            }
        }

        private string recordsThroughputUnit;

        public string RecordsThroughputUnit
        {
            get => recordsThroughputUnit;
            set
            {
                if(string.Equals(recordsThroughputUnit, value, StringComparison.Ordinal))
                {
                    return;
                }

                recordsThroughputUnit = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.RecordsThroughputUnit);
            }
        }

        private double bytesTotal;

        public double BytesTotal
        {
            get => bytesTotal;
            set
            {
                if(bytesTotal == value)
                {
                    return;
                }

                bytesTotal = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.BytesTotal);
            }
        }

        private string bytesTotalUnit;

        public string BytesTotalUnit
        {
            get => bytesTotalUnit;
            set
            {
                if(string.Equals(bytesTotalUnit, value, StringComparison.Ordinal))
                {
                    return;
                }

                bytesTotalUnit = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.BytesTotalUnit);
            }
        }

        /// <summary>
        /// Only the TransferStatus overload writes BytesRead; after a TableStats rebuild it keeps
        /// whatever the last transfer snapshot left.
        /// </summary>
        private double bytesRead;

        public double BytesRead
        {
            get => bytesRead;
            set
            {
                if(bytesRead == value)
                {
                    return;
                }

                bytesRead = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.BytesRead);
            }
        }

        private string bytesReadUnit;

        public string BytesReadUnit
        {
            get => bytesReadUnit;
            set
            {
                if(string.Equals(bytesReadUnit, value, StringComparison.Ordinal))
                {
                    return;
                }

                bytesReadUnit = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.BytesReadUnit);
            }
        }

        /// <summary>
        /// The bytes rate is scaled by ByteUnitSize rather than SizeToSizeUnitExpanded, so its unit
        /// comes from a different helper than every other value pair here.
        /// </summary>
        private double bytesThroughput;

        public double BytesThroughput
        {
            get => bytesThroughput;
            set
            {
                if(bytesThroughput == value)
                {
                    return;
                }

                bytesThroughput = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.BytesThroughput);
            }
        }

        private string bytesThroughputUnit;

        public string BytesThroughputUnit
        {
            get => bytesThroughputUnit;
            set
            {
                if(string.Equals(bytesThroughputUnit, value, StringComparison.Ordinal))
                {
                    return;
                }

                bytesThroughputUnit = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.BytesThroughputUnit);
            }
        }

        /// <summary>
        /// Starts as a new instance, so CopyStatus is never null before the first Rebuild.
        /// </summary>
        private TransferStatus copyStatus = new();

        public TransferStatus CopyStatus
        {
            get => copyStatus;
            set
            {
                // The static object.Equals is true for the same reference, for two nulls, or when
                // copyStatus.Equals(value) says so; on a match the old instance is kept and
                // nothing is raised.
                if(Equals(copyStatus, value))
                {
                    return;
                }

                copyStatus = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.CopyStatus);
            }
        }

        public void Rebuild(TransferStatus status)
        {
            // CopyStatus is assigned first and every later line reads CopyStatus, not status; when
            // the equality check keeps the old instance, the values come from that instance, which
            // compared equal to the new one.
            CopyStatus = status;
            IsSlowMode = CopyStatus.IsSlowMode;
            Chunks = CopyStatus.Slices;
            Chunk = CopyStatus.Slice;
            // Each pair below is set by tuple deconstruction, value then unit, through its own
            // setter; record counts and the records rate use SizeToSizeUnitExpanded with 15, rates
            // add the "/s" suffix, and the setter for RecordsTotal is what triggers the
            // HasRecordCount subscription, just as the Chunk line above triggers IsSubItem.
            Percentage = CopyStatus.Percentage;

            (RecordsTotal, RecordsTotalUnit) = Helper.SizeToSizeUnitExpanded(CopyStatus.RecordsTotal, 15);
            (RecordsProcessed, RecordsProcessedUnit) = Helper.SizeToSizeUnitExpanded(CopyStatus.RecordsProcessed, 15);
            (RecordsThroughput, RecordsThroughputUnit) = Helper.SizeToSizeUnitExpanded(CopyStatus.RecordsPerSecond, "/s", 15);

            (BytesTotal, BytesTotalUnit) = Helper.SizeToSizeUnitExpanded(CopyStatus.BytesTotal, 15);
            (BytesRead, BytesReadUnit) = Helper.SizeToSizeUnitExpanded(CopyStatus.BytesProcessed, 15);
            (BytesThroughput, BytesThroughputUnit) = Helper.ByteUnitSize(CopyStatus.BytesReadPerSecond, suffix: "/s");
        }

        /// <summary>
        /// Holds the latest comparison snapshot; it has no initializer and stays null until the
        /// first Rebuild with TableStats.
        /// </summary>
        private TableStats dataDiffStats;

        public TableStats DataDiffStats
        {
            get => dataDiffStats;
            set
            {
                if (Equals(dataDiffStats, value))
                {
                    return;
                }

                dataDiffStats = value;
                NotifyPropertyChanged(PropertyChangedArgsCache.DataDiffStats);
            }
        }

        /// <summary>
        /// Reads straight from the argument, unlike the transfer overload, and leaves IsSlowMode,
        /// Chunks, Chunk, BytesRead and CopyStatus at their previous values; a null stats is first
        /// stored in DataDiffStats and then throws a NullReferenceException when stats.Percentage
        /// is read.
        /// </summary>
        public void Rebuild(TableStats stats)
        {
            DataDiffStats = stats;
            Percentage = stats.Percentage;

            (RecordsTotal, RecordsTotalUnit) = Helper.SizeToSizeUnitExpanded(stats.RecordsTotal, 15);
            (RecordsProcessed, RecordsProcessedUnit) = Helper.SizeToSizeUnitExpanded(stats.RecordsProcessed, 15);
            (RecordsThroughput, RecordsThroughputUnit) = Helper.SizeToSizeUnitExpanded(stats.RecordsPerSecond, "/s", 15);

            (BytesTotal, BytesTotalUnit) = Helper.SizeToSizeUnitExpanded(stats.BytesTotal, 15);
            (BytesThroughput, BytesThroughputUnit) = Helper.ByteUnitSize(stats.BytesReadPerSecond, suffix: "/s");
        }
    }
}
