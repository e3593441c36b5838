/*
 * Immutable record pairing a work item's sequence number and kind with its result.
 */
using System.Collections.Immutable;
using System.Windows;
using ReplicationEngine.WorkItems;
using Util;
using static Util.Helper;

public sealed record WorkItemOutcome(int Sequence,
                                     WorkItemType Kind,
                                     ResultTuple Result);
