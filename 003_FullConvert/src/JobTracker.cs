/*
 * Tracks work items in three concurrent dictionaries keyed by each item's GetAttempt(), moving them from
 * pending to running on Start and from running to completed on Finish. Starting an item whose
 * IsGroupMember() is true first ensures a running IsGroupItem() item exists for its GetJobGroupId() group, and finishing the
 * last item of an idle group moves that group item to completed as well. Finish folds each item's
 * GetProgressStats() counts into base totals so RecordsProcessed and TotalBytesProcessed, which add live counts
 * from running items, keep them after the item leaves running. Reset clears everything for a new
 * run.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using ReplicationEngine.WorkItems;
using Util.Extended;
using Util.Helpers;

public sealed class JobTracker
{
	/// <summary>
	/// Only read and written through GetCurrentId and SetCurrentId; Reset sets it back to null.
	/// </summary>
	private int? currentId;

	/// <summary>
	/// Highest ActiveUncancelledCount seen at Start; Finish never lowers it and Reset leaves it
	/// unchanged.
	/// </summary>
	private int peakRunning;
	/// <summary>
	/// Sums of GetProgressStats() counts from finished items, added by AccumulateTotals and zeroed by Reset.
	/// </summary>
	private long baseRecords;
	private long baseBytes;

	/// <summary>
	/// The key selector uses GetAttempt(), so AddOrUpdate with an item whose GetAttempt() already exists replaces
	/// that entry.
	/// </summary>
	private readonly ConcurrentDictionaryEx<int, WorkItem> pending = new ConcurrentDictionaryEx<int, WorkItem>( new Func<WorkItem, int>( a => a.GetAttempt() ) );

	private readonly ConcurrentDictionaryEx<int, WorkItem> completed = new ConcurrentDictionaryEx<int, WorkItem>( new Func<WorkItem, int>( a => a.GetAttempt() ) );

	private readonly ConcurrentDictionaryEx<int, WorkItem> running = new ConcurrentDictionaryEx<int, WorkItem>( new Func<WorkItem, int>( a => a.GetAttempt() ) );

	/// <summary>
	/// startLock serializes only EnsureParentRunning; statsLock serializes only the additions in
	/// AccumulateTotals.
	/// </summary>
	private readonly Lock startLock = new Lock();
	private readonly Lock statsLock = new Lock();

	/// <summary>
	/// Returns the live dictionary itself, so callers see later changes and can alter tracker
	/// state.
	/// </summary>
	public ConcurrentDictionaryEx<int, WorkItem> GetRunning()
	{
		return running;
	}

	public int PendingCount()
	{
		return pending.Count;
	}

	public int RunningCount()
	{
		return GetRunning().Count;
	}

	public int CompletedCount()
	{
		return completed.Count;
	}

	public IEnumerable<WorkItem> GetCompleted()
	{
		return completed.Values.Where( a => a.IsGroupMember() );
	}

	public int TotalCount()
	{
		return PendingCount() + RunningCount() + CompletedCount();
	}

	public int? GetCurrentId()
	{
		return currentId;
	}

	public void SetCurrentId( int? id )
	{
		currentId = id;
	}

	public int FailedCount()
	{
		return completed.Values.Count( a => a.HasFailed() );
	}

	public double PercentCompleted()
	{
		// Completed count times 100 is passed with the total to MathSimple.Div and rounded; with 3
		// completed, 1 running and 2 pending the inputs are 300 and 6.
		return Math.Round( MathSimple.Div( CompletedCount() * 100.0, TotalCount() ) );
	}

	public int ActiveUncancelledCount()
	{
		return GetRunning().Values.Count( a => !a.IsGroupItem() );
	}

	public static WorkItem FindIn( int id, IReadOnlyDictionary<int, WorkItem> items )
	{
		return items.GetValueOrDefault( id );
	}

	public WorkItem FindById( int? id )
	{
		if( !id.HasValue ) {
			return null;
		}

		// Searches running, then completed, then pending, and the first hit wins.
		return FindIn( id.Value, GetRunning() ) ?? FindIn( id.Value, completed ) ?? FindIn( id.Value, pending );
	}

	public WorkItem FindFirstByParent( int? id )
	{
		if( !id.HasValue ) {
			return null;
		}

		return GetRunning().Values.FirstOrDefault( delegate( WorkItem c ) {
			if( !c.IsTopLevel() ) {
				return false;
			}

			var num = c.GetJobGroupId();
			var num2 = id;
			// Lifted equality: two nulls match, and a null GetJobGroupId() never matches a key, even 0,
			// because HasValue differs.
			return (num.GetValueOrDefault() == num2.GetValueOrDefault()) & (num.HasValue == num2.HasValue);
		} );
	}

	public WorkItem FindByKey( int? key )
	{
		if( !key.HasValue ) {
			return null;
		}

		// GetCompletedByParent(null) returns every completed IsTopLevel() item; this then picks the first
		// whose GetJobGroupId() equals key.
		return GetCompletedByParent( null ).FirstOrDefault( delegate( WorkItem c ) {
			var num2 = c.GetJobGroupId();
			var num3 = key;
			return (num2.GetValueOrDefault() == num3.GetValueOrDefault()) && (num2.HasValue == num3.HasValue);
		} );
	}

	public WorkItem FindFirstByRoot( int? key )
	{
		if( !key.HasValue ) {
			return null;
		}

		return GetRunning().Values.FirstOrDefault( delegate( WorkItem c ) {
			if( !c.IsGroupMember() ) {
				return false;
			}

			var num2 = c.GetJobGroupId();
			var num3 = key;
			return (num2.GetValueOrDefault() == num3.GetValueOrDefault()) && (num2.HasValue == num3.HasValue);
		} );
	}

	public IEnumerable<WorkItem> GetRelated( int? parentId )
	{
		var num = parentId;
		if( !num.HasValue ) {
			return Array.Empty<WorkItem>();
		}

		return GetRunning().Values.Where( delegate( WorkItem c ) {
			if( !c.IsGroupMember() ) {
				return false;
			}

			var num2 = c.GetJobGroupId();
			var num3 = num;
			return (num2.GetValueOrDefault() == num3.GetValueOrDefault()) && (num2.HasValue == num3.HasValue);
		} ).Union( completed.Values.Where( delegate( WorkItem c ) {
			if( !c.IsGroupMember() ) {
				return false;
			}

			var num2 = c.GetJobGroupId();
			var num3 = num;
			return (num2.GetValueOrDefault() == num3.GetValueOrDefault()) && (num2.HasValue == num3.HasValue);
		} ) );
	}

	public int CountRelated( int? parentId )
	{
		var num = parentId;
		if( !num.HasValue ) {
			return 0;
		}

		return completed.Values.Count( delegate( WorkItem c ) {
			if( !c.IsGroupMember() ) {
				return false;
			}

			var num2 = c.GetJobGroupId();
			var num3 = num;
			return (num2.GetValueOrDefault() == num3.GetValueOrDefault()) && (num2.HasValue == num3.HasValue);
		} ) + GetRunning().Values.Count( delegate( WorkItem c ) {
			if( !c.IsGroupMember() ) {
				return false;
			}

			var num2 = c.GetJobGroupId();
			var num3 = num;
			return (num2.GetValueOrDefault() == num3.GetValueOrDefault()) && (num2.HasValue == num3.HasValue);
		} );
	}

	public bool IsGroupIdle( int? key )
	{
		// A null key counts as idle; pending items match on GetJobGroupId() alone, without the IsGroupMember() filter
		// applied to running items.
		return !key.HasValue || (!GetRunning().Values.Any( delegate( WorkItem c ) {
			if( !c.IsGroupMember() ) {
				return false;
			}

			var num2 = c.GetJobGroupId();
			var num3 = key;
			return (num2.GetValueOrDefault() == num3.GetValueOrDefault()) && (num2.HasValue == num3.HasValue);
		} ) && !pending.Values.Any( delegate( WorkItem c ) {
			var num2 = c.GetJobGroupId();
			var num3 = key;
			return (num2.GetValueOrDefault() == num3.GetValueOrDefault()) && (num2.HasValue == num3.HasValue);
		} ) );
	}

	public bool HasNoActive( int? key )
	{
		if( key.HasValue ) {
			return true;
		}

		return !GetRunning().Values.Any( delegate( WorkItem c ) {
			if( !c.IsGroupMember() ) {
				return false;
			}

			var num2 = c.GetTableIndex();
			var num3 = key;
			return (num2.GetValueOrDefault() == num3.GetValueOrDefault()) && (num2.HasValue == num3.HasValue);
		} ) && !pending.Values.Any( delegate( WorkItem c ) {
			var num2 = c.GetTableIndex();
			var num3 = key;
			return (num2.GetValueOrDefault() == num3.GetValueOrDefault()) && (num2.HasValue == num3.HasValue);
		} );
	}

	/// <summary>
	/// Keeps only completed IsTopLevel() items; a null parentId keeps all of them, otherwise GetTableIndex() must
	/// equal it.
	/// </summary>
	public IEnumerable<WorkItem> GetCompletedByParent( int? parentId )
	{
		var num = parentId;
		return completed.Values.Where( delegate( WorkItem c ) {
			if( !c.IsTopLevel() ) {
				return false;
			}

			if( !num.HasValue ) {
				return true;
			}

			var num2 = c.GetTableIndex();
			var num3 = num;
			return (num2.GetValueOrDefault() == num3.GetValueOrDefault()) && (num2.HasValue == num3.HasValue);
		} );
	}

	public void Reset()
	{
		// Clears all three dictionaries and the base totals; peakRunning keeps its value.
		pending.Clear();
		GetRunning().Clear();
		completed.Clear();
		SetCurrentId( null );
		SetBaseRecords( 0L );
		SetBaseBytes( 0L );
	}

	public void Enqueue( WorkItem2 source )
	{
		var item = new WorkItem( source );
		// An item whose GetAttempt() is already pending replaces the earlier one.
		pending.AddOrUpdate( item );
	}

	public void Start( int id )
	{
		// Ids not in pending are ignored, so calling Start twice for one id has no further effect.
		var item = FindIn( id, pending );
		if( item == null ) {
			return;
		}

		item.Timer.Restart();
		if( item.IsGroupMember() ) {
			// The group item is created before this item moves to running.
			EnsureParentRunning( item );
		}

		pending.Remove( id );
		GetRunning().AddOrUpdate( item );
		var type = item.Definition.Type;
		// Connect and Disconnect items do not raise the peak; for example, with 3 active
		// uncancelled items and a peak of 2, the peak becomes 3.
		if( type != WorkItemType.Connect && type != WorkItemType.Disconnect ) {
			SetPeakRunning( Math.Max( PeakRunning(), ActiveUncancelledCount() ) );
		}
	}

	public WorkItem Finish( int id )
	{
		try {
			// An id that is not running returns null without changing anything.
			var item = FindIn( id, GetRunning() );
			if( item == null ) {
				return item;
			}

			item.Timer.Stop();
			GetRunning().Remove( id );
			completed.AddOrUpdate( item );
			// Totals are added as the item leaves running, so RecordsProcessed neither drops nor
			// double-counts them.
			AccumulateTotals( item );
			// IsGroupIdle runs after this item has left running, so the item itself no longer
			// keeps its group busy.
			if( !item.IsGroupMember() || !IsGroupIdle( item.GetJobGroupId() ) ) {
				return item;
			}

			var parent = FindFirstByParent( item.GetJobGroupId() );
			if( parent == null ) {
				return item;
			}

			parent.Timer.Stop();
			GetRunning().Remove( parent.GetAttempt() );
			completed.AddOrUpdate( parent );

			return item;
		} catch( Exception ex ) {
			// Any exception is logged and null is returned, so callers cannot tell a failure from
			// an id that was not running.
			Util.Helper.DebugLog( ex, null, StringResources.GetString( -1029181228 ) );
			var result = default( WorkItem );
			return result;
		}
	}

	public int PeakRunning()
	{
		return peakRunning;
	}

	public void SetPeakRunning( int count )
	{
		peakRunning = count;
	}

	public long GetBaseRecords()
	{
		return baseRecords;
	}

	private void SetBaseRecords( long count )
	{
		baseRecords = count;
	}

	public long GetBaseBytes()
	{
		return baseBytes;
	}

	private void SetBaseBytes( long count )
	{
		baseBytes = count;
	}

	public long RecordsProcessed => GetBaseRecords() + GetRunning().Values
		.Where( a => a != null && !a.IsGroupItem() && a.Definition is not null && a.Definition.Type != WorkItemType.ImportData )
		.Sum( a => a.GetProgressStats()?.RecordsProcessed ?? 0 );

	public long TotalBytesProcessed()
	{
		return GetBaseBytes() + GetRunning().Values.Where( a => a != null && !a.IsGroupItem() && a.Definition is not null && a.Definition.Type != WorkItemType.ImportData ).Sum( a => a.GetProgressStats()?.BytesProcessed ?? 0L );
	}

	public IEnumerable<WorkItem> GetRunningByGroup( int groupId )
	{
		var num = groupId;
		return GetRunning().Values.Where( delegate( WorkItem c ) {
			if( c.IsGroupItem() ) {
				return false;
			}

			var num2 = c.Definition.GetSourceId();
			var num3 = num;
			// An item whose parent id is null never matches, even when groupId is 0.
			return num2.GetValueOrDefault() == num3 && num2.HasValue;
		} );
	}

	private void EnsureParentRunning( WorkItem item )
	{
		lock( startLock ) {
			// The check and the add below happen under startLock, so concurrent Starts in one
			// group create only one group item.
			if( FindFirstByParent( item.GetJobGroupId() ) != null ) {
				return;
			}

			var copy = Util.Extensions.ObjectExtensions.Clone( item.Definition );
			// The clone receives a random attempt value before the group WorkItem is built from
			// it.
			copy.SetAttempt( Random.Shared.Next() );
			var parent = new WorkItem( copy, true );
			parent.Timer.Restart();
			// The group item's RecordsTotal is taken from RecordsGroup.
			parent.GetProgressStats().RecordsTotal = parent.GetProgressStats().RecordsGroup;
			GetRunning().AddOrUpdate( parent );
		}
	}

	private void AccumulateTotals( WorkItem item )
	{
		var stats = item.GetProgressStats();
		if( stats == null ) {
			return;
		}

		// The counts are read outside the lock; only the two read-modify-write updates are
		// serialized.
		var recordsProcessed = stats.RecordsProcessed;
		var bytesProcessed = stats.BytesProcessed;
		lock( statsLock ) {
			SetBaseRecords( GetBaseRecords() + recordsProcessed );
			SetBaseBytes( GetBaseBytes() + bytesProcessed );
		}
	}
}
