/*
 * What a table row or the table-mapping screen asks of the screen that owns it (OverviewViewModel),
 * written from those callers (ProjectTableViewModel, TableMappingViewModel): the open project, its
 * two databases and options, a metadata refresh for some tables, and closing the mapping screen.
 */
using Meta;
using Meta.Interfaces;
using Util;

namespace FullConvert.ViewModels;

public interface IViewModel
{
    ReplicationProject Project { get; }

    ReplicationOptionsViewModel ProjectOptions { get; }

    ReplicationProjectType ProjectType { get; }

    IDatabase SourceDatabase { get; }

    IDatabase TargetDatabase { get; }

    Task RebuildMetadataAsync(QualifiedName[] tableToProcess = null, bool isConnectionEdit = false, bool showWaiting = true);

    BusyIndicator Waiting { get; }

    void HideMapping();
}
